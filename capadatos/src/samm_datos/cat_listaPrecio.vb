Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient


Namespace capadatos.samm_datos
''' <summary>
''' Data-access record for one price list row. Each public a_ field has a private m_ twin that holds
''' the value last read from the database. Updates compare the two so that only edited fields are
''' sent.
''' </summary>
<Serializable()>
Public Class cat_listaPrecio
    'Inicio Campos Públicos 
    Public a_int_id As Int32 = 0
    ''' <summary>
    ''' An object built with only a user id keeps these defaults: active starts True and both texts
    ''' start empty.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_listaPrecio As String = ""
    Public a_str_listaPrecio_codigo As String = ""
    'Fin  Campos Públicos 

    'Inicio Campos Privados 
    Private m_int_id As Int32 = 0
    ''' <summary>
    ''' Only the loading constructor writes these copies. They keep their loaded values through
    ''' updates and inserts, so an update repeated after success sends the same changed fields
    ''' again.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_listaPrecio As String = ""
    Private m_str_listaPrecio_codigo As String = ""
    'Fin Campos Privados 

    Private m_str_uid As String = ""
    ''' <summary>
    ''' Audit codes read on load or taken from the arguments of f_strInsertar. Only the insert sends
    ''' them.
    ''' </summary>
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to the constructor. It is sent as the modifier on update and as creator
    ''' and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' The initializer runs for every constructor. Because the field is excluded from
    ''' serialization, it is Nothing after deserialization, and only f_strInsertar rebuilds it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

    'Constructor 
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No row is read, so every a_ field equals its m_ default. An update from this state sends
        ' only the id and the user.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    'Constructor 
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        '**********************
        '******* Busca los datos del ID 
        '******* Pasados en el parametros 
        '**********************

        Dim l_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As DbCommand
        l_cmd_comando = m_db.GetSqlStringCommand("reg_cat_listaPrecio")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' Only the requested id is passed. When no row matches, a_int_id is left at 0, which
        ' callers can test.
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            l_dtr_reader = m_db.ExecuteReader(l_cmd_comando)
            If l_dtr_reader.Read Then
                'Asignación de los campos 
                If l_dtr_reader("id").GetType.ToString <> "System.DBNull" Then a_int_id = l_dtr_reader("id") : m_int_id = a_int_id
                If l_dtr_reader("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = l_dtr_reader("uid")
                If l_dtr_reader("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = l_dtr_reader("eid")
                If l_dtr_reader("active").GetType.ToString <> "System.DBNull" Then a_bol_active = l_dtr_reader("active") : m_bol_active = a_bol_active
                If l_dtr_reader("listaPrecio").GetType.ToString <> "System.DBNull" Then a_str_listaPrecio = l_dtr_reader("listaPrecio") : m_str_listaPrecio = a_str_listaPrecio
                If l_dtr_reader("listaPrecio_codigo").GetType.ToString <> "System.DBNull" Then a_str_listaPrecio_codigo = l_dtr_reader("listaPrecio_codigo") : m_str_listaPrecio_codigo = a_str_listaPrecio_codigo
            End If
        Catch mi_excepcion As Exception
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
            ' The original exception is replaced by one that holds its message prefixed with the
            ' runtime type name.
            Throw New Exception(Me.GetType.Name + "- New   : " + mi_excepcion.Message)
        Finally
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
        End Try
    End Sub

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Update   
    '****************** Si se actualiza el registro devuelve un String Vacio "" 
    '****************** Información utilizada cat_listaPrecio
    '*****************************************************************************************************************
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_str_error As String, l_int_retorno As Int32
        l_str_error = ""
        Dim l_cmd_comando = m_db.GetSqlStringCommand("upd_cat_listaPrecio")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        ' Each optional parameter is added only when its values differ. For example, a code loaded
        ' as "L01" and set to "L02" adds @p_listaPrecio_codigo, while an unchanged name adds
        ' nothing.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_listaPrecio <> m_str_listaPrecio Then m_db.AddInParameter(l_cmd_comando, "@p_listaPrecio", DbType.String, a_str_listaPrecio)
        If a_str_listaPrecio_codigo <> m_str_listaPrecio_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_listaPrecio_codigo", DbType.String, a_str_listaPrecio_codigo)
        ' The modifier is always sent, even when no field changed.
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' Without a transaction the command runs on its own. With one, it joins the caller's
            ' connection and commits or rolls back with it.
            If p_trn Is Nothing Then
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando)
            Else
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            End If
        Catch mc_excepcion As Exception
            ' Errors come back as the message text. Success returns an empty string however many
            ' rows changed.
            l_str_error = mc_excepcion.Message
        End Try

        Return l_str_error
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Insert   
    '****************** Si se crea el registro devuelve un String Vacio "" 
    '****************** Se le debe de haber cargado los campos del registro menos el ID 
    '****************** Información utilizada cat_listaPrecio
    '*****************************************************************************************************************
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Rebuilds the connection after deserialization, before the command is created from it.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_listaPrecio")

        Dim l_str_error As String = ""

        ' uid and eid are kept on the object before execution and remain set even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
        ' a_bol_active is not sent on insert. Only the name, the code, the audit codes and the
        ' user ids are sent.
        m_db.AddInParameter(l_cmd_comando, "@p_listaPrecio", DbType.String, a_str_listaPrecio)
        m_db.AddInParameter(l_cmd_comando, "@p_listaPrecio_codigo", DbType.String, a_str_listaPrecio_codigo)
        ' One user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing Then
                l_dtr_reader = m_db.ExecuteReader(l_cmd_comando)
            Else
                l_dtr_reader = m_db.ExecuteReader(l_cmd_comando, p_trn)
            End If
            ' The new id is taken from column "id" of the first returned row. No row yields "No se
            ' insertó el registro" and leaves a_int_id unchanged.
            If l_dtr_reader.Read Then
                ' The m_ copies are not refreshed, so any a_ value that differs from its default
                ' will be sent by a later update.
                a_int_id = l_dtr_reader("id")
            Else
                l_str_error = "No se insertó el registro"
            End If
        Catch mc_excepcion As Exception
            l_str_error = mc_excepcion.Message
        Finally
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
        End Try
        Return l_str_error
    End Function

End Class
End Namespace
