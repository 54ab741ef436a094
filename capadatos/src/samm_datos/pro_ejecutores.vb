' Maps one executor record ("ejecutores") to SQL Server stored procedures through the Enterprise
' Library Database object, and lists its related child rows. The public a_ fields are the values
' callers edit, and the private m_ fields keep the values as they were loaded, so f_strActualizar
' can send only the columns that changed. An instance is built either empty, for a later
' f_strInsertar, or from an id, which loads the row. After that, the instance methods reuse the
' m_db created by the constructor. The write methods return an error message string (empty on
' success), while the load, list and lookup methods raise wrapped exceptions, and the Shared
' methods open their own Database so they need no instance.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
'------------------------------------------------------
'Modelo:              pro_ejecutores.
'Descripcion:         Proyecto Ejecutores.
'------------------------------------------------------
Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable so the object can be stored or passed by value; the Database handle is marked
    ''' NonSerialized, so a deserialized copy has m_db = Nothing until something assigns it again.
    ''' </summary>
    <Serializable()> _
    Public Class pro_ejecutores
        'ATRIBUTOS PUBLICOS----------------------------------------------
        Public a_int_id As Int32 = 0
        Public a_bol_active As Boolean = True
        Public a_str_ejecutores As String = ""
        Public a_str_ejecutores_codigo As String = ""
        Public a_dbl_costo As Double = 0
        Public a_str_unidadTiempo As String = "0"
        Public a_int_id_horarioTrabajo As Int32 = 0
        ''' <summary>
        ''' The _aux strings are display values filled only by f_str_enlazarAuxiliares; none of the
        ''' write methods send them.
        ''' </summary>
        Public a_str_horarioTrabajo_aux As String = ""
        Public a_int_id_usuario As Int32 = 0
        Public a_str_usuario_aux As String = ""
        Public a_int_id_horarioEjecutores As Int32 = 0
        Public a_str_horarioEjecutores_aux As String = ""

        'ATRIBUTOS PRIVADOS----------------------------------------------
        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_ejecutores As String = ""
        Private m_str_ejecutores_codigo As String = ""
        Private m_dbl_costo As Double = 0
        Private m_str_unidadTiempo As String = "0"
        Private m_int_id_horarioTrabajo As Int32 = 0
        Private m_str_horarioTrabajo_aux As String = ""
        Private m_int_id_usuario As Int32 = 0
        Private m_str_usuario_aux As String = ""
        Private m_int_id_horarioEjecutores As Int32 = 0
        Private m_str_horarioEjecutores_aux As String = ""
        ''' <summary>
        ''' uid and eid are set only by the loading constructor or by f_strInsertar, and are read
        ''' from outside through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Id of the acting user, given to every constructor; it is sent as the modifier on update
        ''' and activate, and as both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0

        ''' <summary>
        ''' After deserialization this is Nothing; f_strInsertar re-creates it, while the other
        ''' instance methods use it as they find it.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Int32
            Return m_int_id_usuario_modifico
        End Function
        'CONSTRUCTOR-----------------------------------------------------
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one row by id through reg_pro_ejecutores and copies each non-null column into both
        ''' the public and private field, so a freshly loaded object has no pending changes.
        ''' </summary>
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Integer)
            'CARGARA OBJETO UNA FILA  
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim oRead As SqlDataReader = Nothing
            ' GetSqlStringCommand only holds the name here; setting CommandType to StoredProcedure
            ' on the next line turns it into a procedure call.
            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutores")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_id)
            Try
                oRead = m_db.ExecuteReader(cmdTmp)
                ' If no row comes back, no error is raised and the object keeps its defaults, with
                ' a_int_id = 0; callers must check the id to detect a missing record.
                If oRead.Read Then
                    ' A null column is detected by its runtime type name, and that column is left
                    ' at its default. Example: costo = 12.5 sets a_dbl_costo and m_dbl_costo to
                    ' 12.5, so a later update omits @p_costo unless the caller changes it.
                    If oRead.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = CInt(oRead.Item("id"))
                        m_int_id = a_int_id
                    End If
                    ' uid and eid are copied only into private fields, since they are not editable
                    ' through public fields.
                    If oRead.Item("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = CStr(oRead.Item("uid"))
                    End If
                    If oRead.Item("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = CStr(oRead.Item("eid"))
                    End If
                    If oRead.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = CBool(oRead.Item("active"))
                        m_bol_active = a_bol_active
                    End If
                    If oRead.Item("ejecutores").GetType().ToString <> "System.DBNull" Then
                        a_str_ejecutores = CStr(oRead.Item("ejecutores"))
                        m_str_ejecutores = a_str_ejecutores
                    End If
                    If oRead.Item("ejecutores_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_ejecutores_codigo = CStr(oRead.Item("ejecutores_codigo"))
                        m_str_ejecutores_codigo = a_str_ejecutores_codigo
                    End If
                    If oRead.Item("costo").GetType().ToString <> "System.DBNull" Then
                        a_dbl_costo = CDbl(oRead.Item("costo"))
                        m_dbl_costo = a_dbl_costo
                    End If
                    If oRead.Item("unidadTiempo").GetType().ToString <> "System.DBNull" Then
                        a_str_unidadTiempo = CStr(oRead.Item("unidadTiempo"))
                        m_str_unidadTiempo = a_str_unidadTiempo
                    End If
                    If oRead.Item("id_usuario").GetType().ToString <> "System.DBNull" Then
                        a_int_id_usuario = CInt(oRead.Item("id_usuario"))
                        m_int_id_usuario = a_int_id_usuario
                    End If
                    If oRead.Item("id_horarioEjecutores").GetType().ToString <> "System.DBNull" Then
                        a_int_id_horarioEjecutores = CInt(oRead.Item("id_horarioEjecutores"))
                        m_int_id_horarioEjecutores = a_int_id_horarioEjecutores
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing; the Finally block checks IsClosed, so it
                ' does not close the reader twice.
                If Not oRead Is Nothing Then
                    If Not oRead.IsClosed Then
                        oRead.Close()
                    End If
                End If
                ' The original exception is replaced by a new one whose message is prefixed with
                ' the class name; the inner stack trace is not kept.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not oRead Is Nothing Then
                    If Not oRead.IsClosed Then
                        oRead.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
            Dim res As Int32
            Dim msg As String = ""
            Dim cmdTmp As System.Data.Common.DbCommand
            cmdTmp = m_db.GetSqlStringCommand("upd_pro_ejecutores")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, a_int_id)
            ' Active is compared like the other fields, so flipping it here is sent together with
            ' the rest of the changes; f_strActivar sends it unconditionally instead.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
            End If
            ' The VB <> operator treats Nothing and "" as equal, so setting a string field to
            ' Nothing does not count as a change.
            If a_str_ejecutores <> m_str_ejecutores Then
                m_db.AddInParameter(cmdTmp, "@p_ejecutores", DbType.String, a_str_ejecutores)
            End If
            If a_str_ejecutores_codigo <> m_str_ejecutores_codigo Then
                m_db.AddInParameter(cmdTmp, "@p_ejecutores_codigo", DbType.String, a_str_ejecutores_codigo)
            End If
            ' Doubles are compared exactly, so any difference in the last bit counts as a change.
            If a_dbl_costo <> m_dbl_costo Then
                m_db.AddInParameter(cmdTmp, "@p_costo", DbType.Double, a_dbl_costo)
            End If
            If a_str_unidadTiempo <> m_str_unidadTiempo Then
                m_db.AddInParameter(cmdTmp, "@p_unidadTiempo", DbType.String, a_str_unidadTiempo)
            End If
            If a_int_id_usuario <> m_int_id_usuario Then
                m_db.AddInParameter(cmdTmp, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            End If
            If a_int_id_horarioEjecutores <> m_int_id_horarioEjecutores Then
                m_db.AddInParameter(cmdTmp, "@p_id_horarioEjecutores", DbType.Int32, a_int_id_horarioEjecutores)
            End If
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' With a transaction the command joins it and the caller controls the commit; without
            ' one, the Database opens and closes its own connection for this call.
            Try
                If Not p_trn Is Nothing Then
                    res = m_db.ExecuteNonQuery(cmdTmp, p_trn)
                Else
                    res = m_db.ExecuteNonQuery(cmdTmp)
                End If
            Catch ex As Exception
                ' Failures come back as the raw exception message. res is not checked, so an
                ' update that matches zero rows still returns "".
                msg = ex.Message
            End Try
            Return msg
        End Function

        ''' <summary>
        ''' Inserts the current public values under the given uid and eid. On success it sets
        ''' a_int_id from the id the procedure returns, and it returns "" or an error message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
            'insert
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim orw As System.Data.SqlClient.SqlDataReader = Nothing
            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores")
            Dim msg As String = ""
            ' uid and eid are stored on the object before the call, so the getters return them
            ' even if the insert then fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, m_str_eid)
            ' a_bol_active is not among the insert parameters, so the active state of a new row is
            ' decided by the procedure.
            m_db.AddInParameter(cmdTmp, "@p_ejecutores", DbType.String, a_str_ejecutores)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_codigo", DbType.String, a_str_ejecutores_codigo)
            m_db.AddInParameter(cmdTmp, "@p_costo", DbType.Double, a_dbl_costo)
            m_db.AddInParameter(cmdTmp, "@p_unidadTiempo", DbType.String, a_str_unidadTiempo)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            m_db.AddInParameter(cmdTmp, "@p_id_horarioEjecutores", DbType.Int32, a_int_id_horarioEjecutores)

            ' The same acting user is recorded as both creator and modifier of the new row.
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    orw = m_db.ExecuteReader(cmdTmp, p_trn)
                Else
                    orw = m_db.ExecuteReader(cmdTmp)
                End If
                ' The procedure must return a row with an "id" column. A missing row yields the
                ' Spanish "not inserted" message, and a null id makes CInt fail, which the Catch
                ' returns as a message.
                If orw.Read Then
                    ' Only a_int_id is updated, not m_int_id or the other m_ fields. Example:
                    ' after inserting with costo 20, a later f_strActualizar still sends @p_costo
                    ' = 20 because m_dbl_costo is 0.
                    a_int_id = CInt(orw.Item("id"))
                Else
                    msg = "No se insertó el registro"
                End If
            Catch ex As Exception
                msg = ex.Message
            Finally
                If Not orw Is Nothing Then
                    If Not orw.IsClosed Then
                        orw.Close()
                    End If
                End If
            End Try
            Return msg
        End Function

        'FUNCION ACTIVAR TRUE / FALSE-------------------------------------------------------------------------
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
            Dim res As Int32
            Dim msg As String = ""
            Dim cmdTmp As System.Data.Common.DbCommand
            cmdTmp = m_db.GetSqlStringCommand("act_pro_ejecutores")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    res = m_db.ExecuteNonQuery(cmdTmp, p_trn)
                Else
                    res = m_db.ExecuteNonQuery(cmdTmp)
                End If
            Catch ex As Exception
                msg = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return msg
        End Function

        'FUNCION ACTIVAR TRUE / FALSE POR ID-------------------------------------------------------------------------
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim res As Int32
            Dim msg As String = ""
            Dim clienteBaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmdTmp As System.Data.Common.DbCommand = clienteBaseDatos.GetSqlStringCommand("act_pro_ejecutores")
            cmdTmp.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try block, so a non-numeric id raises an exception to the
            ' caller instead of coming back as a message.
            clienteBaseDatos.AddInParameter(cmdTmp, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; every other value means active. Example:
            ' "false", "" and "1" all send True.
            clienteBaseDatos.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            clienteBaseDatos.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    res = clienteBaseDatos.ExecuteNonQuery(cmdTmp, p_trn)
                Else
                    res = clienteBaseDatos.ExecuteNonQuery(cmdTmp)
                End If
            Catch ex As Exception
                msg = " - f_strActivarXID : " + ex.Message
            End Try
            Return msg
        End Function

        'FUNCION Listar Proyecto Ejecutores con Filtro-------------------------------------------------------------------------
        Public Shared Function f_dttpro_ejecutoreses(p_str_filtro As String, p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable
            'Listar con filtros
            Dim oDtsTmp As New DataSet
            Dim cmdTmp As System.Data.Common.DbCommand
            Dim clienteBaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdTmp = clienteBaseDatos.GetSqlStringCommand("sel_pro_ejecutoreses")
            Else
                cmdTmp = clienteBaseDatos.GetSqlStringCommand("sel_pro_ejecutoreses_m")
                clienteBaseDatos.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                clienteBaseDatos.AddInParameter(cmdTmp, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                clienteBaseDatos.AddInParameter(cmdTmp, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                clienteBaseDatos.AddInParameter(cmdTmp, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                oDtsTmp = clienteBaseDatos.ExecuteDataSet(cmdTmp)
                ' The first result table is renamed "pro_ejecutores" before it is returned, and
                ' any further result sets are dropped. If no table comes back, the index fails and
                ' the error is rethrown wrapped.
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttpro_ejecutoreses : " + ex.Message)
            End Try
        End Function

        'FUNCION Listar Proyecto Ejecutores Todos los activos-------------------------------------------------------------------------
        Public Shared Function f_dttListapro_ejecutoreses(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            Dim clienteBaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdTmp = clienteBaseDatos.GetSqlStringCommand("lis_pro_ejecutoreses")
            Else
                cmdTmp = clienteBaseDatos.GetSqlStringCommand("lis_pro_ejecutoreses_m")
                clienteBaseDatos.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            Try
                oDtsTmp = clienteBaseDatos.ExecuteDataSet(cmdTmp)
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListapro_ejecutoreses : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills the three _aux display strings for a_int_id, so it needs the id to be set by the
        ''' loading constructor or by f_strInsertar first.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim oDtstmp As New DataSet
            Dim oCmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutores_aux")
            'Utilizando stores procedures
            oCmdTmp.CommandType = CommandType.StoredProcedure
            ' Añadimos parametros
            m_db.AddInParameter(oCmdTmp, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                oDtstmp = m_db.ExecuteDataSet(oCmdTmp)
                ' The strings are assigned only when there is exactly one table with exactly one
                ' row; any other shape leaves their previous values untouched.
                If oDtstmp.Tables.Count = 1 Then
                    If oDtstmp.Tables(0).Rows.Count = 1 Then
                        ' Each value is converted to String on assignment, so a null column raises
                        ' an error that is rethrown wrapped with the class name.
                        a_str_horarioTrabajo_aux = oDtstmp.Tables(0).Rows(0)("horarioTrabajo")
                        a_str_usuario_aux = oDtstmp.Tables(0).Rows(0)("usuario")
                        a_str_horarioEjecutores_aux = oDtstmp.Tables(0).Rows(0)("horarioEjecutores")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Lists the file rows linked to this executor by a_int_id; eid picks the plain or _m
        ''' procedure the same way as the shared lists.
        ''' </summary>
        Public Function f_dtt_ejecutores_archivos(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_ejecutores_archivosXejecutores")
            Else
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_ejecutores_archivosXejecutores_m")
                m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, Me.a_int_id)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                ' The child table is still named "pro_ejecutores", so callers that find tables by
                ' name cannot tell these results apart from the main list.
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttejecutores_archivo : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists the activity rows linked to this executor, using the same eid-driven procedure
        ''' choice and a_int_id filter as the file list.
        ''' </summary>
        Public Function f_dtt_actividad_ejecutores(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_actividad_ejecutoresXejecutores")
            Else
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_actividad_ejecutoresXejecutores_m")
                m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, Me.a_int_id)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttactividad_ejecutor : " + ex.Message)
            End Try
        End Function

        Public Function f_dtt_SesionActividades(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_SesionActividadesXejecutores")
            Else
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_SesionActividadesXejecutores_m")
                m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, Me.a_int_id)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttSesionActividad : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Lists the document rows tied to this executor, filtered by a_int_id, with the same eid
        ''' switch as the other child lists.
        ''' </summary>
        Public Function f_dtt_documento_proyecto_ejecutoreses(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                cmdTmp = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_ejecutoresesXejecutores")
            Else
                cmdTmp = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_ejecutoresesXejecutores_m")
                m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, Me.a_int_id)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttdocumento.proyecto_ejecutores : " + ex.Message)
            End Try
        End Function

        '*************************************************************************************
        'RA
        '*************************************************************************************
        Public Function f_dtt_reporteActividades(ByVal p_str_eid As String) As DataTable
            Dim oDtsTmp As New DataSet
            'Listar Todos
            Dim cmdTmp As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXejecutores")
            Else
                cmdTmp = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXejecutores_m")
                m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, Me.a_int_id)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                oDtsTmp.Tables(0).TableName = "pro_ejecutores"
                Return oDtsTmp.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttreporteActividad : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sends every file field to ins_pro_ejecutores_archivo, the same procedure and parameters
        ''' as f_strInsertar_pro_ejecutores_archivo, so the two calls have the same effect.
        ''' </summary>
        Public Function f_strActualizar_pro_ejecutores_archivo(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_ejecutores_archivo As String, p_bol_revisado As Boolean, p_bol_aprobado As Boolean, p_str_fecha_revision As String, p_str_fecha_aprobacion As String, p_int_id_archivo As Integer, p_int_id_ejecutores As Integer) As String
            Dim oDtsTmp As New DataSet
            'Actualizar Ejecutores
            Dim msg As String = ""
            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores_archivo")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' Dates travel as strings, so their format is set by whatever the caller passes.
            m_db.AddInParameter(cmdTmp, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_archivo", DbType.String, p_str_ejecutores_archivo)
            m_db.AddInParameter(cmdTmp, "@p_revisado", DbType.Boolean, p_bol_revisado)
            m_db.AddInParameter(cmdTmp, "@p_aprobado", DbType.Boolean, p_bol_aprobado)
            m_db.AddInParameter(cmdTmp, "@p_fecha_revision", DbType.String, p_str_fecha_revision)
            m_db.AddInParameter(cmdTmp, "@p_fecha_aprobacion", DbType.String, p_str_fecha_aprobacion)
            m_db.AddInParameter(cmdTmp, "@p_id_archivo", DbType.Int32, p_int_id_archivo)
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                ' The result is the v_count value from the first row of the last result table,
                ' converted to a string. Because errors also come back as text, callers must tell
                ' a count from an error message by its content.
                msg = oDtsTmp.Tables(oDtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path; if the read fails, it is left
                ' for the garbage collector.
                oDtsTmp.Dispose()
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return msg

        End Function


        ''' <summary>
        ''' Same call as the update variant above: one procedure, the same thirteen parameters, and
        ''' v_count or an error message as the result.
        ''' </summary>
        Public Function f_strInsertar_pro_ejecutores_archivo(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_ejecutores_archivo As String, p_bol_revisado As Boolean, p_bol_aprobado As Boolean, p_str_fecha_revision As String, p_str_fecha_aprobacion As String, p_int_id_archivo As Integer, p_int_id_ejecutores As Integer) As String
            Dim oDtsTmp As New DataSet
            'Insertar pro_ejecutores_archivo
            Dim msg As String = ""

            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores_archivo")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmdTmp, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_archivo", DbType.String, p_str_ejecutores_archivo)
            m_db.AddInParameter(cmdTmp, "@p_revisado", DbType.Boolean, p_bol_revisado)
            m_db.AddInParameter(cmdTmp, "@p_aprobado", DbType.Boolean, p_bol_aprobado)
            m_db.AddInParameter(cmdTmp, "@p_fecha_revision", DbType.String, p_str_fecha_revision)
            m_db.AddInParameter(cmdTmp, "@p_fecha_aprobacion", DbType.String, p_str_fecha_aprobacion)
            m_db.AddInParameter(cmdTmp, "@p_id_archivo", DbType.Int32, p_int_id_archivo)
            m_db.AddInParameter(cmdTmp, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)

            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                ' If the procedure returns no table or no row, the index fails and the exception
                ' message is returned in place of a count.
                msg = oDtsTmp.Tables(oDtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
                oDtsTmp.Dispose()
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return msg
        End Function
        'Funciones Auxiliares
        Public Function f_strActualizar_pro_ejecutores_aux(p_str_uid As String, p_str_ejecutores As String, p_str_ejecutores_codigo As String, p_str_ejecutores_horarioTrabajo_horarioTrabajo As String, p_str_ejecutores_horarioTrabajo_horarioTrabajo_codigo As String) As String
            Dim oDtsTmp As New DataSet
            'Actualizar pro_ejecutores_aux
            Dim msg As String = ""
            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores_aux")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores", DbType.String, p_str_ejecutores)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_codigo", DbType.String, p_str_ejecutores_codigo)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_horarioTrabajo_horarioTrabajo", DbType.String, p_str_ejecutores_horarioTrabajo_horarioTrabajo)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_horarioTrabajo_horarioTrabajo_codigo", DbType.String, p_str_ejecutores_horarioTrabajo_horarioTrabajo_codigo)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                ' Reads v_count from the last table the same way as the file methods, so an empty
                ' result also ends up as an error message.
                msg = oDtsTmp.Tables(oDtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
                oDtsTmp.Dispose()
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return msg
        End Function

        ''' <summary>
        ''' Identical to f_strActualizar_pro_ejecutores_aux: the same procedure, parameters and
        ''' result handling.
        ''' </summary>
        Public Function f_strInsertar_pro_ejecutores_aux(p_str_uid As String, p_str_ejecutores As String, p_str_ejecutores_codigo As String, p_str_ejecutores_horarioTrabajo_horarioTrabajo As String, p_str_ejecutores_horarioTrabajo_horarioTrabajo_codigo As String) As String
            Dim oDtsTmp As New DataSet
            'Insertar pro_ejecutores_aux
            Dim msg As String = ""
            Dim cmdTmp As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores_aux")
            cmdTmp.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores", DbType.String, p_str_ejecutores)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_codigo", DbType.String, p_str_ejecutores_codigo)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_horarioTrabajo_horarioTrabajo", DbType.String, p_str_ejecutores_horarioTrabajo_horarioTrabajo)
            m_db.AddInParameter(cmdTmp, "@p_ejecutores_horarioTrabajo_horarioTrabajo_codigo", DbType.String, p_str_ejecutores_horarioTrabajo_horarioTrabajo_codigo)
            Try
                oDtsTmp = m_db.ExecuteDataSet(cmdTmp)
                ' The count is returned as text; the Catch below turns any failure, including a
                ' missing row, into the exception message.
                msg = oDtsTmp.Tables(oDtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
                oDtsTmp.Dispose()
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return msg
        End Function
    End Class
End Namespace
