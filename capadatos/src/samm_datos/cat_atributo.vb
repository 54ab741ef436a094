' Moves one attribute row between a set of stored procedures and an in-memory object with two
' copies of each column: editable a_ fields and a private m_ snapshot. The loading constructor
' fills both copies from one reader row. f_strActualizar sends only the a_ fields that differ from
' the snapshot, then refreshes it. f_strInsertar sends every field and reads back the new id.
' Activation runs per instance or, shared, by id. Other functions return single DataTables of this
' attribute's related rows or of filtered lists. Write methods report failure as a returned
' message string, while read methods throw a wrapped exception.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Data-layer record for one attribute row. The a_ fields are the editable values. The m_
    ''' fields keep the values as last loaded or updated, and f_strActualizar compares the two sets to decide which
    ''' columns to send. The class is serializable, but the database handle is not carried across.
    ''' </summary>
    <Serializable()>
Public Class cat_atributo
    ''' <summary>
    ''' Stays 0 until the loading constructor or f_strInsertar sets it, and every related-list query
    ''' and update uses it as the row key.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The literal 1 converts to True for a Boolean, so a new object starts active, variable and
    ''' highlighted, while esObligatorio starts False from 0.
    ''' </summary>
    Public a_bol_active As Boolean = 1
    Public a_str_atributo As String = ""
    Public a_str_atributo_codigo As String = ""
    Public a_str_nombreControl As String = ""
    Public a_bol_esVariable As Boolean = 1
    Public a_bol_resaltado As Boolean = 1
    Public a_dbl_valorMinimo As Double = 0
    Public a_dbl_ValorMaximo As Double = 0
    Public a_int_id_seccionAtributo As Integer = 0
    ''' <summary>
    ''' The _aux strings are display text that only f_str_enlazarAuxiliares fills, and no save
    ''' method sends them.
    ''' </summary>
    Public a_str_seccionAtributo_aux As String = ""
    Public a_int_id_tipoAtributo As Integer = 0
    Public a_str_tipoAtributo_aux As String = ""
    Public a_int_id_unidad As Integer = 0
    Public a_str_unidad_aux As String = ""
    Public a_bol_esObligatorio As Boolean = 0

    ''' <summary>
    ''' Snapshot of the last loaded or updated values. The loading constructor and a successful
    ''' update write these. Insert leaves them untouched.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = 1
    Private m_str_atributo As String = ""
    Private m_str_atributo_codigo As String = ""
    Private m_str_nombreControl As String = ""
    Private m_bol_esVariable As Boolean = 1
    Private m_bol_resaltado As Boolean = 1
    Private m_dbl_valorMinimo As Double = 0
    Private m_dbl_ValorMaximo As Double = 0
    Private m_int_id_seccionAtributo As Integer = 0
    Private m_str_seccionAtributo_aux As String = ""
    Private m_int_id_tipoAtributo As Integer = 0
    Private m_str_tipoAtributo_aux As String = ""
    Private m_int_id_unidad As Integer = 0
    Private m_str_unidad_aux As String = ""
    Private m_bol_esObligatorio As Boolean = 0

    ''' <summary>
    ''' Set by the loading constructor or from f_strInsertar's arguments, and readable only through
    ''' the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on update and activation, and as both creating and modifying user
    ''' on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so it is Nothing after deserialization. f_strInsertar, f_strActualizar,
    ''' f_strActivar and the f_dtt_ list methods rebuild it. Every other instance method assumes
    ''' it is already set.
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
    ''' Builds an empty record with all defaults and an open database handle, ready for the a_
    ''' fields to be filled before f_strInsertar.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the row with id p_id through reg_cat_atributo, copying each non-NULL column into both
    ''' the a_ field and its m_ snapshot so the two start equal.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr_rec As SqlClient.SqlDataReader = Nothing
        Dim dbcdc_comando As DbCommand = m_db.GetSqlStringCommand("reg_cat_atributo")
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcdc_comando, "@p_id", DbType.Int32, p_id)
        Try
            dtr_rec = m_db.ExecuteReader(dbcdc_comando)
            ' When no row comes back, no error is raised and every field keeps its default, so
            ' a_int_id stays 0.
            If dtr_rec.Read Then
                ' A SQL NULL arrives as DBNull, whose runtime type name is System.DBNull. Skipping
                ' it leaves the a_ and m_ values at the same default, so a later update does not
                ' send that column.
                If dtr_rec("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = dtr_rec("id")
                    m_int_id = Me.a_int_id
                End If
                ' uid and eid have no editable a_ copy, so they are kept only in private fields.
                If dtr_rec("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dtr_rec("uid")
                End If
                If dtr_rec("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtr_rec("eid")
                End If
                If dtr_rec("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = dtr_rec("active")
                    m_bol_active = Me.a_bol_active
                End If
                If dtr_rec("atributo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_atributo = dtr_rec("atributo")
                    m_str_atributo = Me.a_str_atributo
                End If
                If dtr_rec("atributo_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_atributo_codigo = dtr_rec("atributo_codigo")
                    m_str_atributo_codigo = Me.a_str_atributo_codigo
                End If
                If dtr_rec("nombreControl").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_nombreControl = dtr_rec("nombreControl")
                    m_str_nombreControl = Me.a_str_nombreControl
                End If
                If dtr_rec("esVariable").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_esVariable = dtr_rec("esVariable")
                    m_bol_esVariable = Me.a_bol_esVariable
                End If
                If dtr_rec("resaltado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_resaltado = dtr_rec("resaltado")
                    m_bol_resaltado = Me.a_bol_resaltado
                End If
                If dtr_rec("valorMinimo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_dbl_valorMinimo = dtr_rec("valorMinimo")
                    m_dbl_valorMinimo = Me.a_dbl_valorMinimo
                End If
                If dtr_rec("ValorMaximo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_dbl_ValorMaximo = dtr_rec("ValorMaximo")
                    m_dbl_ValorMaximo = Me.a_dbl_ValorMaximo
                End If
                If dtr_rec("id_seccionAtributo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_seccionAtributo = dtr_rec("id_seccionAtributo")
                    m_int_id_seccionAtributo = Me.a_int_id_seccionAtributo
                End If
                If dtr_rec("id_tipoAtributo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_tipoAtributo = dtr_rec("id_tipoAtributo")
                    m_int_id_tipoAtributo = Me.a_int_id_tipoAtributo
                End If
                If dtr_rec("id_unidad").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_unidad = dtr_rec("id_unidad")
                    m_int_id_unidad = Me.a_int_id_unidad
                End If
                If dtr_rec("esObligatorio").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_esObligatorio = dtr_rec("esObligatorio")
                    m_bol_esObligatorio = Me.a_bol_esObligatorio
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the Finally block checks IsClosed again,
            ' so a second Close is not attempted. The new exception carries only the original
            ' message, prefixed with the type name.
            If Not dtr_rec Is Nothing Then
                If Not dtr_rec.IsClosed Then
                    dtr_rec.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dtr_rec Is Nothing Then
                If Not dtr_rec.IsClosed Then
                    dtr_rec.Close()
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure, so callers must test
    ''' for "" rather than catch.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_numeroRegistros As Integer
        Dim v_str_retorno As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbcdc_Comando As DbCommand = m_db.GetSqlStringCommand("upd_cat_atributo")
        dbcdc_Comando.CommandType = CommandType.StoredProcedure
        ' The key comes from a_int_id, not the snapshot, so changing a_int_id retargets the update
        ' to another row.
        m_db.AddInParameter(dbcdc_Comando, "@p_id", DbType.Int32, Me.a_int_id)

        ' Each column is added only when its a_ value differs from the snapshot. For example,
        ' loading atributo "A" and setting it to "B" sends @p_atributo, but setting it back to "A"
        ' sends nothing for that column.
        If Not (Me.a_bol_active = m_bol_active) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Me.a_str_atributo <> m_str_atributo Then
            m_db.AddInParameter(dbcdc_Comando, "@p_atributo", DbType.String, Me.a_str_atributo)
        End If
        If Me.a_str_atributo_codigo <> m_str_atributo_codigo Then
            m_db.AddInParameter(dbcdc_Comando, "@p_atributo_codigo", DbType.String, Me.a_str_atributo_codigo)
        End If
        If Me.a_str_nombreControl <> m_str_nombreControl Then
            m_db.AddInParameter(dbcdc_Comando, "@p_nombreControl", DbType.String, Me.a_str_nombreControl)
        End If
        If Not (Me.a_bol_esVariable = m_bol_esVariable) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_esVariable", DbType.Boolean, Me.a_bol_esVariable)
        End If
        If Not (Me.a_bol_resaltado = m_bol_resaltado) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_resaltado", DbType.Boolean, Me.a_bol_resaltado)
        End If
        ' Doubles are compared exactly, so any bit-level difference, even from rounding, counts as
        ' a change.
        If Not (Me.a_dbl_valorMinimo = m_dbl_valorMinimo) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_valorMinimo", DbType.Double, Me.a_dbl_valorMinimo)
        End If
        If Not (Me.a_dbl_ValorMaximo = m_dbl_ValorMaximo) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_ValorMaximo", DbType.Double, Me.a_dbl_ValorMaximo)
        End If
        If Not (Me.a_int_id_seccionAtributo = m_int_id_seccionAtributo) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_id_seccionAtributo", DbType.Int32, Me.a_int_id_seccionAtributo)
        End If
        If Not (Me.a_int_id_tipoAtributo = m_int_id_tipoAtributo) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_id_tipoAtributo", DbType.Int32, Me.a_int_id_tipoAtributo)
        End If
        If Not (Me.a_int_id_unidad = m_int_id_unidad) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
        End If
        If Not (Me.a_bol_esObligatorio = m_bol_esObligatorio) Then
            m_db.AddInParameter(dbcdc_Comando, "@p_esObligatorio", DbType.Boolean, Me.a_bol_esObligatorio)
        End If
        ' The id and the modifying user are always sent, even when no field changed. The m_
        ' snapshot is refreshed after a successful call, so a second call on the same object sends
        ' only the fields changed since then.
        m_db.AddInParameter(dbcdc_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it. Without one, the library runs it on its own
            ' connection.
            If Not p_trn Is Nothing Then
                v_int_numeroRegistros = m_db.ExecuteNonQuery(dbcdc_Comando, p_trn)
            Else
                v_int_numeroRegistros = m_db.ExecuteNonQuery(dbcdc_Comando)
            End If
            ' The snapshot is refreshed only after the command returns without error. A failed
            ' call leaves it as it was, so a retry sends the same columns again. With p_trn, the
            ' refresh happens before the caller commits. m_int_id and the _aux snapshot fields are
            ' not refreshed here.
            m_bol_active = Me.a_bol_active
            m_str_atributo = Me.a_str_atributo
            m_str_atributo_codigo = Me.a_str_atributo_codigo
            m_str_nombreControl = Me.a_str_nombreControl
            m_bol_esVariable = Me.a_bol_esVariable
            m_bol_resaltado = Me.a_bol_resaltado
            m_dbl_valorMinimo = Me.a_dbl_valorMinimo
            m_dbl_ValorMaximo = Me.a_dbl_ValorMaximo
            m_int_id_seccionAtributo = Me.a_int_id_seccionAtributo
            m_int_id_tipoAtributo = Me.a_int_id_tipoAtributo
            m_int_id_unidad = Me.a_int_id_unidad
            m_bol_esObligatorio = Me.a_bol_esObligatorio
        Catch ex As Exception
            v_str_retorno = ex.Message
        End Try
        Return v_str_retorno
    End Function
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_str_retorno As String = ""
        Dim dtr_rec As SqlClient.SqlDataReader = Nothing
        ' The handle is also restored here when it is missing, so an insert works on a deserialized
        ' object.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbcdc_Comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_atributo")
        ' uid and eid are stored before the command runs, so the getters return the given values
        ' even when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcdc_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcdc_Comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbcdc_Comando, "@p_atributo", DbType.String, Me.a_str_atributo)
        m_db.AddInParameter(dbcdc_Comando, "@p_atributo_codigo", DbType.String, Me.a_str_atributo_codigo)
        m_db.AddInParameter(dbcdc_Comando, "@p_nombreControl", DbType.String, Me.a_str_nombreControl)
        m_db.AddInParameter(dbcdc_Comando, "@p_esVariable", DbType.Boolean, Me.a_bol_esVariable)
        m_db.AddInParameter(dbcdc_Comando, "@p_resaltado", DbType.Boolean, Me.a_bol_resaltado)
        m_db.AddInParameter(dbcdc_Comando, "@p_valorMinimo", DbType.Double, Me.a_dbl_valorMinimo)
        m_db.AddInParameter(dbcdc_Comando, "@p_ValorMaximo", DbType.Double, Me.a_dbl_ValorMaximo)
        m_db.AddInParameter(dbcdc_Comando, "@p_id_seccionAtributo", DbType.Int32, Me.a_int_id_seccionAtributo)
        m_db.AddInParameter(dbcdc_Comando, "@p_id_tipoAtributo", DbType.Int32, Me.a_int_id_tipoAtributo)
        m_db.AddInParameter(dbcdc_Comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
        m_db.AddInParameter(dbcdc_Comando, "@p_esObligatorio", DbType.Boolean, Me.a_bol_esObligatorio)
        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(dbcdc_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcdc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dtr_rec = m_db.ExecuteReader(dbcdc_Comando, p_trn)
            Else
                dtr_rec = m_db.ExecuteReader(dbcdc_Comando)
            End If
            ' The procedure is expected to return a row with an id column. For example, a returned
            ' id of 57 becomes a_int_id = 57, which the f_dtt_ methods then use as the key.
            If dtr_rec.Read Then
                Me.a_int_id = dtr_rec("id")
            Else
                ' The command ran but returned no row, so a_int_id keeps its previous value.
                v_str_retorno = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_retorno = ex.Message
        Finally
            If Not dtr_rec Is Nothing Then
                If Not dtr_rec.IsClosed Then
                    dtr_rec.Close()
                End If
            End If
        End Try
        Return v_str_retorno
    End Function
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_numeroRegistros As Integer
        Dim v_str_retorno As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbcdc_comando As DbCommand = m_db.GetSqlStringCommand("act_cat_atributo")
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbcdc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbcdc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_numeroRegistros = m_db.ExecuteNonQuery(dbcdc_comando, p_trn)
            Else
                v_int_numeroRegistros = m_db.ExecuteNonQuery(dbcdc_comando)
            End If
        Catch ex As Exception
            ' The error text is prefixed with the type and method name, unlike f_strActualizar,
            ' which returns the bare message.
            v_str_retorno = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_retorno
    End Function
    ''' <summary>
    ''' Works without an instance, building its own database handle from the connection string on
    ''' every call. p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim v_int_numeroRegistros As Integer
        Dim v_str_retorno As String = ""
        Dim dbcdc_comando As DbCommand
        Dim dbDatabase As Database
        Dim v_str_cadenaConexion As String = New conexion().f_str_cadenaConexion()
        dbDatabase = conexion.CrearBaseDatos(v_str_cadenaConexion)
        dbcdc_comando = dbDatabase.GetSqlStringCommand("act_cat_atributo")
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id such as "abc" throws to the caller instead
        ' of coming back as a returned message.
        dbDatabase.AddInParameter(dbcdc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" maps to False. "1", "", "false" and every other value map to
        ' True.
        dbDatabase.AddInParameter(dbcdc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        dbDatabase.AddInParameter(dbcdc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                v_int_numeroRegistros = dbDatabase.ExecuteNonQuery(dbcdc_comando, p_trn)
            Else
                v_int_numeroRegistros = dbDatabase.ExecuteNonQuery(dbcdc_comando)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, this prefix has no type name.
            v_str_retorno = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_str_retorno
    End Function
    Public Shared Function f_dttcat_atributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        Dim dbdDatabase As Database
        Dim v_str_cadenaConexion As String = New conexion().f_str_cadenaConexion()
        dbdDatabase = conexion.CrearBaseDatos(v_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcdc_comando = dbdDatabase.GetSqlStringCommand("sel_cat_atributos")
        Else
            dbcdc_comando = dbdDatabase.GetSqlStringCommand("sel_cat_atributos_m")
            dbdDatabase.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field strings are left out entirely, so the procedure receives no
        ' parameter for them rather than an empty string.
        If p_str_filtro <> "" Then
            dbdDatabase.AddInParameter(dbcdc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            dbdDatabase.AddInParameter(dbcdc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            dbdDatabase.AddInParameter(dbcdc_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dtsdts_datos = dbdDatabase.ExecuteDataSet(dbcdc_comando)
            ' Only the first table is returned, renamed cat_atributo. Any further result sets are
            ' discarded.
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            ' Failures are rethrown with the function name prefixed. Unlike the write methods,
            ' this method never returns an error string.
            Throw New Exception("f_dttcat_atributos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid-based choice between the plain and _m procedures as f_dttcat_atributos, but without
    ''' filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_atributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        Dim dbdDatabase As Database
        Dim v_str_cadenaConexion As String = New conexion().f_str_cadenaConexion()
        dbdDatabase = conexion.CrearBaseDatos(v_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcdc_comando = dbdDatabase.GetSqlStringCommand("lis_cat_atributos")
        Else
            dbcdc_comando = dbdDatabase.GetSqlStringCommand("lis_cat_atributos_m")
            dbdDatabase.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure

        Try
            dtsdts_datos = dbdDatabase.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_atributos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the three _aux display strings for a_int_id from reg_cat_atributo_aux.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        dbcdc_comando = m_db.GetSqlStringCommand("reg_cat_atributo_aux")
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            ' The strings change only when exactly one table with exactly one row comes back. Any
            ' other shape leaves them as they were, without an error.
            If dtsdts_datos.Tables.Count = 1 Then
                If dtsdts_datos.Tables(0).Rows.Count = 1 Then
                    Me.a_str_seccionAtributo_aux = dtsdts_datos.Tables(0).Rows(0).Item("seccionAtributo")
                    Me.a_str_tipoAtributo_aux = dtsdts_datos.Tables(0).Rows(0).Item("tipoAtributo")
                    Me.a_str_unidad_aux = dtsdts_datos.Tables(0).Rows(0).Item("unidad")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the rows linked to this attribute, keyed by a_int_id, so it is meaningful only after
    ''' loading or inserting. The eid picks the plain or _m procedure as in the shared list methods,
    ''' and the table is renamed cat_atributo whatever it holds.
    ''' </summary>
    Public Function f_dtt_catalogo_equipo_atributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_atributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_atributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.equipo_atributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the method above, for the tariff rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtttarifa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, for the document attribute rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_documentoAtributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_doc_documentoAtributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_doc_documentoAtributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttdocumentoAtributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, for the document subtype rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_subtipoDocumento_atributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttsubtipoDocumento_atributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, for the equipment attribute rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_equipoAtributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttequipoAtributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, for the checklist test rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_pruebaCheckList_atributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_pruebaCheckList_atributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_cat_pruebaCheckList_atributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttpruebaCheckList_atributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, for the option attribute rows linked to this attribute.
    ''' </summary>
    Public Function f_dtt_opcionAtributos(ByVal p_str_eid As String) As DataTable
        Dim dtsdts_datos As New DataSet
        Dim dbcdc_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            dbcdc_comando = m_db.GetSqlStringCommand("sel_equ_opcionAtributosXatributo")
        Else
            dbcdc_comando = m_db.GetSqlStringCommand("sel_equ_opcionAtributosXatributo_m")
            m_db.AddInParameter(dbcdc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcdc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcdc_comando, "@p_id_atributo", DbType.Int32, Me.a_int_id)
        Try
            dtsdts_datos = m_db.ExecuteDataSet(dbcdc_comando)
            dtsdts_datos.Tables(0).TableName = "cat_atributo"
            Return dtsdts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttopcionAtributo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the attribute and its section, type and unit as plain names and codes, and passes all
    ''' nine strings to the procedure. None of the object's fields are read or changed. The result
    ''' is either the returned count as text or an exception message.
    ''' </summary>
    Public Function f_strActualizar_cat_atributo_aux(ByVal p_str_uid As String,
                                   ByVal p_str_atributo As String,
                                   ByVal p_str_atributo_codigo As String,
                                   ByVal p_str_atributo_seccionAtributo_seccionAtributo As String,
                                   ByVal p_str_atributo_seccionAtributo_seccionAtributo_codigo As String,
                                   ByVal p_str_atributo_tipoAtributo_tipoAtributo As String,
                                   ByVal p_str_atributo_tipoAtributo_tipoAtributo_codigo As String,
                                   ByVal p_str_atributo_unidad_unidad As String,
                                   ByVal p_str_atributo_unidad_unidad_codigo As String) As String
        Dim v_ds As New DataSet()
        Dim v_mensaje As String = ""
        Dim dbComando As DbCommand
        dbComando = m_db.GetSqlStringCommand("ins_cat_atributo_aux")
        dbComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbComando, "@p_atributo", DbType.String, p_str_atributo)
        m_db.AddInParameter(dbComando, "@p_atributo_codigo", DbType.String, p_str_atributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_seccionAtributo_seccionAtributo", DbType.String, p_str_atributo_seccionAtributo_seccionAtributo)
        m_db.AddInParameter(dbComando, "@p_atributo_seccionAtributo_seccionAtributo_codigo", DbType.String, p_str_atributo_seccionAtributo_seccionAtributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_tipoAtributo_tipoAtributo", DbType.String, p_str_atributo_tipoAtributo_tipoAtributo)
        m_db.AddInParameter(dbComando, "@p_atributo_tipoAtributo_tipoAtributo_codigo", DbType.String, p_str_atributo_tipoAtributo_tipoAtributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_unidad_unidad", DbType.String, p_str_atributo_unidad_unidad)
        m_db.AddInParameter(dbComando, "@p_atributo_unidad_unidad_codigo", DbType.String, p_str_atributo_unidad_unidad_codigo)
        Try
            v_ds = m_db.ExecuteDataSet(dbComando)
            ' Reads column v_count of the first row of the last result table. With no tables, the
            ' index is -1 and the lookup throws. With an empty last table, Rows(0) throws. In both
            ' cases the catch below returns the exception message instead of a count.
            v_mensaje = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path.
            v_ds.Dispose()
        Catch ex As Exception
            v_mensaje = ex.Message
        End Try
        Return v_mensaje
    End Function

    ''' <summary>
    ''' Builds the same nine-string call as the method above and reads its result the same way,
    ''' returning either the v_count text or an exception message.
    ''' </summary>
    Public Function f_strInsertar_cat_atributo_aux(ByVal p_str_uid As String,
                                   ByVal p_str_atributo As String,
                                   ByVal p_str_atributo_codigo As String,
                                   ByVal p_str_atributo_seccionAtributo_seccionAtributo As String,
                                   ByVal p_str_atributo_seccionAtributo_seccionAtributo_codigo As String,
                                   ByVal p_str_atributo_tipoAtributo_tipoAtributo As String,
                                   ByVal p_str_atributo_tipoAtributo_tipoAtributo_codigo As String,
                                   ByVal p_str_atributo_unidad_unidad As String,
                                   ByVal p_str_atributo_unidad_unidad_codigo As String) As String
        Dim v_ds As New DataSet()
        Dim v_mensaje As String = ""
        Dim dbComando As DbCommand
        dbComando = m_db.GetSqlStringCommand("ins_cat_atributo_aux")
        dbComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbComando, "@p_atributo", DbType.String, p_str_atributo)
        m_db.AddInParameter(dbComando, "@p_atributo_codigo", DbType.String, p_str_atributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_seccionAtributo_seccionAtributo", DbType.String, p_str_atributo_seccionAtributo_seccionAtributo)
        m_db.AddInParameter(dbComando, "@p_atributo_seccionAtributo_seccionAtributo_codigo", DbType.String, p_str_atributo_seccionAtributo_seccionAtributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_tipoAtributo_tipoAtributo", DbType.String, p_str_atributo_tipoAtributo_tipoAtributo)
        m_db.AddInParameter(dbComando, "@p_atributo_tipoAtributo_tipoAtributo_codigo", DbType.String, p_str_atributo_tipoAtributo_tipoAtributo_codigo)
        m_db.AddInParameter(dbComando, "@p_atributo_unidad_unidad", DbType.String, p_str_atributo_unidad_unidad)
        m_db.AddInParameter(dbComando, "@p_atributo_unidad_unidad_codigo", DbType.String, p_str_atributo_unidad_unidad_codigo)
        Try
            v_ds = m_db.ExecuteDataSet(dbComando)
            ' As above, the last table's first row supplies v_count. A missing table or row ends
            ' in the catch, and the exception text is returned.
            v_mensaje = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0)("v_count")
            v_ds.Dispose()
        Catch ex As Exception
            v_mensaje = ex.Message
        End Try
        Return v_mensaje
    End Function

End Class
End Namespace
