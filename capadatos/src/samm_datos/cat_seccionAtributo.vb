' Reads and writes one section-attribute catalog record through stored procedures, using an
' Enterprise Library Database object built from the connection string that conexion supplies. Each
' editable column lives twice: a public a_ field that callers change and a private m_ field that
' the loading constructor fills with the stored value. Update compares the two and sends only the
' columns that differ, while insert sends every a_ value and takes the new id back from the
' procedure. Shared members build their own Database and need no instance. Update, insert,
' activate and the aux writers report failure as a returned message, while loaders and list
' queries throw a new exception carrying the message.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable, but m_db is NonSerialized, so a deserialized copy has m_db as Nothing until
    ''' f_strInsertar rebuilds it; the other instance methods use m_db without that check.
    ''' </summary>
    <System.Serializable()> Public Class cat_seccionAtributo

        'Atributos de la Base de datos
        Public a_int_id As Integer = 0                                                      'no
        Public a_bol_active As Boolean = True                                               'no
        Public a_str_seccionAtributo As String = ""                                         'si
        Public a_str_seccionAtributo_codigo As String = ""                                  'si
        Public a_int_orden As Integer = 0                                                   'si
        Public a_int_id_usoSeccionAtributo As Integer = 0                                   'si

        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares from the related usage row; neither insert nor
        ''' update sends it.
        ''' </summary>
        Public a_str_usoSeccionAtributo_aux As String = ""                                  'aux


        ''' <summary>
        ''' Snapshot of the stored values, set only by the loading constructor and never refreshed
        ''' after a write, so a second f_strActualizar on the same object sends the same changes
        ''' again; on an object built for insert they keep their defaults, so any a_ value differing
        ''' from them counts as changed.
        ''' </summary>
        Private m_int_id As Integer = 0                                                     'no
        Private m_bol_active As Boolean = True                                              'no
        Private m_str_seccionAtributo As String = ""                                        'si
        Private m_str_seccionAtributo_codigo As String = ""                                 'si
        Private m_int_orden As Integer = 0                                                  'si
        Private m_int_id_usoSeccionAtributo As Integer = 0                                  'si


        Private m_str_usoSeccionAtributo_aux As String = ""                                 'aux

        'Variables auxiliares
        Private m_str_uid As String = ""          'Uid Única dentro de la BD
        Private m_str_eid As String = ""          'Uid de Enlazamiento con Otra BD

        ''' <summary>
        ''' Supplied by both constructors; sent as the modifying user on update and activate, and as
        ''' both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0


        ' Accesos a variablees 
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
        ''' Initialized before either constructor body runs, so the loading constructor can use it
        ''' at once; each new instance opens its own Database object.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        '________________________________________________________________ New ____________________________________________________________
        ' De tipo Insertar
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' Makes no database call here; every a_ field keeps its default until the caller sets
            ' it before f_strInsertar.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ' De tipo Actualizar
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            ' Loads the row for p_id through reg_cat_seccionAtributo and copies each non-null
            ' column into both the a_ and the m_ field, so the object starts with no pending
            ' changes; if no row comes back, nothing is copied, a_int_id stays 0 and no error is
            ' raised.
            Dim m_dtr_lector As SqlDataReader = Nothing
            Dim m_cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("reg_cat_seccionAtributo")
            m_cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(m_cmd_comando, "@p_id", DbType.Int32, p_id)

            Try
                m_dtr_lector = CType(m_db.ExecuteReader(m_cmd_comando), SqlDataReader)
                If m_dtr_lector.Read Then
                    ' A null column is detected by the runtime type name of the value, and the
                    ' field then keeps its default.
                    If m_dtr_lector.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = CType(m_dtr_lector.Item("id"), Integer) : m_int_id = a_int_id
                    End If
                    If m_dtr_lector.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(m_dtr_lector.Item("uid"), String)
                    If m_dtr_lector.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(m_dtr_lector.Item("eid"), String)
                    ' In this single-line If the colon-joined assignment belongs to the Then part,
                    ' so the m_ copy is set only when the column is not null, keeping the pair
                    ' equal.
                    If m_dtr_lector.Item("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = CType(m_dtr_lector.Item("active"), Boolean) : m_bol_active = a_bol_active
                    If m_dtr_lector.Item("seccionAtributo").GetType().ToString() <> "System.DBNull" Then a_str_seccionAtributo = CType(m_dtr_lector.Item("seccionAtributo"), String) : m_str_seccionAtributo = a_str_seccionAtributo
                    If m_dtr_lector.Item("seccionAtributo_codigo").GetType().ToString() <> "System.DBNull" Then a_str_seccionAtributo_codigo = CType(m_dtr_lector.Item("seccionAtributo_codigo"), String) : m_str_seccionAtributo_codigo = a_str_seccionAtributo_codigo
                    If m_dtr_lector.Item("orden").GetType().ToString() <> "System.DBNull" Then a_int_orden = CType(m_dtr_lector.Item("orden"), Integer) : m_int_orden = a_int_orden
                    If m_dtr_lector.Item("id_usoSeccionAtributo").GetType().ToString() <> "System.DBNull" Then a_int_id_usoSeccionAtributo = CType(m_dtr_lector.Item("id_usoSeccionAtributo"), Integer) : m_int_id_usoSeccionAtributo = a_int_id_usoSeccionAtributo
                End If
            Catch Excep As Exception
                ' Closes the reader before rethrowing; the Finally block closes again, and the
                ' IsClosed test keeps that second close from running on an already closed reader.
                If m_dtr_lector IsNot Nothing Then
                    If Not m_dtr_lector.IsClosed Then m_dtr_lector.Close()
                End If
                ' Only the message is kept, prefixed with the class name; the original exception
                ' is not attached as the inner exception.
                Throw New Exception(Me.GetType().Name + "- New   : " + Excep.Message)
            Finally
                If m_dtr_lector IsNot Nothing Then
                    If Not m_dtr_lector.IsClosed Then m_dtr_lector.Close()
                End If
            End Try

        End Sub

        '___________________________________________________________________ Actualizar ___________________________________________________________

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Returns an empty string on success or the exception message on failure; the affected
            ' row count is stored but never checked, so an id that matches no row still returns an
            ' empty string.
            Dim m_int_filas_afectadas As Integer
            Dim m_str_error As String = ""

            Dim m_cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("upd_cat_seccionAtributo")
            m_cmd_comando.CommandType = CommandType.StoredProcedure

            ' The id is always sent, but each column goes only when its a_ value differs from the
            ' loaded m_ value; e.g. loaded orden 2 and a_int_orden set to 5 adds @p_orden = 5,
            ' while unchanged columns are left out of the call entirely.
            m_db.AddInParameter(m_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(m_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_seccionAtributo <> m_str_seccionAtributo Then m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo", DbType.String, a_str_seccionAtributo)
            If a_str_seccionAtributo_codigo <> m_str_seccionAtributo_codigo Then m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_codigo", DbType.String, a_str_seccionAtributo_codigo)
            If a_int_orden <> m_int_orden Then m_db.AddInParameter(m_cmd_comando, "@p_orden", DbType.Int32, a_int_orden)
            If a_int_id_usoSeccionAtributo <> m_int_id_usoSeccionAtributo Then m_db.AddInParameter(m_cmd_comando, "@p_id_usoSeccionAtributo", DbType.Int32, Me.a_int_id_usoSeccionAtributo)

            m_db.AddInParameter(m_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


            Try
                ' With a transaction the command runs inside it and the caller decides commit or
                ' rollback; without one it runs on its own connection.
                If p_trn IsNot Nothing Then
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando, p_trn)
                Else
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando)
                End If
            Catch Excep As Exception
                m_str_error = Excep.Message()
            End Try
            Return m_str_error
        End Function

        '____________________________________________________________________ Insert _______________________________________________________________
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String

            ' Rebuilds the Database when m_db is Nothing, as it is on a deserialized copy.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim m_dtr_lector As SqlDataReader = Nothing
            Dim m_cmd_comando As Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_seccionAtributo")

            Dim m_str_error As String = ""

            ' uid and eid are stored on the object before the call and stay there even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            ' Datos de llamada configuracion para objeto sql
            m_cmd_comando.CommandType = CommandType.StoredProcedure
            ' Paso de parametros

            m_db.AddInParameter(m_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(m_cmd_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo", DbType.String, Me.a_str_seccionAtributo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_codigo", DbType.String, Me.a_str_seccionAtributo_codigo)
            m_db.AddInParameter(m_cmd_comando, "@p_orden", DbType.Int32, Me.a_int_orden)
            m_db.AddInParameter(m_cmd_comando, "@p_id_usoSeccionAtributo", DbType.Int32, Me.a_int_id_usoSeccionAtributo)


            ' The same user is recorded as creator and as last modifier of the new row.
            m_db.AddInParameter(m_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(m_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


            Try
                ' Resultado de la Consulta asignada en el lector
                If p_trn IsNot Nothing Then
                    m_dtr_lector = CType(m_db.ExecuteReader(m_cmd_comando, p_trn), SqlDataReader)
                Else
                    m_dtr_lector = CType(m_db.ExecuteReader(m_cmd_comando), SqlDataReader)
                End If
                ' Obtencion de datos
                If m_dtr_lector.Read Then
                    a_int_id = CType(m_dtr_lector.Item("id"), Integer)
                Else
                    m_str_error = "No se insertó el registro"
                End If
            Catch Excep As Exception
                ' Errors are returned as text, so the caller must test for an empty string rather
                ' than catch.
                m_str_error = Excep.Message
            Finally
                ' Cierre de lectura de datos
                If m_dtr_lector IsNot Nothing Then
                    If Not m_dtr_lector.IsClosed Then m_dtr_lector.Close()
                End If
            End Try
            Return m_str_error
        End Function

        '___________________________________________________________ Activar ______________________________________________________________

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Sends a_bol_active unconditionally, without comparing to the loaded value, so it can
            ' set either state; failure returns the message prefixed with the class name.
            Dim m_int_filas_afectadas As Integer
            Dim m_str_error As String = ""

            Dim m_cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("act_cat_seccionAtributo")
            m_cmd_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(m_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(m_cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)


            m_db.AddInParameter(m_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando, p_trn)
                Else
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando)
                End If
            Catch Excep As Exception
                m_str_error = Me.GetType().Name + " - f_strActivar : " + Excep.Message
            End Try
            Return m_str_error
        End Function
        ' De tipo Activar Por ID
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            ' Shared form of activation taking id and state as strings; the caller may pass
            ' Nothing as p_trn to run outside a transaction.
            Dim m_int_filas_afectadas As Integer
            Dim m_str_error As String = ""

            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            Dim m_cmd_comando As DbCommand = m_db.GetSqlStringCommand("act_cat_seccionAtributo")
            m_cmd_comando.CommandType = CommandType.StoredProcedure

            ' The string id is converted before the Try, so a non-numeric value throws to the
            ' caller instead of coming back as a returned message.
            m_db.AddInParameter(m_cmd_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only "0" means inactive; any other text, including "1", "false" or an empty string,
            ' is sent as True.
            m_db.AddInParameter(m_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

            m_db.AddInParameter(m_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn IsNot Nothing Then
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando, p_trn)
                Else
                    m_int_filas_afectadas = m_db.ExecuteNonQuery(m_cmd_comando)
                End If
            Catch Excep As Exception
                m_str_error = " - f_strActivarXID : " + Excep.Message
            End Try
            Return m_str_error
        End Function


        '___________________________________________ Obtener ______________________________________________________

        ' Funcion especifica de Obtener por
        Public Shared Function f_dttcat_seccionAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            ' Picks sel_cat_seccionAtributos when p_str_eid is empty and the _m variant with
            ' @p_eid otherwise; filter, order and field-list parameters are added only when
            ' non-empty, and the first result table is returned renamed to cat_seccionAtributo.
            Dim m_dts_datos As New DataSet
            Dim m_cmd_comando As Data.Common.DbCommand
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            If p_str_eid = "" Then
                m_cmd_comando = m_db.GetSqlStringCommand("sel_cat_seccionAtributos")
            Else
                m_cmd_comando = m_db.GetSqlStringCommand("sel_cat_seccionAtributos_m")
                m_db.AddInParameter(m_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            m_cmd_comando.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then m_db.AddInParameter(m_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then m_db.AddInParameter(m_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then m_db.AddInParameter(m_cmd_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                m_dts_datos = m_db.ExecuteDataSet(m_cmd_comando)
                ' Tables(0) assumes the procedure returns at least one result set; none raises an
                ' error that becomes the wrapped exception.
                m_dts_datos.Tables(0).TableName = "cat_seccionAtributo"
                Return m_dts_datos.Tables(0)
            Catch Excep As Exception
                Throw New Exception("f_dttcat_seccionAtributos : " + Excep.Message())
            End Try
        End Function

        ''' <summary>
        ''' Same eid-based choice between the plain and _m procedures as the filtered query, but
        ''' with no filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListacat_seccionAtributos(ByVal p_str_eid As String) As DataTable
            Dim m_dts_datos As New DataSet
            Dim m_cmd_comando As Data.Common.DbCommand
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            If p_str_eid = "" Then
                m_cmd_comando = m_db.GetSqlStringCommand("lis_cat_seccionAtributos")
            Else
                m_cmd_comando = m_db.GetSqlStringCommand("lis_cat_seccionAtributos_m")
                m_db.AddInParameter(m_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            m_cmd_comando.CommandType = CommandType.StoredProcedure

            Try
                m_dts_datos = m_db.ExecuteDataSet(m_cmd_comando)
                m_dts_datos.Tables(0).TableName = "cat_seccionAtributo"
                Return m_dts_datos.Tables(0)
            Catch Excep As Exception
                Throw New Exception(" - f_dttListacat_seccionAtributos : " + Excep.Message())
            End Try
        End Function


        '____________________________________________  Auxlares __________________________________________
        Public Sub f_str_enlazarAuxiliares()
            ' Looks up the related usage name for the current a_int_id; the aux field is set only
            ' when exactly one table with exactly one row comes back, otherwise it keeps its
            ' previous value, and a null usage value fails the cast and is rethrown wrapped.
            Dim m_dts_datos As New DataSet
            Dim m_cmd_comando As Data.Common.DbCommand

            m_cmd_comando = m_db.GetSqlStringCommand("reg_cat_seccionAtributo_aux")

            m_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(m_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                m_dts_datos = m_db.ExecuteDataSet(m_cmd_comando)
                If m_dts_datos.Tables.Count = 1 AndAlso m_dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_usoSeccionAtributo_aux = CType(m_dts_datos.Tables(0).Rows(0)("usoSeccionAtributo"), String)
                End If
            Catch Excep As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + Excep.Message())
            End Try
        End Sub
        ''____________________________________________ Funciones Vinculadas (Enlazadas) OBTENER  ___________________________
        Public Function f_dtt_atributos(ByVal p_str_eid As String) As DataTable
            ' Returns the attribute rows linked to this record by a_int_id, choosing the plain or
            ' _m procedure by whether p_str_eid is empty; the returned table is renamed
            ' cat_seccionAtributo like the other queries.
            Dim m_dts_datos As New DataSet
            Dim m_cmd_comando As Data.Common.DbCommand
            If p_str_eid = "" Then
                m_cmd_comando = Me.m_db.GetSqlStringCommand("sel_cat_atributosXseccionAtributo")

            Else
                m_cmd_comando = Me.m_db.GetSqlStringCommand("sel_cat_atributosXseccionAtributo_m")
                Me.m_db.AddInParameter(m_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            m_cmd_comando.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(m_cmd_comando, "@p_id_seccionAtributo", DbType.Int32, Me.a_int_id)

            Try
                m_dts_datos = Me.m_db.ExecuteDataSet(m_cmd_comando)
                m_dts_datos.Tables(0).TableName = "cat_seccionAtributo"
                Return m_dts_datos.Tables(0)
            Catch Excep As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttatributo : " + Excep.Message())
            End Try
        End Function

        'Actualizar 
        Public Function f_strActualizar_cat_seccionAtributo_aux(ByVal p_str_uid As String, ByVal p_str_seccionAtributo As String, ByVal p_str_seccionAtributo_codigo As String, ByVal p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo As String, ByVal p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo As String) As String
            ' Works only from its arguments, not the object's fields, apart from m_db; it calls
            ' the same ins_cat_seccionAtributo_aux procedure with the same parameters as
            ' f_strInsertar_cat_seccionAtributo_aux, so both behave identically.
            Dim m_dts_datos As New DataSet
            Dim m_str_v_count As String = ""
            Dim m_cmd_comando As Data.Common.DbCommand

            m_cmd_comando = m_db.GetSqlStringCommand("ins_cat_seccionAtributo_aux")

            m_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(m_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo", DbType.String, p_str_seccionAtributo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_codigo", DbType.String, p_str_seccionAtributo_codigo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo", DbType.String, p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo", DbType.String, p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo)

            Try
                m_dts_datos = m_db.ExecuteDataSet(m_cmd_comando)
                ' Reads v_count from the first row of the last result set; an empty result throws
                ' inside the Try, so the returned string is then an exception message, and the
                ' caller cannot tell it from a count by type.
                m_str_v_count = CType(m_dts_datos.Tables(m_dts_datos.Tables.Count - 1).Rows(0)("v_count"), String)
                ' The DataSet is disposed only when reading succeeds; on the error path it is left
                ' for collection.
                m_dts_datos.Dispose()

            Catch Excep As Exception
                m_str_v_count = Excep.Message()
            End Try

            Return m_str_v_count
        End Function

        'Insertar
        Public Function f_strInsertar_cat_seccionAtributo_aux(ByVal p_str_uid As String, ByVal p_str_seccionAtributo As String, ByVal p_str_seccionAtributo_codigo As String, ByVal p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo As String, ByVal p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo As String) As String
            ' Same procedure, parameters and v_count reading as the update variant, so a count
            ' string or an exception message comes back in the same way.
            Dim m_dts_datos As New DataSet
            Dim m_str_v_count As String = ""
            Dim m_cmd_comando As Data.Common.DbCommand

            m_cmd_comando = m_db.GetSqlStringCommand("ins_cat_seccionAtributo_aux")

            m_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(m_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo", DbType.String, p_str_seccionAtributo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_codigo", DbType.String, p_str_seccionAtributo_codigo)

            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo", DbType.String, p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo)
            m_db.AddInParameter(m_cmd_comando, "@p_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo", DbType.String, p_str_seccionAtributo_usoSeccionAtributo_usoSeccionAtributo_codigo)

            Try
                m_dts_datos = m_db.ExecuteDataSet(m_cmd_comando)
                ' Tables.Count - 1 takes the last result set, so any earlier sets the procedure
                ' returns are ignored; e.g. three returned tables means Tables(2) is read.
                m_str_v_count = CType(m_dts_datos.Tables(m_dts_datos.Tables.Count - 1).Rows(0)("v_count"), String)
                m_dts_datos.Dispose()

            Catch Excep As Exception
                m_str_v_count = Excep.Message()
            End Try

            Return m_str_v_count
        End Function
    End Class
End Namespace
