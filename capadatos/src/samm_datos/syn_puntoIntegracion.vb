Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Punto de integración con un sistema externo (syn_sistemaIntegrar): la tabla local que se envía,
''' la url a consumir y, en id_puntoIntegracion, el punto principal del que depende (0 si es principal).
''' </summary>
<Serializable()> _
Public Class syn_puntoIntegracion
    ''' <summary>
    ''' The three public fields start at 0 or "" and keep those values when no row is found or a
    ''' column comes back null.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_str_puntoIntegracion As String = ""
    Public a_str_puntoIntegracion_codigo As String = ""

    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' The database handle is not serialized, so a deserialized copy has m_db = Nothing until
    ''' something assigns it again.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = Nothing

    ''' <summary>
    ''' Loads one point by id through reg_syn_puntoIntegracion. Only the first row is read. When
    ''' there is no row, the object keeps its defaults and no error is raised.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim objReader As SqlDataReader = Nothing
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("reg_syn_puntoIntegracion")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_id)
        Try
            objReader = m_db.ExecuteReader(dbcmd)
            If objReader.Read Then
                ' Each column is tested for DBNull before it is assigned, so a null leaves the
                ' field's default. The Object returned by Item relies on implicit conversion to
                ' the field's type.
                If Not IsDBNull(objReader.Item("id")) Then Me.a_int_id = objReader.Item("id")
                If Not IsDBNull(objReader.Item("uid")) Then m_str_uid = objReader.Item("uid")
                If Not IsDBNull(objReader.Item("eid")) Then m_str_eid = objReader.Item("eid")
                If Not IsDBNull(objReader.Item("puntoIntegracion")) Then Me.a_str_puntoIntegracion = objReader.Item("puntoIntegracion")
                If Not IsDBNull(objReader.Item("puntoIntegracion_codigo")) Then Me.a_str_puntoIntegracion_codigo = objReader.Item("puntoIntegracion_codigo")
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception carrying only the message text,
            ' prefixed with the type name.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' objReader is still Nothing if ExecuteReader threw, hence the check before closing.
            ' Finally closes the reader on both the success and the error path.
            If Not objReader Is Nothing AndAlso Not objReader.IsClosed Then objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Un eid vacío usa el procedimiento sin _m; si no, el _m con el eid.
    ''' </summary>
    Public Shared Function f_dttsyn_puntoIntegraciones(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        ' Being Shared, the function opens its own Database from the connection string on every
        ' call.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_syn_puntoIntegraciones")
        Else
            dbcmd = db.GetSqlStringCommand("sel_syn_puntoIntegraciones_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        ' An empty filter, order or field list adds no parameter, so the procedure falls back to
        ' its own defaults for it.
        If p_str_filtro <> "" Then db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ' The first result table is renamed to syn_puntoIntegracion, whichever procedure
            ' produced it.
            ds.Tables(0).TableName = "syn_puntoIntegracion"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttsyn_puntoIntegraciones : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
