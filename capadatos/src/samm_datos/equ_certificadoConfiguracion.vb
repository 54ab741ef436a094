' Maps one certificate configuration record to SQL Server stored procedures through the Enterprise
' Library data block, building a connection from the conexion class for each object and for each
' shared call. An instance is either empty (first constructor) or loaded by id (second
' constructor), which fills the public a_ fields and a private m_ copy of each. Callers edit the
' a_ fields and then call f_strInsertar, f_strActualizar or f_strActivar, which read those fields
' as parameters; f_strActualizar sends only the fields whose a_ value differs from its m_ copy.
' Shared functions list records or change activation without an instance. Writes report failure as
' a returned message, while loads and lists throw.
Option Explicit On
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient


Namespace capadatos.samm_datos
<Serializable()> _
Public Class equ_certificadoConfiguracion
    ''' <summary>
    ''' Public working values that callers read and edit. Writes send these, and loading by id sets
    ''' them from the row.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_certificadoConfiguracion As String = ""
    Public a_str_certificadoConfiguracion_codigo As String = ""
    Public a_int_id_certificado As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares; it is never loaded, inserted or updated.
    ''' </summary>
    Public a_str_certificado_aux As String = ""
    Public a_str_tabla As String = ""
    Public a_int_idObjeto As Integer = 0

    ''' <summary>
    ''' Copies of the values as last loaded. f_strActualizar compares each a_ field against its m_
    ''' copy to decide which parameters to send. Nothing assigns these after the constructor, so on
    ''' an instance made with the first constructor they hold the same defaults as the a_ fields
    ''' (Nothing is 0 for Integer).
    ''' </summary>
    Private m_int_id As Integer = Nothing
    Private m_bol_active As Boolean = True
    Private m_str_certificadoConfiguracion As String = ""
    Private m_str_certificadoConfiguracion_codigo As String = ""
    Private m_int_id_certificado As Integer = Nothing
    Private m_str_certificado_aux As String = ""
    Private m_str_tabla As String = ""
    Private m_int_idObjeto As Integer = Nothing

    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar, and exposed through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = Nothing
    ''' <summary>
    ''' Not serialized, so a deserialized instance has no database until an instance method
    ''' recreates it.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Creates an empty record with only the connection and the acting user set, ready for
    ''' f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the record with id p_id. If the procedure returns no row, every field keeps its
    ''' default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_certificadoConfiguracion")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(dbCommand)
            ' Only the first row is read. Each column is checked for DBNull by its type name and,
            ' when present, copied into both the a_ field and its m_ copy, so a freshly loaded
            ' object has no pending changes for f_strActualizar.
            If dr.Read = True Then
                If dr.Item("id").GetType.ToString() <> "System.DBNull" Then
                    a_int_id = CInt(dr.Item("id"))
                    m_int_id = a_int_id
                End If
                If dr.Item("uid").GetType.ToString() <> "System.DBNull" Then m_str_uid = CStr(dr.Item("uid"))
                If dr.Item("eid").GetType.ToString() <> "System.DBNull" Then m_str_eid = CStr(dr.Item("eid"))
                If dr.Item("active").GetType.ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(dr.Item("active"))
                    m_bol_active = a_bol_active
                End If
                If dr.Item("certificadoConfiguracion").GetType.ToString() <> "System.DBNull" Then
                    a_str_certificadoConfiguracion = CStr(dr.Item("certificadoConfiguracion"))
                    m_str_certificadoConfiguracion = a_str_certificadoConfiguracion
                End If
                If dr.Item("certificadoConfiguracion_codigo").GetType.ToString() <> "System.DBNull" Then
                    a_str_certificadoConfiguracion_codigo = CStr(dr.Item("certificadoConfiguracion_codigo"))
                    m_str_certificadoConfiguracion_codigo = a_str_certificadoConfiguracion_codigo
                End If
                If dr.Item("id_certificado").GetType.ToString() <> "System.DBNull" Then
                    a_int_id_certificado = CInt(dr.Item("id_certificado"))
                    m_int_id_certificado = a_int_id_certificado
                End If
                If dr.Item("tabla").GetType.ToString() <> "System.DBNull" Then
                    a_str_tabla = CStr(dr.Item("tabla"))
                    m_str_tabla = a_str_tabla
                End If
                If dr.Item("idObjeto").GetType.ToString() <> "System.DBNull" Then
                    a_int_idObjeto = CInt(dr.Item("idObjeto"))
                    m_int_idObjeto = a_int_idObjeto
                End If
            End If
        Catch ex As Exception
            ' Closes the reader before wrapping the error with the class name. The Finally block
            ' then skips it because IsClosed is already true.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim resultado As Integer
        Dim mensaje As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_certificadoConfiguracion")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        If Not a_str_certificadoConfiguracion = m_str_certificadoConfiguracion Then m_db.AddInParameter(dbCommand, "@p_certificadoConfiguracion", DbType.String, a_str_certificadoConfiguracion)
        If Not a_str_certificadoConfiguracion_codigo = m_str_certificadoConfiguracion_codigo Then m_db.AddInParameter(dbCommand, "@p_certificadoConfiguracion_codigo", DbType.String, a_str_certificadoConfiguracion_codigo)
        If Not a_int_id_certificado = m_int_id_certificado Then m_db.AddInParameter(dbCommand, "@p_id_certificado", DbType.Int32, a_int_id_certificado)
        If Not a_str_tabla = m_str_tabla Then m_db.AddInParameter(dbCommand, "@p_tabla", DbType.String, a_str_tabla)
        If Not a_int_idObjeto = m_int_idObjeto Then m_db.AddInParameter(dbCommand, "@p_idObjeto", DbType.Int32, a_int_idObjeto)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs inside it; otherwise it runs on its own
            ' connection.
            If Not p_trn Is Nothing Then
                resultado = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            mensaje = ex.Message
        End Try
        Return mensaje
    End Function
    ''' <summary>
    ''' Inserts a new record from the a_ fields and first stores p_str_uid and p_str_eid on the
    ''' object. Returns an empty string on success or a message on failure. a_bol_active is not
    ''' sent. The new id is read from the "id" column of the first returned row into a_int_id, and
    ''' no row gives the "No se insertó el registro" message. The m_ copies stay at their defaults,
    ''' so a later f_strActualizar on this object compares edits against those defaults rather than
    ''' the inserted values.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_certificadoConfiguracion")
        Dim mensaje As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbCommand, "@p_certificadoConfiguracion", DbType.String, a_str_certificadoConfiguracion)
        m_db.AddInParameter(dbCommand, "@p_certificadoConfiguracion_codigo", DbType.String, a_str_certificadoConfiguracion_codigo)
        m_db.AddInParameter(dbCommand, "@p_id_certificado", DbType.Int32, a_int_id_certificado)
        m_db.AddInParameter(dbCommand, "@p_tabla", DbType.String, a_str_tabla)
        m_db.AddInParameter(dbCommand, "@p_idObjeto", DbType.Int32, a_int_idObjeto)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dr = m_db.ExecuteReader(dbCommand, p_trn)
            Else
                dr = m_db.ExecuteReader(dbCommand)
            End If
            If (dr.Read = True) Then
                a_int_id = CInt(dr.Item("id"))
            Else
                mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            mensaje = ex.Message
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
        Return mensaje
    End Function
    ''' <summary>
    ''' Sends a_int_id and a_bol_active to set the record's active state, whatever m_bol_active
    ''' holds. An empty result means success; otherwise the message is prefixed with the class and
    ''' method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim resultado As Integer
        Dim mensaje As String = ""
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_certificadoConfiguracion")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                resultado = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            mensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return mensaje
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as strings and uses a fresh
    ''' connection. A p_bol_active of "0" gives False, and any other value, including "1" or "",
    ''' gives True. CInt(p_int_id) runs before the Try, so a non-numeric id throws instead of
    ''' returning a message. Passing Nothing as p_trn runs the command without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim resultado As Integer
        Dim mensaje As String = ""
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_certificadoConfiguracion")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                resultado = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            mensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return mensaje
    End Function
    ''' <summary>
    ''' Returns the first result table renamed equ_certificadoConfiguracion, or throws with the
    ''' function name prefixed to the message.
    ''' </summary>
    Public Shared Function f_dttequ_certificadoConfiguraciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim resDB As New DataSet
        Dim dbCommand As System.Data.Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid selects the procedure without the _m suffix and sends no @p_eid. Any other
        ' eid selects the _m variant and passes it.
        If p_str_eid = "" Then
            dbCommand = m_db.GetSqlStringCommand("sel_equ_certificadoConfiguraciones")
        Else
            dbCommand = m_db.GetSqlStringCommand("sel_equ_certificadoConfiguraciones_m")
            m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCommand.CommandType = CommandType.StoredProcedure
        ' Filter, order and field-list parameters are added only when non-empty, so empty
        ' arguments leave them unsent.
        If p_str_filtro <> "" Then m_db.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
        Try
            resDB = m_db.ExecuteDataSet(dbCommand)
            resDB.Tables(0).TableName = "equ_certificadoConfiguracion"
            Return resDB.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_certificadoConfiguraciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Makes the same eid choice as the function above, but passes no filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListaequ_certificadoConfiguraciones(ByVal p_str_eid As String) As DataTable
        Dim resDB As New DataSet
        Dim dbCommand As System.Data.Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbCommand = m_db.GetSqlStringCommand("lis_equ_certificadoConfiguraciones")
        Else
            dbCommand = m_db.GetSqlStringCommand("lis_equ_certificadoConfiguraciones_m")
            m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCommand.CommandType = CommandType.StoredProcedure
        Try
            resDB = m_db.ExecuteDataSet(dbCommand)
            resDB.Tables(0).TableName = "equ_certificadoConfiguracion"
            Return resDB.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_certificadoConfiguraciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads the related certificate text for a_int_id into a_str_certificado_aux, so a_int_id must
    ''' already be set by loading or inserting.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim resDB As New DataSet
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbCommand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_certificadoConfiguracion_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        Try
            resDB = m_db.ExecuteDataSet(dbCommand)
            ' The field is set only when the result is exactly one table with exactly one row;
            ' zero or several rows leave it unchanged. A DBNull certificate value fails in CStr
            ' and is rethrown with the class and method name.
            If resDB.Tables.Count = 1 AndAlso resDB.Tables(0).Rows.Count = 1 Then
                a_str_certificado_aux = CStr(resDB.Tables(0).Rows(0)("certificado"))
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
End Class
End Namespace
