Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' A movement in the history of a piece of equipment: an hour-meter reading or a change of state,
''' with the document and report that made it and where the equipment was (customer and branch).
''' </summary>
<Serializable()> _
Public Class equ_trazabilidad
    ''' <summary>
    ''' Stays 0 until f_strInsertar succeeds; then it holds the id returned by the insert procedure.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_trazabilidad As String = ""
    Public a_dat_fecha_ff As Date = #1/1/1900#
    Public a_dbl_horometro As Double = 0
    Public a_int_id_equipo As Integer = 0
    Public a_int_id_estadoEquipo As Integer = 0
    Public a_int_id_tipoTrazabilidad As Integer = 0
    Public a_int_id_documento As Integer = 0
    Public a_int_id_reporteTecnico As Integer = 0
    Public a_int_id_tercero As Integer = 0
    Public a_int_id_sucursal As Integer = 0
    ''' <summary>
    ''' The uid and eid are kept only from the arguments of the last f_strInsertar call.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set once in the constructor and sent as both the creating and the modifying user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized copy has m_db set to Nothing until f_strInsertar builds it
    ''' again.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    ''' <summary>An empty record for inserting; the user is creator and modifier.</summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Each instance builds its own Database from the connection string and reuses it for its
        ' insert.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>Creates the row and keeps the new id in a_int_id. Returns an empty string or the error.</summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database when it was lost in serialization; without this, the insert would
        ' fail on a null reference.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ldr_Lector As SqlDataReader = Nothing
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_equ_trazabilidad")
        Dim lstr_Error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' Every field is sent as it stands, with no check. Ids left at 0 and the default date
        ' reach the procedure unchanged.
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_trazabilidad", DbType.String, a_str_trazabilidad)
        m_db.AddInParameter(lcmd_Comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        m_db.AddInParameter(lcmd_Comando, "@p_horometro", DbType.Double, a_dbl_horometro)
        m_db.AddInParameter(lcmd_Comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(lcmd_Comando, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
        m_db.AddInParameter(lcmd_Comando, "@p_id_tipoTrazabilidad", DbType.Int32, a_int_id_tipoTrazabilidad)
        m_db.AddInParameter(lcmd_Comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        m_db.AddInParameter(lcmd_Comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        ' The same user id fills both columns, because a new row has no earlier modifier.
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the insert runs on that transaction's connection, and the caller
            ' commits or rolls it back. Without one, the library opens its own connection.
            If p_trn IsNot Nothing Then
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando, p_trn)
            Else
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando)
            End If
            ' Only the first row is read. Its id column is the new key, for example a row with id
            ' 57 leaves a_int_id = 57.
            If ldr_Lector.Read Then
                a_int_id = ldr_Lector("id")
            Else
                ' The procedure ran without error but returned no row, so this is reported as a
                ' failed insert.
                lstr_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            ' Errors are not rethrown. The caller must check the returned string, where "" means
            ' success.
            lstr_Error = ex.Message
        Finally
            ' The reader is closed in every case. Without a transaction, closing it also frees the
            ' connection the library opened.
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
        End Try
        Return lstr_Error
    End Function

    ''' <summary>Rows by a filter, order and field list written by the caller; an empty one sends no parameter.</summary>
    Public Shared Function f_dttequ_trazabilidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lo_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_equ_trazabilidades")
        Else
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_equ_trazabilidades_m")
            lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_campos", DbType.String, p_str_campos)
        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "equ_trazabilidad"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            ' Wraps any failure, including an empty result set, in a new exception prefixed with
            ' the method name.
            Throw New Exception("f_dttequ_trazabilidades : " & e.Message)
        End Try
    End Function
End Class
End Namespace
