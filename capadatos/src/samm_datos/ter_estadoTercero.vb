' Maps one record of the third-party state table to a serializable object, reading and writing it
' only through stored procedures on an Enterprise Library Database. The public a_ fields hold the
' values a caller edits, while the private m_ fields keep the values as loaded, so an update sends
' only the columns that changed. The id constructor loads the snapshot, f_strInsertar assigns the
' new id, and f_strActualizar or f_strActivar write changes back. Shared functions return lists
' without needing an instance. Write methods report failure as a returned message, with an empty
' string meaning success; read methods throw a wrapped exception instead.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Namespace capadatos.samm_datos

    ''' <summary>
    ''' The connection field is excluded from serialization, so a deserialized copy has m_db as
    ''' Nothing. Only f_strInsertar rebuilds it, so the other instance methods need an object
    ''' created by one of the constructors.
    ''' </summary>
    <System.SerializableAttribute()> _
   Public Class ter_estadoTercero
         ''' <summary>
         ''' Caller-editable values. f_strActualizar compares each one with its m_ twin to decide
         ''' which parameters to send.
         ''' </summary>
         Public a_int_id As Integer = 0
         Public a_bol_active As Boolean = True
         Public a_str_estadoTercero As String = ""
         Public a_str_estadoTercero_codigo As String = ""
         Public a_bol_activo As Boolean = True
         ''' <summary>
         ''' Snapshot of the row as read by the id constructor. Nothing shown refreshes it after an
         ''' update, so a second f_strActualizar resends the same changed columns.
         ''' </summary>
         Private m_int_id As Integer = 0
         Private m_bol_active As Boolean = True
         Private m_str_estadoTercero As String = ""
         Private m_str_estadoTercero_codigo As String = ""
         Private m_bol_activo As Boolean = True
         ''' <summary>
         ''' uid and eid come from the loaded row or from the f_strInsertar arguments, and are
         ''' exposed read-only through the getters below.
         ''' </summary>
         Private m_str_uid As String = ""
         Private m_str_eid As String = ""
         ''' <summary>
         ''' User id given to the constructor. It is sent as the modifier on update and activate,
         ''' and as both creator and modifier on insert.
         ''' </summary>
         Private m_int_id_usuario_modifico As Integer = 0
         <NonSerialized()>
         Private m_db As Database
         Function f_str_getUid() As String
             Return m_str_uid
         End Function
         Function f_str_getEid() As String
             Return m_str_eid
         End Function
         Function f_int_getIdUsuarioModifico() As Integer
             Return m_int_id_usuario_modifico
         End Function
         ''' <summary>
         ''' Builds an empty record for insertion: id 0, active flags True and empty strings, until
         ''' the caller fills the a_ fields.
         ''' </summary>
         Sub New(p_int_idUsuarioModifico As Integer)
             m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
             m_int_id_usuario_modifico = p_int_idUsuarioModifico
         End Sub
         ''' <summary>
         ''' Loads one row by id through reg_ter_estadoTercero and copies each non-null column into
         ''' both the a_ field and its m_ twin, so a freshly loaded object has no pending changes.
         ''' </summary>
         Sub New( p_id As Integer,p_int_idUsuarioModifico As Integer)
             m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
             Dim dtr_Datos As SqlDataReader = Nothing
             Dim cmm_Datos As DbCommand = m_db.GetSqlStringCommand("reg_ter_estadoTercero")
             cmm_Datos.CommandType = CommandType.StoredProcedure
             m_int_id_usuario_modifico = p_int_idUsuarioModifico
             m_db.AddInParameter(cmm_Datos, "@p_id", DbType.Int32, p_id)
             Try
                 dtr_Datos = m_db.ExecuteReader(cmm_Datos)
                 ' When no row matches, no error is raised and every field keeps its default,
                 ' including a_int_id = 0.
                 If dtr_Datos.Read Then
                     ' DBNull is detected by the runtime type name. A null column leaves the field
                     ' at its default instead of failing the assignment.
                     If dtr_Datos("id").GetType.ToString <> "System.DBNull" Then
                         a_int_id = dtr_Datos("id")
                         m_int_id = a_int_id
                     End If
                     If dtr_Datos("uid").GetType.ToString <> "System.DBNull" Then
                         m_str_uid = dtr_Datos("uid")
                     End If
                     If dtr_Datos("eid").GetType.ToString <> "System.DBNull" Then
                         m_str_eid = dtr_Datos("eid")
                     End If
                     If dtr_Datos("active").GetType.ToString <> "System.DBNull" Then
                         a_bol_active = dtr_Datos("active")
                         m_bol_active = a_bol_active
                     End If
                     If dtr_Datos("estadoTercero").GetType.ToString <> "System.DBNull" Then
                         a_str_estadoTercero = dtr_Datos("estadoTercero")
                         m_str_estadoTercero = a_str_estadoTercero
                     End If
                     If dtr_Datos("estadoTercero_codigo").GetType.ToString <> "System.DBNull" Then
                         a_str_estadoTercero_codigo = dtr_Datos("estadoTercero_codigo")
                         m_str_estadoTercero_codigo = a_str_estadoTercero_codigo
                     End If
                     If dtr_Datos("activo").GetType.ToString <> "System.DBNull" Then
                         a_bol_activo = dtr_Datos("activo")
                         m_bol_activo = a_bol_activo
                     End If
                 End If
             Catch ex As Exception
                 If Not (dtr_Datos Is Nothing) Then
                     If Not (dtr_Datos.IsClosed) Then dtr_Datos.Close()
                 End If
                 ' Only the message survives; the original exception is not attached as the inner
                 ' exception.
                 Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
             Finally
                 If Not (dtr_Datos Is Nothing) Then
                     If Not (dtr_Datos.IsClosed) Then dtr_Datos.Close()
                 End If
             End Try
         End Sub

         Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
             Dim intRegistrosAfectados As Integer
             Dim strSql As String = ""
             Dim cmmDatos As DbCommand
             cmmDatos = m_db.GetSqlStringCommand("upd_ter_estadoTercero")
             cmmDatos.CommandType = CommandType.StoredProcedure
             m_db.AddInParameter(cmmDatos, "@p_id", DbType.Int32, a_int_id)
             If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmmDatos, "@p_active", DbType.Boolean, a_bol_active)
             If a_str_estadoTercero <> m_str_estadoTercero Then m_db.AddInParameter(cmmDatos, "@p_estadoTercero", DbType.String, a_str_estadoTercero)
             If a_str_estadoTercero_codigo <> m_str_estadoTercero_codigo Then m_db.AddInParameter(cmmDatos, "@p_estadoTercero_codigo", DbType.String, a_str_estadoTercero_codigo)
             If a_bol_activo <> m_bol_activo Then m_db.AddInParameter(cmmDatos, "@p_activo", DbType.Boolean, a_bol_activo)
             m_db.AddInParameter(cmmDatos, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
             Try
                 ' A supplied transaction makes the command join it; otherwise the library runs it
                 ' on its own connection.
                 If (p_trn IsNot Nothing) Then
                       intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos, p_trn)
                 Else
                       intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos)
                 End If
             Catch ex As Exception
                 strSql = ex.Message
             End Try
             Return strSql
         End Function
         ''' <summary>
         ''' Inserts every editable column except a_bol_active and stores the given uid and eid on
         ''' the object before executing. The new id is read from the first row the procedure
         ''' returns.
         ''' </summary>
         Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
             ' Recreates the connection when the object was deserialized and m_db was not carried
             ' over.
             If (m_db Is Nothing) Then
                 m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
             End If
             Dim dtr_datos As SqlDataReader = Nothing
             Dim cmmDatos As DbCommand = m_db.GetSqlStringCommand("ins_ter_estadoTercero")
             Dim resultado As String = ""
             m_str_eid = p_str_eid
             m_str_uid = p_str_uid
             cmmDatos.CommandType = CommandType.StoredProcedure
             m_db.AddInParameter(cmmDatos, "@p_uid", DbType.String, m_str_uid)
             m_db.AddInParameter(cmmDatos, "@p_eid", DbType.String, m_str_eid)
             m_db.AddInParameter(cmmDatos, "@p_estadoTercero", DbType.String, a_str_estadoTercero)
             m_db.AddInParameter(cmmDatos, "@p_estadoTercero_codigo", DbType.String, a_str_estadoTercero_codigo)
             m_db.AddInParameter(cmmDatos, "@p_activo", DbType.Boolean, a_bol_activo)
             m_db.AddInParameter(cmmDatos, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
             m_db.AddInParameter(cmmDatos, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
             Try
                 If (p_trn IsNot Nothing) Then
                       dtr_datos = m_db.ExecuteReader(cmmDatos, p_trn)
                 Else
                       dtr_datos = m_db.ExecuteReader(cmmDatos)
                 End If
                 If dtr_datos.Read Then
                     ' On success a_int_id becomes the new key, so later f_strActualizar or
                     ' f_strActivar calls on this object target the inserted row. The m_ snapshot
                     ' is left at its defaults.
                     a_int_id = CInt(dtr_datos("id"))
                 Else
                     ' No returned row yields a fixed Spanish message instead of an empty string,
                     ' so callers must treat any non-empty result as failure.
                     resultado = "No se insertó el registro"
                 End If
             Catch ex As Exception
                 resultado = ex.Message
             Finally
                 If Not dtr_datos Is Nothing Then
                     If Not dtr_datos.IsClosed Then dtr_datos.Close()
                 End If
             End Try
             Return resultado
         End Function
         ''' <summary>
         ''' Sends the current a_bol_active unconditionally, without comparing it to the snapshot.
         ''' Errors are prefixed with the class and method name.
         ''' </summary>
         Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
             Dim intRegistrosAfectados As Integer
             Dim strSql As String = ""
             Dim cmmDatos As DbCommand
             cmmDatos = m_db.GetSqlStringCommand("act_ter_estadoTercero")
             cmmDatos.CommandType = CommandType.StoredProcedure
             m_db.AddInParameter(cmmDatos, "@p_id", DbType.Int32, a_int_id)
             m_db.AddInParameter(cmmDatos, "@p_active", DbType.Boolean, a_bol_active)
             m_db.AddInParameter(cmmDatos, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
             Try
                 If (p_trn IsNot Nothing) Then
                       intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos, p_trn)
                 Else
                       intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos)
                 End If
             Catch ex As Exception
                 strSql = Me.GetType().Name + " - f_strActivar : " + ex.Message
             End Try
             Return strSql
         End Function
         ''' <summary>
         ''' Shared variant for callers holding only string values, such as grid keys. CInt runs
         ''' before the Try, so a non-numeric id throws instead of returning a message. The
         ''' transaction argument is required but may be Nothing.
         ''' </summary>
         Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
             Dim intRegistrosAfectados As Integer
             Dim strSql As String = ""
             Dim m_db As Database
             m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
             Dim cmmDatos As DbCommand
             cmmDatos = m_db.GetSqlStringCommand("act_ter_estadoTercero")
             cmmDatos.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmmDatos, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means False. Values such as "1", "" or "false" all become
            ' True.
            m_db.AddInParameter(cmmDatos, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(cmmDatos, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
             Try
                 If (p_trn IsNot Nothing) Then
                     intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos, p_trn)
                 Else
                     intRegistrosAfectados = m_db.ExecuteNonQuery(cmmDatos)
                 End If
             Catch ex As Exception
                 strSql = " - f_strActivarXID : " + ex.Message
             End Try
             Return strSql
         End Function
         Shared Function f_dttter_estadoTerceros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, _
            p_str_eid As String
        ) As DataTable
            Dim dts_Datos As New DataSet
            Dim cmm_Datos As DbCommand
            Dim m_db As Database
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                cmm_Datos = m_db.GetSqlStringCommand("sel_ter_estadoTerceros")
            Else
                cmm_Datos = m_db.GetSqlStringCommand("sel_ter_estadoTerceros_m")
                m_db.AddInParameter(cmm_Datos, "@p_eid", DbType.String, p_str_eid)
            End If
            cmm_Datos.CommandType = CommandType.StoredProcedure
            ' Empty filter, order or field arguments are simply not sent, leaving those parameters
            ' to the procedure's defaults.
            If p_str_filtro <> "" Then m_db.AddInParameter(cmm_Datos, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then m_db.AddInParameter(cmm_Datos, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then m_db.AddInParameter(cmm_Datos, "@p_campos", DbType.String, p_str_campos)
            Try
                dts_Datos = m_db.ExecuteDataSet(cmm_Datos)
                ' The first result table is renamed to the class name so it is identifiable once
                ' placed in a DataSet or serialized.
                dts_Datos.Tables(0).TableName = "ter_estadoTercero"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttter_estadoTerceros : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same eid-driven choice between the plain and _m list procedures, with no filter, order
        ''' or field options. Failures are rethrown with the method name.
        ''' </summary>
        Shared Function f_dttListater_estadoTerceros(ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim cmm_Datos As DbCommand
            Dim m_db As Database
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                cmm_Datos = m_db.GetSqlStringCommand("lis_ter_estadoTerceros")
            Else
                cmm_Datos = m_db.GetSqlStringCommand("lis_ter_estadoTerceros_m")
                m_db.AddInParameter(cmm_Datos, "@p_eid", DbType.String, p_str_eid)
            End If
            cmm_Datos.CommandType = CommandType.StoredProcedure
            Try
                dts_Datos = m_db.ExecuteDataSet(cmm_Datos)
                dts_Datos.Tables(0).TableName = "ter_estadoTercero"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListater_estadoTerceros : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs reg_ter_estadoTercero_aux for the current a_int_id and inspects the returned table
        ''' count and row count. Any failure is rethrown with the class and method name.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
             Dim ds As New DataSet
             Dim cmm_auxiliar As DbCommand = m_db.GetSqlStringCommand("reg_ter_estadoTercero_aux")
             cmm_auxiliar.CommandType = CommandType.StoredProcedure
             m_db.AddInParameter(cmm_auxiliar, "@p_id", DbType.Int32, a_int_id)
             Try
                 ds = m_db.ExecuteDataSet(cmm_auxiliar)
                 If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
                 End If
             Catch ex As Exception
                 Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
             End Try
         End Sub
        Function f_dtt_sucursales(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim cmm_datos As DbCommand
            If p_str_eid = "" Then
                cmm_datos = m_db.GetSqlStringCommand("sel_ter_sucursalesXestadoTercero")
            Else
                cmm_datos = m_db.GetSqlStringCommand("sel_ter_sucursalesXestadoTercero_m")
                m_db.AddInParameter(cmm_datos, "@p_eid", DbType.String, p_str_eid)
            End If
            cmm_datos.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmm_datos, "@p_id_estadoTercero", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(cmm_datos)
                ' The result table gets the same name as the main list, so a caller merging
                ' several of these results into one DataSet has to rename it first.
                dts_datos.Tables(0).TableName = "ter_estadoTercero"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttsucursal : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern as f_dtt_sucursales, but lists the third parties that carry this state id.
        ''' </summary>
        Function f_dtt_terceros(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim cmm_datos As DbCommand
            If p_str_eid = "" Then
                cmm_datos = m_db.GetSqlStringCommand("sel_ter_tercerosXestadoTercero")
            Else
                cmm_datos = m_db.GetSqlStringCommand("sel_ter_tercerosXestadoTercero_m")
                m_db.AddInParameter(cmm_datos, "@p_eid", DbType.String, p_str_eid)
            End If
            cmm_datos.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmm_datos, "@p_id_estadoTercero", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(cmm_datos)
                dts_datos.Tables(0).TableName = "ter_estadoTercero"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dtttercero : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs ins_ter_estadoTercero_aux with the given uid and values, and returns the v_count
        ''' value from the first row of the last result table, converted implicitly to String. Any
        ''' exception, including an empty result, comes back as its message, so a caller cannot tell
        ''' a count from an error by type alone.
        ''' </summary>
        Function f_strActualizar_ter_estadoTercero_aux(ByVal p_str_uid As String, ByVal p_str_estadoTercero As String, ByVal p_str_estadoTercero_codigo As String) As String
            Dim ds_temp As New DataSet
            Dim resultado As String = ""
            Dim cmm_aux As DbCommand = m_db.GetSqlStringCommand("ins_ter_estadoTercero_aux")
            cmm_aux.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmm_aux, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmm_aux, "@p_estadoTercero", DbType.String, p_str_estadoTercero)
            m_db.AddInParameter(cmm_aux, "@p_estadoTercero_codigo", DbType.String, p_str_estadoTercero_codigo)
            Try
                ds_temp = m_db.ExecuteDataSet(cmm_aux)
                ' Reading the last table skips any earlier result sets the procedure emits.
                ' Rows(0) throws when that table is empty, which lands in the Catch.
                resultado = ds_temp.Tables(ds_temp.Tables.Count - 1).Rows(0).Item("v_count")
                ds_temp.Dispose()
            Catch ex As Exception
                resultado = ex.Message
            End Try
            Return resultado
        End Function
        ''' <summary>
        ''' Same procedure, parameters and result handling as the method above: it returns v_count
        ''' from the last table or the exception message.
        ''' </summary>
        Function f_strInsertar_ter_estadoTercero_aux(ByVal p_str_uid As String, ByVal p_str_estadoTercero As String, ByVal p_str_estadoTercero_codigo As String) As String
            Dim ds_temp As New DataSet
            Dim resultado As String = ""
            Dim cmm_aux As DbCommand = m_db.GetSqlStringCommand("ins_ter_estadoTercero_aux")
            cmm_aux.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmm_aux, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmm_aux, "@p_estadoTercero", DbType.String, p_str_estadoTercero)
            m_db.AddInParameter(cmm_aux, "@p_estadoTercero_codigo", DbType.String, p_str_estadoTercero_codigo)
            Try
                ds_temp = m_db.ExecuteDataSet(cmm_aux)
                resultado = ds_temp.Tables(ds_temp.Tables.Count - 1).Rows(0).Item("v_count")
                ds_temp.Dispose()
            Catch ex As Exception
                resultado = ex.Message
            End Try
            Return resultado
        End Function
    End Class
End Namespace
