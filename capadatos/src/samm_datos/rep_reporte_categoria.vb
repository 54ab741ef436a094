' Maps one row of the link between reports and categories onto an object and runs its stored
' procedures through Enterprise Library's Database class: load by id, insert, partial update,
' activate or deactivate, list, and bulk resynchronization. Each public a_ field has a private m_
' twin holding the value as loaded, so the update sends only the columns whose a_ value differs
' from the original. Instance methods share the m_db object built in the constructors and the
' modifying user id passed there; the shared methods build their own Database on each call. The
' two bulk methods chain deactivate, reactivate and insert calls on one transaction and decide
' between commit and rollback from the concatenated messages those calls return.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()> _
Public Class rep_reporte_categoria
    ''' <summary>
    ''' Public working values that callers read and edit; a_int_id stays 0 until a row is loaded or
    ''' inserted.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_reporte_categoria As String = ""
    Public a_int_id_categoria As Integer = 0
    ''' <summary>
    ''' Display text for the category and report keys, filled only by f_str_enlazarAuxiliares; no
    ''' method in this class sends either value to the database.
    ''' </summary>
    Public a_str_categoria_aux As String = ""
    Public a_int_id_reporte As Integer = 0
    Public a_str_reporte_aux As String = ""
    ''' <summary>
    ''' Values as read by the load constructor, which is the only code that sets m_int_id through
    ''' m_str_reporte_aux. f_strActualizar compares each a_ field against its twin here to decide
    ''' which parameters to send.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_reporte_categoria As String = ""
    Dim m_int_id_categoria As Integer = 0
    Dim m_str_categoria_aux As String = ""
    Dim m_int_id_reporte As Integer = 0
    Dim m_str_reporte_aux As String = ""
    ''' <summary>
    ''' Row keys: set by the load constructor from the uid and eid columns, or by f_strInsertar from
    ''' its arguments, and read through the two getters below.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert; set once
    ''' by whichever constructor built the instance.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so a deserialized copy has m_db = Nothing; f_strInsertar
    ''' recreates it in that case, while the other instance methods use it as it stands.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    '*********************** inicio New
    'Entrada : 
    'Descripcion : Se inician las variables para new p_int_idUsuarioModifico
    'Salida : 
    '**************************************************************************************************

    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds the Database without loading a row, so every field keeps its default; this is the
        ' constructor to use before filling a_ fields and calling f_strInsertar.
        Dim o_con As New conexion
        m_db = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)

        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    '*********************** inicio New
    'Entrada : p_int_id 
    'Descripcion : Recujepera por la llave primaria
    'Salida : 
    '**************************************************************************************************
    Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
        Dim o_con As New conexion
        m_db = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)
        Dim o_dtr_datareader As SqlDataReader = Nothing
        ' With CommandType.StoredProcedure the text is the procedure name. The result must carry
        ' columns id, uid, eid, active, reporte_categoria, id_categoria and id_reporte, or the
        ' reader's indexer throws.
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("reg_rep_reporte_categoria")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, p_id)
        Try
            'Ejeutar el comando
            o_dtr_datareader = m_db.ExecuteReader(o_dbc)
            ' Only the first row is read. If none comes back no field changes and a_int_id stays
            ' 0, which is the only sign that the id was not found.
            If o_dtr_datareader.Read Then
                ' A column is copied only when its value is not DBNull, so a NULL keeps the field
                ' default. Each value goes into both the a_ and the m_ field so f_strActualizar
                ' sees no change until the caller edits an a_ field; assignment from the Object
                ' value relies on implicit conversion.
                If o_dtr_datareader("id").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id = o_dtr_datareader("id")
                    m_int_id = Me.a_int_id
                End If
                ' uid and eid have no public field; they are reachable only through f_str_getUid
                ' and f_str_getEid.
                If o_dtr_datareader("uid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_uid = o_dtr_datareader("uid")
                End If
                If o_dtr_datareader("eid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_eid = o_dtr_datareader("eid")
                End If
                If o_dtr_datareader("active").GetType().ToString <> "System.DBNull" Then
                    Me.a_bol_active = o_dtr_datareader("active")
                    m_bol_active = Me.a_bol_active
                End If
                If o_dtr_datareader("reporte_categoria").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_reporte_categoria = o_dtr_datareader("reporte_categoria")
                    m_str_reporte_categoria = Me.a_str_reporte_categoria
                End If
                If o_dtr_datareader("id_categoria").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_categoria = o_dtr_datareader("id_categoria")
                    m_int_id_categoria = Me.a_int_id_categoria
                End If
                If o_dtr_datareader("id_reporte").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_reporte = o_dtr_datareader("id_reporte")
                    m_int_id_reporte = Me.a_int_id_reporte
                End If
            End If
        Catch ex As Exception
            ' Both this block and Finally check IsClosed, so the reader is closed once. The new
            ' exception carries the class name and the original message only, not the inner
            ' exception.
            If Not o_dtr_datareader Is Nothing Then
                If Not o_dtr_datareader.IsClosed Then
                    o_dtr_datareader.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not o_dtr_datareader Is Nothing Then
                If Not o_dtr_datareader.IsClosed Then
                    o_dtr_datareader.Close()
                End If
            End If
        End Try
    End Sub
    '*********************** inicio f_strActualizar
    'Entrada : 
    'Salida : 
    'Descripcion : Actualizar rep_reporte_categoria
    '**************************************************************************************************
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim funcion As String = ""
        ' @p_id and the modifying user are always sent; each other column is added only when its
        ' a_ value differs from the loaded one. Example: loaded id_categoria 5, caller sets
        ' a_int_id_categoria to 7 and changes nothing else, so the call carries @p_id,
        ' @p_id_categoria = 7 and @p_id_usuario_Modifico only.
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("upd_rep_reporte_categoria")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        'se pasa el campo calve
        m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, Me.a_int_id) 'solo importa el valor original
        ' se pasa el valor original y el nuevo
        ' Se usa cuando no se requieren validar los datos con UID
        ' Tambien entra siempre cuna tabla con clace varchar y autoincrementable
        If Me.a_bol_active <> Me.m_bol_active Then
            m_db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        'se pasa el nuevo valor
        If Me.a_str_reporte_categoria <> Me.m_str_reporte_categoria Then
            m_db.AddInParameter(o_dbc, "@p_reporte_categoria", DbType.String, Me.a_str_reporte_categoria)
        End If

        'se pasa el nuevo valor
        If Me.a_int_id_categoria <> Me.m_int_id_categoria Then
            m_db.AddInParameter(o_dbc, "@p_id_categoria", DbType.Int32, Me.a_int_id_categoria)
        End If

        'se pasa el nuevo valor
        If Me.a_int_id_reporte <> Me.m_int_id_reporte Then
            m_db.AddInParameter(o_dbc, "@p_id_reporte", DbType.Int32, Me.a_int_id_reporte)
        End If

        'llaves de servicio : se usan para validación de seguridad utilizeando el API de validaciín de aplicaciones fenvovel
        m_db.AddInParameter(o_dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' The affected-row count is stored but not examined, so an id that matches no row still
        ' returns an empty string; only a thrown exception produces a non-empty message.
        Dim afectados As Integer
        Try
            ' With a transaction the command runs on that transaction's connection, which lets the
            ' bulk methods group several calls; without one, Enterprise Library opens and closes
            ' its own connection.
            If p_trn IsNot Nothing Then
                afectados = m_db.ExecuteNonQuery(o_dbc, p_trn)
            Else
                afectados = m_db.ExecuteNonQuery(o_dbc)
            End If
            ' Si llega a este punto significa que no ocurrió ningún error
        Catch ex As Exception
            funcion = ex.Message()
        End Try
        Return funcion
    End Function

    '*********************** inicio f_strInsertar
    'Entrada : 
    'Salida : 
    'Descripcion : Insertar rep_reporte_categoria
    '**************************************************************************************************
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates m_db when it is Nothing, as after deserialization, so a restored instance can
        ' still insert.
        If m_db Is Nothing Then
            Dim o_con As New conexion
            m_db = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)
        End If
        Dim o_drr_datareader As SqlDataReader = Nothing
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("ins_rep_reporte_categoria")
        Dim funcion As String = ""

        ' uid and eid are kept on the object as well as sent, so the getters report them after the
        ' insert.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        m_db.AddInParameter(o_dbc, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(o_dbc, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria", DbType.String, Me.a_str_reporte_categoria)
        m_db.AddInParameter(o_dbc, "@p_id_categoria", DbType.Int32, Me.a_int_id_categoria)
        m_db.AddInParameter(o_dbc, "@p_id_reporte", DbType.Int32, Me.a_int_id_reporte)
        ' The same user id is sent as creator and as modifier; the active flag is not sent on
        ' insert.
        m_db.AddInParameter(o_dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        'llaves de servicio : se usan para validación de seguridad utilizeando el API de validaciín de aplicaciones fenvovel
        Try
            'Ejeutar el comando
            If p_trn IsNot Nothing Then
                o_drr_datareader = m_db.ExecuteReader(o_dbc, p_trn)
            Else
                o_drr_datareader = m_db.ExecuteReader(o_dbc)
            End If
            ' The procedure must return the new row with an id column, which becomes a_int_id. No
            ' row gives a fixed message and an exception gives its own message, so an empty return
            ' is the only success signal.
            If o_drr_datareader.Read Then
                Me.a_int_id = o_drr_datareader("id")
            Else
                funcion = "No se insertó el registro"
            End If
        Catch ex As Exception
            funcion = ex.Message
        Finally
            If Not o_drr_datareader Is Nothing Then
                If Not o_drr_datareader.IsClosed Then
                    o_drr_datareader.Close()
                End If
            End If
        End Try
        Return funcion
    End Function


    '*********************** inicio f_strActivar
    'Entrada : 
    'Descripcion : Actualiza el valor de active a lo especificado en a_bol_active
    '**************************************************************************************************
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Sends a_bol_active unconditionally, unlike f_strActualizar, so the flag is written even
        ' when it equals the loaded value; the bulk methods rely on this by setting a_int_id and
        ' a_bol_active before each call.
        Dim funcion As String = ""
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("act_rep_reporte_categoria")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
        'llaves de servicio : se usan para validación de seguridad utilizeando el API de validaciín de aplicaciones fenvovel
        m_db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Dim afectados As Integer
        Try
            If p_trn IsNot Nothing Then
                afectados = m_db.ExecuteNonQuery(o_dbc, p_trn)
            Else
                afectados = m_db.ExecuteNonQuery(o_dbc)
            End If
        Catch ex As Exception
            ' Failure text is prefixed with the class name, unlike f_strActualizar and
            ' f_strInsertar, which return the bare message.
            funcion = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return funcion
    End Function

    '*********************** inicio f_strActivarXID
    'Entrada : 
    'Salida : 
    'Descripcion : acrivar por el id
    '**************************************************************************************************
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                                      ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim funcion As String = ""
        Dim o_con As New conexion
        ' Builds its own Database on each call, so no instance is needed; passing Nothing for
        ' p_trn runs the command on its own connection.
        Dim db As Database = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)
        Dim o_dbc As DbCommand = db.GetSqlStringCommand("act_rep_reporte_categoria")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        db.AddInParameter(o_dbc, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text 0 means inactive; every other string activates. Example: 0 gives
        ' False, while 1, an empty string or the text false all give True.
        db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        'llaves de servicio : se usan para validación de seguridad utilizeando el API de validaciín de aplicaciones fenvovel
        db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Dim afectados As Integer
        Try
            If p_trn IsNot Nothing Then
                afectados = db.ExecuteNonQuery(o_dbc, p_trn)
            Else
                afectados = db.ExecuteNonQuery(o_dbc)
            End If
        Catch ex As Exception
            funcion = " - f_strActivarXID : " + ex.Message
        End Try
        Return funcion
    End Function

    '*********************** inicio f_dttrep_reporte_categorias
    'Entrada : p_str_filtro, p_str_orden. p_str_campos ; llave publica, eid de empresa
    'Descripcion : Listar por filtro
    'Salida : Devuelve un DataTable de tipo rep_reporte_categoria
    '**************************************************************************************************
    Public Overloads Shared Function f_dttrep_reporte_categorias(ByVal p_str_filtro As String, ByVal p_str_orden As String, _
                                                                  ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim o_dts_datos As New DataSet
        Dim o_dbc As DbCommand
        Dim o_con As New conexion
        Dim db As Database = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)

        ' An empty eid selects the unscoped procedure with no @p_eid; any other value selects the
        ' _m variant and passes the eid to it.
        If p_str_eid = "" Then
            o_dbc = db.GetSqlStringCommand("sel_rep_reporte_categorias")
        Else
            o_dbc = db.GetSqlStringCommand("sel_rep_reporte_categorias_m")
            db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        ' Filter, order and field list are added only when non-empty, so an empty string leaves
        ' the parameter out rather than sending an empty value. The filter is passed as text; the
        ' bulk methods build it as [id_reporte]=N or [id_categoria]=N.
        o_dbc.CommandType = CommandType.StoredProcedure
        'AGREGAR LOS DEMAS PARAMETROS 
        If p_str_filtro <> "" Then
            db.AddInParameter(o_dbc, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(o_dbc, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(o_dbc, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ' Only the first result table is returned, renamed rep_reporte_categoria; a result
            ' with no table fails at Tables(0) and is rethrown with the method name as prefix.
            o_dts_datos = db.ExecuteDataSet(o_dbc)
            o_dts_datos.Tables(0).TableName = "rep_reporte_categoria"
            Return o_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttrep_reporte_categorias : " & ex.Message)
        End Try
    End Function

    '*********************** inicio f_dttListarep_reporte_categorias
    'Entrada : eid de empresa
    'Descripcion : Listar por filtro
    'Salida : Devuelve un DataTable de tipo rep_reporte_categoria
    '**************************************************************************************************
    Public Overloads Shared Function f_dttListarep_reporte_categorias(ByVal p_str_eid As String) As DataTable

        Dim o_dts_datos As New DataSet
        Dim o_dbc As DbCommand
        Dim o_con As New conexion
        Dim db As Database = conexion.CrearBaseDatos(o_con.f_str_cadenaConexion)

        ' Same eid rule as f_dttrep_reporte_categorias, but no filter, order or field parameters
        ' are ever sent.
        If p_str_eid = "" Then
            o_dbc = db.GetSqlStringCommand("lis_rep_reporte_categorias")
        Else
            o_dbc = db.GetSqlStringCommand("lis_rep_reporte_categorias_m")
            db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        o_dbc.CommandType = CommandType.StoredProcedure
        Try
            o_dts_datos = db.ExecuteDataSet(o_dbc)
            o_dts_datos.Tables(0).TableName = "rep_reporte_categoria"
            Return o_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_reporte_categorias : " & ex.Message)
        End Try
    End Function

    'Entrada : 
    'Descripcion : carga los auxiliares de las llaves foráneas 
    'Salida : 
    '**************************************************************************************************

    Public Sub f_str_enlazarAuxiliares()
        Dim o_dts_categorias As New DataSet
        Dim o_dbc As DbCommand
        ' a_int_id is the only parameter, so it must already be set by the load constructor or by
        ' an insert.
        o_dbc = m_db.GetSqlStringCommand("reg_rep_reporte_categoria_aux")
        o_dbc.CommandType = CommandType.StoredProcedure

        'aGregamos parámetros
        m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            o_dts_categorias = m_db.ExecuteDataSet(o_dbc)
            ' The two names are copied only when the result is exactly one table with exactly one
            ' row; in every other case both aux fields keep their previous values. Errors, a
            ' missing column included, are rethrown with the class name.
            If o_dts_categorias.Tables.Count = 1 Then
                If o_dts_categorias.Tables(0).Rows.Count = 1 Then
                    Me.a_str_categoria_aux = o_dts_categorias.Tables(0).Rows(0)("categoria")
                    Me.a_str_reporte_aux = o_dts_categorias.Tables(0).Rows(0)("reporte")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    '*********************** inicio f_strActualizar_rep_reporte_categoria_aux
    'Entrada : uid, id_categoria_categoria_categoria_categoria, reporte_reporte_reporte_codigo
    'Descripcion : Actualizar rep_reporte_categoria a partir de los datos auxiliares
    'Retorna cadena vacia si actualizó o un mensaje d eerror en otro caso
    '**************************************************************************************************
    Public Function f_strActualizar_rep_reporte_categoria_aux(ByVal p_str_uid As String, _
                                         ByVal p_str_reporte_categoria_categoria_categoria As String, _
                                         ByVal p_str_reporte_categoria_categoria_categoria_codigo As String, _
                                         ByVal p_str_reporte_categoria_reporte_reporte As String, _
                                         ByVal p_str_reporte_categoria_reporte_reporte_codigo As String) As String

        Dim dts_data As New DataSet
        Dim funcion As String = ""

        ' Calls ins_rep_reporte_categoria_aux with the same parameters as
        ' f_strInsertar_rep_reporte_categoria_aux, so both methods run the same procedure. No
        ' field of this instance is read or written apart from m_db.
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("ins_rep_reporte_categoria_aux")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        m_db.AddInParameter(o_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_categoria_categoria", DbType.String, p_str_reporte_categoria_categoria_categoria)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_categoria_categoria_codigo", DbType.String, p_str_reporte_categoria_categoria_categoria_codigo)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_reporte_reporte", DbType.String, p_str_reporte_categoria_reporte_reporte)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_reporte_reporte_codigo", DbType.String, p_str_reporte_categoria_reporte_reporte_codigo)

        Try
            dts_data = m_db.ExecuteDataSet(o_dbc)
            ' The result is the v_count column from the first row of the last result table,
            ' converted to String, so its text comes from the procedure. No table or no row
            ' throws, and then the exception message is returned; Dispose runs only on the success
            ' path.
            funcion = dts_data.Tables(dts_data.Tables.Count - 1).Rows(0).Item("v_count")
            dts_data.Dispose()
            ' Si llega a este punto significa que no ocurrió ningún error
        Catch ex As Exception
            funcion = ex.Message
        End Try
        Return funcion
    End Function


    '*********************** inicio f_strInsertar_rep_reporte_categoria_aux
    'Entrada : 
    'Descripcion : Insertar rep_reporte_categoria a partir de los datos auxiliares
    'Retorna cadena vacia si insertó o un mensaje d eerror en otro caso
    '**************************************************************************************************
    Public Function f_strInsertar_rep_reporte_categoria_aux(ByVal p_str_uid As String, _
                                         ByVal p_str_reporte_categoria_categoria_categoria As String, _
                                         ByVal p_str_reporte_categoria_categoria_categoria_codigo As String, _
                                         ByVal p_str_reporte_categoria_reporte_reporte As String, _
                                         ByVal p_str_reporte_categoria_reporte_reporte_codigo As String) As String

        Dim dts_data As New DataSet
        Dim funcion As String = ""
        Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("ins_rep_reporte_categoria_aux")
        o_dbc.CommandType = CommandType.StoredProcedure
        'aGregamos parámetros
        m_db.AddInParameter(o_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_categoria_categoria", DbType.String, p_str_reporte_categoria_categoria_categoria)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_categoria_categoria_codigo", DbType.String, p_str_reporte_categoria_categoria_categoria_codigo)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_reporte_reporte", DbType.String, p_str_reporte_categoria_reporte_reporte)
        m_db.AddInParameter(o_dbc, "@p_reporte_categoria_reporte_reporte_codigo", DbType.String, p_str_reporte_categoria_reporte_reporte_codigo)

        Try
            dts_data = m_db.ExecuteDataSet(o_dbc)
            ' Same result rule as the update variant: the v_count text of the last table's first
            ' row, or an exception message.
            funcion = dts_data.Tables(dts_data.Tables.Count - 1).Rows(0).Item("v_count")
            dts_data.Dispose()
            ' Si llega a este punto significa que no ocurrió ningún error
        Catch ex As Exception
            funcion = ex.Message
        End Try
        Return funcion
    End Function

    ''' <summary>
    ''' Makes the categories linked to one report match the ids in categoria, inside one transaction
    ''' on a connection from m_db. Every existing link is deactivated first; each requested category
    ''' is then reactivated if it already has a row, or inserted if not. Example: rows for
    ''' categories 3 and 5, categoria = {5, 8}: 3 and 5 are deactivated, 5 is reactivated and 8
    ''' inserted, so 3 ends inactive. The loops use this instance's a_ fields as scratch state, so
    ''' afterwards they hold the last processed row.
    ''' </summary>
    Public Function f_str_actualizarXreporte(ByVal categoria() As Integer, ByVal p_int_idreporte As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim mensaje As String = ""
        Dim cn As DbConnection = m_db.CreateConnection
        'inicio de transaccion
        Using cn
            cn.Open()
            Dim trn As DbTransaction = cn.BeginTransaction

            Try
                ' The current rows come from f_dttrep_reporte_categorias, which opens its own
                ' Database outside trn. dtRs is read once and never refreshed, so a new category
                ' listed twice in categoria is inserted twice, and an existing one listed twice is
                ' activated twice.
                Dim dtRs As DataTable = f_dttrep_reporte_categorias("[id_reporte]=" & p_int_idreporte, "", "id,[id_categoria],active", p_str_eid)

                ' Inactivar todos los actuales
                Me.a_bol_active = False
                ' The False set just above is sent with each row id, deactivating every current
                ' link for this report.
                For Each dr As DataRow In dtRs.Rows
                    Me.a_int_id = dr.Item("id")
                    mensaje = mensaje & Me.f_strActivar(trn)
                Next
                ' Activar e insertar lo seleccionado
                For Each id_item As Integer In categoria
                    ' a_bol_active is also the found flag: reset to False for each requested id,
                    ' set to True when a matching row is reactivated, and read after the inner
                    ' loop to decide whether to insert.
                    Me.a_bol_active = False
                    For Each dr As DataRow In dtRs.Rows ' En todos los datos procesados
                        ' The DataRow value is an Object; the match relies on implicit conversion
                        ' to compare it with the Integer id.
                        If id_item = dr.Item("id_categoria") Then ' Si el elemento ya existe
                            Me.a_bol_active = True
                            Me.a_int_id = dr.Item("id")
                            mensaje = mensaje & Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not (Me.a_bol_active) Then  ' Elemento Nuevo
                        ' The insert also sends a_str_reporte_categoria as it currently stands on
                        ' the instance, and the new id it returns overwrites a_int_id.
                        Me.a_int_id_reporte = p_int_idreporte
                        Me.a_int_id_categoria = id_item
                        mensaje = mensaje & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commit runs only when mensaje is still empty. f_strActivar and f_strInsertar
                ' return their failures as messages instead of throwing, so any text in mensaje
                ' rolls the transaction back. Callers must treat any non-empty result as a
                ' failure.
                If mensaje = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If

            Catch ex As Exception
                ' A thrown exception triggers a rollback and appends its message; if Rollback
                ' itself throws, the rollback exception's type and message are appended instead of
                ' the original message.
                Try
                    trn.Rollback()
                    mensaje = mensaje & ex.Message
                Catch ex2 As Exception
                    mensaje = mensaje & "Rollback Exception Type: " & ex2.GetType().ToString()
                    mensaje = mensaje & " - Message: " & ex2.Message
                End Try
            Finally
                ' Both this Close and the Using block release the connection; closing an already
                ' closed connection does nothing.
                cn.Close()
            End Try
        End Using
        Return mensaje
    End Function

    ''' <summary>
    ''' Counterpart of f_str_actualizarXreporte with the roles swapped: the links of one category
    ''' are made to match the report ids in reporte, reading id_reporte instead of id_categoria. The
    ''' same scratch use of the a_ fields, the same duplicate behaviour and the same commit rule
    ''' apply.
    ''' </summary>
    Public Function f_str_actualizarXcategoria(ByVal reporte() As Integer, ByVal p_int_idcategoria As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim mensaje As String = ""
        Dim cn As DbConnection = m_db.CreateConnection
        'inicio de transaccion
        Using cn
            cn.Open()
            Dim trn As DbTransaction = cn.BeginTransaction

            Try
                Dim dtRs As DataTable = f_dttrep_reporte_categorias("[id_categoria]=" & p_int_idcategoria, "", "id,[id_reporte],active", p_str_eid)

                ' Inactivar todos los actuales
                Me.a_bol_active = False
                For Each dr As DataRow In dtRs.Rows
                    Me.a_int_id = dr.Item("id")
                    mensaje = mensaje & Me.f_strActivar(trn)
                Next
                ' Activar e insertar lo seleccionado
                For Each id_item As Integer In reporte
                    ' Example: rows for reports 2 and 4, reporte = {4}: both are deactivated, 4 is
                    ' reactivated and nothing is inserted; an empty reporte array leaves every
                    ' link of the category inactive and still commits.
                    Me.a_bol_active = False
                    For Each dr As DataRow In dtRs.Rows ' En todos los datos procesados
                        If id_item = dr.Item("id_reporte") Then ' Si el elemento ya existe
                            Me.a_bol_active = True
                            Me.a_int_id = dr.Item("id")
                            mensaje = mensaje & Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not (Me.a_bol_active) Then  ' Elemento Nuevo
                        ' A new link takes the fixed category and the requested report;
                        ' a_str_reporte_categoria goes in as it currently stands on the instance.
                        Me.a_int_id_categoria = p_int_idcategoria
                        Me.a_int_id_reporte = id_item
                        mensaje = mensaje & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commits only when no deactivate, reactivate or insert call returned text; any
                ' returned message rolls back every call made in this method.
                If mensaje = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If

            Catch ex As Exception
                Try
                    trn.Rollback()
                    mensaje = mensaje & ex.Message
                Catch ex2 As Exception
                    mensaje = mensaje & "Rollback Exception Type: " & ex2.GetType().ToString()
                    mensaje = mensaje & " - Message: " & ex2.Message
                End Try
            Finally
                cn.Close()
            End Try
        End Using
        Return mensaje
    End Function

End Class
End Namespace
