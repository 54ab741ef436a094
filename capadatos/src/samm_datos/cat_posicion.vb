' Maps one position catalog record to stored procedures through an Enterprise Library Database
' object. The constructors load a row or start an empty one, f_strInsertar, f_strActualizar and
' f_strActivar write it, and the shared functions list rows or toggle activity by id. Editable
' values live in the public a_ fields, and the private m_ fields keep the values last read, so an
' update sends only the columns where the two differ. Instance writes take an optional transaction
' and return failures as message text, while loading and listing throw.
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web
Namespace capadatos.samm_datos
''' <summary>
''' Serializable: every field except the database object travels with an instance, including the m_
''' snapshot, so change detection in f_strActualizar still works after deserialization.
''' </summary>
<Serializable> _
Public Class cat_posicion

    ''' <summary>
    ''' Public working copy of the record. Callers set these before f_strInsertar or
    ''' f_strActualizar. Only f_str_enlazarAuxiliares fills the _aux strings, and no write sends
    ''' them back.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_posicion As String = ""
    Public a_str_posicion_codigo As String = ""
    Public a_int_id_catalogo_equipo_equipo As Integer = 0
    Public a_str_catalogo_equipo_equipo_aux As String = ""
    Public a_int_id_catalogo_equipo_componente As Integer = 0
    Public a_str_catalogo_equipo_componente_aux As String = ""
    Public a_int_id_dimension_x As Integer = 0
    Public a_str_dimension_x_aux As String = ""
    Public a_int_id_dimension_y As Integer = 0
    Public a_str_dimension_y_aux As String = ""
    Public a_int_id_dimension_z As Integer = 0
    Public a_str_dimension_z_aux As String = ""
    ''' <summary>
    ''' Snapshot of the values read by the loading constructor, compared field by field with the a_
    ''' copy in f_strActualizar. No write refreshes it, so after a successful update the same
    ''' differences are sent again on the next call.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_posicion As String = ""
    Private m_str_posicion_codigo As String = ""
    Private m_int_id_catalogo_equipo_equipo As Integer = 0
    Private m_str_catalogo_equipo_equipo_aux As String = ""
    Private m_int_id_catalogo_equipo_componente As Integer = 0
    Private m_str_catalogo_equipo_componente_aux As String = ""
    Private m_int_id_dimension_x As Integer = 0
    Private m_str_dimension_x_aux As String = ""
    Private m_int_id_dimension_y As Integer = 0
    Private m_str_dimension_y_aux As String = ""
    Private m_int_id_dimension_z As Integer = 0
    Private m_str_dimension_z_aux As String = ""
    ''' <summary>
    ''' Uid and eid are set only by the loading constructor or by f_strInsertar. They stay empty on
    ''' an instance built with the user-only constructor until it is inserted.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id from the constructor. It is sent as modifier on update and activation, and as
    ''' both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This field is not serialized, so a deserialized instance has no database object.
    ''' f_strInsertar, f_strActualizar, f_strActivar, f_dtt_trazabilidades and the two _aux methods
    ''' recreate it before use when it is Nothing.
    ''' </summary>
    <NonSerialized> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
    ''' <summary>
    ''' These getters have no matching setters, so on a new instance f_strInsertar is the only way
    ''' to assign uid and eid.
    ''' </summary>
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
    ''' Builds an empty record for insertion. Every a_ and m_ field keeps its default (0, "" or
    ''' True), and only the database object and the user id are set.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads record p_id through reg_cat_posicion and reads only the first row. When no row comes
    ''' back every field keeps its default, so a_int_id stays 0 and later writes target id 0. Each
    ''' loaded value goes into both its a_ and m_ field, so right after loading nothing counts as
    ''' changed.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim dbcmdGet As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_posicion")
        dbcmdGet.CommandType = Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcmdGet, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(dbcmdGet)
            If dr.Read Then
                ' A column is recognised as DBNull by its type name and skipped, which leaves that
                ' pair at its default. Any other value is converted implicitly to the field type,
                ' so a value that cannot convert raises an exception handled below.
                If dr("id").GetType().ToString() <> "System.DBNull" Then a_int_id = dr("id") : m_int_id = a_int_id
                If dr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = dr("uid")
                If dr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = dr("eid")
                If dr("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = dr("active") : m_bol_active = a_bol_active
                If dr("posicion").GetType().ToString() <> "System.DBNull" Then a_str_posicion = dr("posicion") : m_str_posicion = a_str_posicion
                If dr("posicion_codigo").GetType().ToString() <> "System.DBNull" Then a_str_posicion_codigo = dr("posicion_codigo") : m_str_posicion_codigo = a_str_posicion_codigo
                ' These column names contain a dot, unlike the parameter names used for the same
                ' values in update and insert.
                If dr("id_catalogo.equipo_equipo").GetType().ToString() <> "System.DBNull" Then a_int_id_catalogo_equipo_equipo = dr("id_catalogo.equipo_equipo") : m_int_id_catalogo_equipo_equipo = a_int_id_catalogo_equipo_equipo
                If dr("id_catalogo.equipo_componente").GetType().ToString() <> "System.DBNull" Then a_int_id_catalogo_equipo_componente = dr("id_catalogo.equipo_componente") : m_int_id_catalogo_equipo_componente = a_int_id_catalogo_equipo_componente
                If dr("id_dimension_x").GetType().ToString() <> "System.DBNull" Then a_int_id_dimension_x = dr("id_dimension_x") : m_int_id_dimension_x = a_int_id_dimension_x
                If dr("id_dimension_y").GetType().ToString() <> "System.DBNull" Then a_int_id_dimension_y = dr("id_dimension_y") : m_int_id_dimension_y = a_int_id_dimension_y
                If dr("id_dimension_z").GetType().ToString() <> "System.DBNull" Then a_int_id_dimension_z = dr("id_dimension_z") : m_int_id_dimension_z = a_int_id_dimension_z

            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing and again in Finally, and the IsClosed
            ' check stops the second close from repeating. The new exception carries only the
            ' class name and the message text.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intCount As Integer
        Dim strRespuesta As String = ""
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbcmdUpd As Common.DbCommand = m_db.GetSqlStringCommand("upd_cat_posicion")
        dbcmdUpd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdUpd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcmdUpd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_posicion <> m_str_posicion Then m_db.AddInParameter(dbcmdUpd, "@p_posicion", DbType.String, a_str_posicion)
        If a_str_posicion_codigo <> m_str_posicion_codigo Then m_db.AddInParameter(dbcmdUpd, "@p_posicion_codigo", DbType.String, a_str_posicion_codigo)
        If a_int_id_catalogo_equipo_equipo <> m_int_id_catalogo_equipo_equipo Then m_db.AddInParameter(dbcmdUpd, "@p_id_catalogo_equipo_equipo", DbType.Int32, a_int_id_catalogo_equipo_equipo)
        If a_int_id_catalogo_equipo_componente <> m_int_id_catalogo_equipo_componente Then m_db.AddInParameter(dbcmdUpd, "@p_id_catalogo_equipo_componente", DbType.Int32, a_int_id_catalogo_equipo_componente)
        If a_int_id_dimension_x <> m_int_id_dimension_x Then m_db.AddInParameter(dbcmdUpd, "@p_id_dimension_x", DbType.Int32, a_int_id_dimension_x)
        If a_int_id_dimension_y <> m_int_id_dimension_y Then m_db.AddInParameter(dbcmdUpd, "@p_id_dimension_y", DbType.Int32, a_int_id_dimension_y)
        If a_int_id_dimension_z <> m_int_id_dimension_z Then m_db.AddInParameter(dbcmdUpd, "@p_id_dimension_z", DbType.Int32, a_int_id_dimension_z)
        m_db.AddInParameter(dbcmdUpd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on the caller's transaction and the caller
            ' commits or rolls back. Without one, the library opens and closes its own connection.
            If Not p_trn Is Nothing Then
                intCount = m_db.ExecuteNonQuery(dbcmdUpd, p_trn)
            Else
                intCount = m_db.ExecuteNonQuery(dbcmdUpd)
            End If
        Catch ex As Exception
            strRespuesta = ex.Message
        End Try
        Return strRespuesta
    End Function
    ''' <summary>
    ''' Inserts through ins_cat_posicion and stores the id from the first returned row in a_int_id.
    ''' Uid and eid are saved on the instance before the call, so they stay set even if the insert
    ''' fails. Active is not sent, and the m_ snapshot is left as it was, so a later f_strActualizar
    ''' on the same instance sees every non-default field as changed. Returns "" on success, a fixed
    ''' message when no row comes back, or the exception text.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim dbcmdInset As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_posicion")
        Dim strRespuesta As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcmdInset.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdInset, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcmdInset, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcmdInset, "@p_posicion", DbType.String, a_str_posicion)
        m_db.AddInParameter(dbcmdInset, "@p_posicion_codigo", DbType.String, a_str_posicion_codigo)
        m_db.AddInParameter(dbcmdInset, "@p_id_catalogo_equipo_equipo", DbType.Int32, a_int_id_catalogo_equipo_equipo)
        m_db.AddInParameter(dbcmdInset, "@p_id_catalogo_equipo_componente", DbType.Int32, a_int_id_catalogo_equipo_componente)
        m_db.AddInParameter(dbcmdInset, "@p_id_dimension_x", DbType.Int32, a_int_id_dimension_x)
        m_db.AddInParameter(dbcmdInset, "@p_id_dimension_y", DbType.Int32, a_int_id_dimension_y)
        m_db.AddInParameter(dbcmdInset, "@p_id_dimension_z", DbType.Int32, a_int_id_dimension_z)
        m_db.AddInParameter(dbcmdInset, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmdInset, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dr = m_db.ExecuteReader(dbcmdInset, p_trn)
            Else
                dr = m_db.ExecuteReader(dbcmdInset)
            End If
            If dr.Read Then
                ' A null or non-numeric id here fails the conversion and is returned as the
                ' message.
                a_int_id = dr("id")
            Else
                strRespuesta = "No se insertó el registro"
            End If
        Catch ex As Exception
            strRespuesta = ex.Message
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
        Return strRespuesta
    End Function

    ''' <summary>
    ''' Writes a_bol_active for a_int_id through act_cat_posicion, whatever the m_ snapshot holds.
    ''' Errors come back prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intCount As Integer
        Dim strRespuesta As String = ""
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbcmdUpd As Common.DbCommand = m_db.GetSqlStringCommand("act_cat_posicion")
        dbcmdUpd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdUpd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcmdUpd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcmdUpd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intCount = m_db.ExecuteNonQuery(dbcmdUpd, p_trn)
            Else
                intCount = m_db.ExecuteNonQuery(dbcmdUpd)
            End If
        Catch ex As Exception
            strRespuesta = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return strRespuesta
    End Function
    ''' <summary>
    ''' Shared activation for callers holding text values. p_bol_active "0" means inactive, and any
    ''' other text, including "", means active. CInt on p_int_id runs before the Try, so text like
    ''' "abc" throws InvalidCastException to the caller instead of returning a message. p_trn must
    ''' be passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim intCount As Integer
        Dim strRespuesta As String = ""
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbcmdUpd As Common.DbCommand = m_db.GetSqlStringCommand("act_cat_posicion")
        dbcmdUpd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdUpd, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(dbcmdUpd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcmdUpd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                intCount = m_db.ExecuteNonQuery(dbcmdUpd, p_trn)
            Else
                intCount = m_db.ExecuteNonQuery(dbcmdUpd)
            End If
        Catch ex As Exception
            strRespuesta = " - f_strActivarXID : " + ex.Message
        End Try
        Return strRespuesta
    End Function
    Public Shared Function f_dttcat_posiciones(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dbcmdGetAll As DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmdGetAll = m_db.GetSqlStringCommand("sel_cat_posiciones")
        Else
            dbcmdGetAll = m_db.GetSqlStringCommand("sel_cat_posiciones_m")
            m_db.AddInParameter(dbcmdGetAll, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmdGetAll.CommandType = Data.CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(dbcmdGetAll, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcmdGetAll, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcmdGetAll, "@p_campos", DbType.String, p_str_campos)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdGetAll)
            ' The first result table is renamed "cat_posicion" whatever the procedure calls it.
            ' Any further result sets are dropped.
            dtsDatos.Tables(0).TableName = "cat_posicion"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_posiciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same eid-based choice between a plain and an _m procedure as f_dttcat_posiciones,
    ''' but sends no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_posiciones(p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dbcmdGetAll As DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmdGetAll = m_db.GetSqlStringCommand("lis_cat_posiciones")
        Else
            dbcmdGetAll = m_db.GetSqlStringCommand("lis_cat_posiciones_m")
            m_db.AddInParameter(dbcmdGetAll, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmdGetAll.CommandType = Data.CommandType.StoredProcedure

        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdGetAll)
            dtsDatos.Tables(0).TableName = "cat_posicion"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_posiciones : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the five _aux display strings for a_int_id from reg_cat_posicion_aux. It uses m_db
    ''' without recreating it, so the database object must already be set. The strings are assigned
    ''' only when exactly one table with exactly one row comes back, and otherwise keep their
    ''' previous values. A null in any of these columns fails the conversion to String and is
    ''' rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsDatos As New DataSet
        Dim dbcmdGet As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_posicion_aux")
        dbcmdGet.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdGet, "@p_id", DbType.Int32, a_int_id)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdGet)
            If dtsDatos.Tables.Count = 1 AndAlso dtsDatos.Tables(0).Rows.Count = 1 Then
                a_str_catalogo_equipo_equipo_aux = dtsDatos.Tables(0).Rows(0)("catalogo_equipo_equipo")
                a_str_catalogo_equipo_componente_aux = dtsDatos.Tables(0).Rows(0)("catalogo_equipo_componente")
                a_str_dimension_x_aux = dtsDatos.Tables(0).Rows(0)("dimension_x")
                a_str_dimension_y_aux = dtsDatos.Tables(0).Rows(0)("dimension_y")
                a_str_dimension_z_aux = dtsDatos.Tables(0).Rows(0)("dimension_z")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lists traceability rows for position a_int_id through sel_equ_trazabilidadesXposicion, or
    ''' its _m variant when an eid is given. On an instance whose a_int_id is still 0, the query
    ''' runs for id 0. The result table is named "cat_posicion", like the listing functions.
    ''' </summary>
    Public Function f_dtt_trazabilidades(p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dbcmdGetAll As DbCommand
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmdGetAll = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXposicion")
        Else
            dbcmdGetAll = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXposicion_m")
            m_db.AddInParameter(dbcmdGetAll, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcmdGetAll.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdGetAll, "@p_id_posicion", DbType.Int32, a_int_id)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdGetAll)
            dtsDatos.Tables(0).TableName = "cat_posicion"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dtttrazabilidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calls ins_cat_posicion_aux with every value as text. It uses none of the instance fields,
    ''' the user id or a transaction. Returns v_count from the first row of the last result table as
    ''' text. If the call fails or that table has no rows, the exception message is returned
    ''' instead, so both outcomes reach the caller as a string.
    ''' </summary>
    Public Function f_strActualizar_cat_posicion_aux(p_str_uid As String, p_str_posicion As String, p_str_posicion_codigo As String, p_str_posicion_catalogo_equipo_equipo_catalogo_equipo As String, p_str_posicion_catalogo_equipo_componente_catalogo_equipo As String, p_str_posicion_dimension_x_dimension As String, p_str_posicion_dimension_x_dimension_codigo As String, p_str_posicion_dimension_y_dimension As String, p_str_posicion_dimension_y_dimension_codigo As String, p_str_posicion_dimension_z_dimension As String, p_str_posicion_dimension_z_dimension_codigo As String) As String
        Dim dtsDatos As New DataSet
        Dim strReturn As String = ""
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbcmdCrear As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_posicion_aux")
        dbcmdCrear.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdCrear, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion", DbType.String, p_str_posicion)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_codigo", DbType.String, p_str_posicion_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_catalogo_equipo_equipo_catalogo_equipo", DbType.String, p_str_posicion_catalogo_equipo_equipo_catalogo_equipo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_catalogo_equipo_componente_catalogo_equipo", DbType.String, p_str_posicion_catalogo_equipo_componente_catalogo_equipo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_x_dimension", DbType.String, p_str_posicion_dimension_x_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_x_dimension_codigo", DbType.String, p_str_posicion_dimension_x_dimension_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_y_dimension", DbType.String, p_str_posicion_dimension_y_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_y_dimension_codigo", DbType.String, p_str_posicion_dimension_y_dimension_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_z_dimension", DbType.String, p_str_posicion_dimension_z_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_z_dimension_codigo", DbType.String, p_str_posicion_dimension_z_dimension_codigo)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdCrear)
            ' Tables.Count - 1 picks the last result set, so any earlier sets the procedure emits
            ' are ignored. Dispose runs only when the read succeeds.
            strReturn = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count")
            dtsDatos.Dispose()
        Catch ex As Exception
            strReturn = ex.Message
        End Try
        Return strReturn
    End Function
    ''' <summary>
    ''' Takes the same text arguments and reads v_count the same way as the method above. Both a
    ''' name and a code are passed for each dimension. A null v_count fails the implicit String
    ''' conversion and is returned as the exception message.
    ''' </summary>
    Public Function f_strInsertar_cat_posicion_aux(p_str_uid As String, p_str_posicion As String, p_str_posicion_codigo As String, p_str_posicion_catalogo_equipo_equipo_catalogo_equipo As String, p_str_posicion_catalogo_equipo_componente_catalogo_equipo As String, p_str_posicion_dimension_x_dimension As String, p_str_posicion_dimension_x_dimension_codigo As String, p_str_posicion_dimension_y_dimension As String, p_str_posicion_dimension_y_dimension_codigo As String, p_str_posicion_dimension_z_dimension As String, p_str_posicion_dimension_z_dimension_codigo As String) As String
        Dim dtsDatos As New DataSet
        Dim strReturn As String = ""
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbcmdCrear As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_posicion_aux")
        dbcmdCrear.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbcmdCrear, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion", DbType.String, p_str_posicion)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_codigo", DbType.String, p_str_posicion_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_catalogo_equipo_equipo_catalogo_equipo", DbType.String, p_str_posicion_catalogo_equipo_equipo_catalogo_equipo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_catalogo_equipo_componente_catalogo_equipo", DbType.String, p_str_posicion_catalogo_equipo_componente_catalogo_equipo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_x_dimension", DbType.String, p_str_posicion_dimension_x_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_x_dimension_codigo", DbType.String, p_str_posicion_dimension_x_dimension_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_y_dimension", DbType.String, p_str_posicion_dimension_y_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_y_dimension_codigo", DbType.String, p_str_posicion_dimension_y_dimension_codigo)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_z_dimension", DbType.String, p_str_posicion_dimension_z_dimension)
        m_db.AddInParameter(dbcmdCrear, "@p_posicion_dimension_z_dimension_codigo", DbType.String, p_str_posicion_dimension_z_dimension_codigo)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcmdCrear)
            strReturn = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count")
            dtsDatos.Dispose()
        Catch ex As Exception
            strReturn = ex.Message
        End Try
        Return strReturn
    End Function
End Class
End Namespace
