' Reads, creates, updates and activates one report record through stored procedures on an
' Enterprise Library Database, and runs report data procedures by name with parameters built from
' field descriptors. The constructor that takes an id loads the row with reg_rep_reporte into both
' the a_ and m_ copies; f_strActualizar then compares the two copies to decide which parameters to
' send. Shared methods each build their own Database from a new connection string and need no
' instance. Instance list methods filter by a_int_id, so the record must be loaded or inserted
' before they are called. Most methods call a base procedure when eid is empty and its _m twin
' with @p_eid otherwise.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos

Namespace capadatos.samm_datos


    ''' <summary>
    ''' Each column is held twice. The public a_ field is what callers edit, and the private m_
    ''' field keeps the value as loaded. f_strActualizar sends only the columns where the two
    ''' differ. m_ fields are refreshed after a successful update, so the next update sends
    ''' only newer changes.
    ''' </summary>
    <Serializable> _
    Public Class rep_reporte
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Starts True, and f_strInsertar never sends it. It reaches the database only through
        ''' f_strActualizar, when it differs from m_bol_active, or through f_strActivar, which
        ''' always sends it.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_reporte As String = ""
        Public a_str_reporte_codigo As String = ""
        Public a_int_id_funcionalidad As Integer = 0
        ''' <summary>
        ''' Has no m_ twin and the loading constructor does not read it. Only
        ''' f_str_enlazarAuxiliares fills it, and no method of this class writes it back to the
        ''' database.
        ''' </summary>
        Public a_str_funcionalidad_aux As String = ""
        Public a_bol_esFormato As Boolean = False
        Public a_bol_tieneGraficos As Boolean = False
        Public a_str_cabecera As String = ""
        Public a_int_orden As Integer = 0
        Public a_bol_basica As Boolean = False
        Public a_str_tabla As String = ""
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_reporte As String = ""
        Private m_str_reporte_codigo As String = ""
        Private m_int_id_funcionalidad As Integer = 0
        Private m_str_funcionalidad_aux As String = ""
        Private m_bol_esFormato As Boolean = False
        Private m_bol_tieneGraficos As Boolean = False
        Private m_str_cabecera As String = ""
        Private m_int_orden As Integer = 0
        Private m_bol_basica As Boolean = False
        Private m_str_tabla As String = ""
        ''' <summary>
        ''' uid and eid have no public copy. Only the loading constructor or f_strInsertar sets
        ''' them, and callers read them through the getters.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Fixed when the object is built. It is sent as the modifier by update, activate and
        ''' insert, and also as the creator on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Not serialized, so after deserialization m_db is Nothing. f_strInsertar, f_strActualizar
        ''' and the f_dtt_ list methods recreate it. Every other instance method would throw on m_db
        ''' until the object is rebuilt.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database
        ''' <summary>
        ''' Sent only when the target procedure declares it. f_bol_enviarUsuario searches for this
        ''' name as a literal in its query, so the two strings must stay identical.
        ''' </summary>
        Private Const USERVAL As String = "@p_usrVal"

#Region "Methods.ReadOnly"

        ''' <summary>
        ''' Empty string until the row is loaded by id or inserted.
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

        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

#End Region

#Region "Methods.ReadOnly static"
        ''' <summary>
        ''' Runs the procedure named in p_str_reporte and returns every result table, with the first
        ''' table renamed to that procedure name. Unlike f_str_ejecutarOrigen, it sets no timeout,
        ''' never sends the user parameter, and throws instead of returning a message.
        ''' </summary>
        Public Shared Function f_dttReportes_conteo(ByVal p_str_reporte As String, p_parametros As ArrayList, ByVal p_str_eid As String) As DataTableCollection
            Dim ds As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand
            ' Both branches call the same procedure; the only difference is the extra @p_eid when
            ' eid is not empty.
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand(p_str_reporte)
            Else
                dbCommand = db.GetSqlStringCommand(p_str_reporte)
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            ' Every element of p_parametros must be a rep_campoReporte, because the For Each casts
            ' each item and any other type throws. The parameter name is "@p_" plus the field name
            ' with dots turned into underscores, so "t.fecha" becomes "@p_t_fecha". A type code
            ' outside the enum adds no parameter.
            For Each campo As rep_campoReporte In p_parametros
                Dim objReporte As New rep_reporte(campo.a_int_id_reporte, -1)
                If (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.texto) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.String, campo.getA_str_valor())
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.numero) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Double, campo.getA_str_valor())
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.fecha Or campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.fecha_fh) Then
                    ' DateTime.Parse uses the current culture and throws FormatException on bad
                    ' text. This happens before the Try, so that error is not wrapped with the
                    ' method name.
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.DateTime, DateTime.Parse(campo.getA_str_valor.ToString))
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.lista_mul) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.String, campo.getA_str_valor)
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.lista) Then
                    ' The raw value is passed with DbType.Int32, so any conversion happens only
                    ' when the command executes, inside the Try. The other overload converts
                    ' earlier, with CInt.
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Int32, campo.getA_str_valor)
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.bit) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Byte, campo.getA_str_valor())
                End If
                objReporte = Nothing
            Next
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ' If the procedure returns no result set, Tables(0) throws. The Catch then
                ' rethrows that error with a prefix.
                ds.Tables(0).TableName = p_str_reporte
                Return ds.Tables
            Catch ex As Exception
                Throw New Exception("f_dttReportes : " & ex.Message)
            End Try
        End Function

        Public Shared Function f_str_ejecutarOrigen(ByRef p_dtt As DataTable, ByVal p_str_reporte As String, p_parametros As ArrayList, ByVal p_int_duracion As Integer, ByVal p_str_eid As String) As String
            Return f_str_ejecutarOrigen(p_dtt, p_str_reporte, p_parametros, p_int_duracion, p_str_eid, 0)
        End Function

        ''' <summary>
        ''' Reports failure through the return value instead of throwing. It returns an empty string
        ''' on success and the exception text on failure, with p_dtt set to Nothing. Errors raised
        ''' while building parameters, such as DateTime.Parse or CInt, occur before the Try and
        ''' still throw to the caller.
        ''' </summary>
        Public Shared Function f_str_ejecutarOrigen(ByRef p_dtt As DataTable, ByVal p_str_reporte As String, p_parametros As ArrayList, ByVal p_int_duracion As Integer, ByVal p_str_eid As String, ByVal p_int_id_usuario As Integer) As String
            Dim ds As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand
            Dim mensaje As String = ""
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand(p_str_reporte)
            Else
                dbCommand = db.GetSqlStringCommand(p_str_reporte)
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
                ' The user id is added only when eid is not empty, the id is positive, and the
                ' procedure declares @p_usrVal. And does not short-circuit, so the schema lookup
                ' in f_bol_enviarUsuario runs whenever eid is not empty, even when the id is 0.
                If (p_int_id_usuario > 0 And f_bol_enviarUsuario(p_str_reporte)) Then
                    db.AddInParameter(dbCommand, USERVAL, DbType.String, p_int_id_usuario)
                End If
            End If
            ' Zero or a negative value keeps the provider's default command timeout.
            If (p_int_duracion) > 0 Then
                dbCommand.CommandTimeout = p_int_duracion
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            For Each campo As rep_campoReporte In p_parametros
                Dim objReporte As New rep_reporte(campo.a_int_id_reporte, -1)
                If (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.texto) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.String, campo.getA_str_valor())
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.numero) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Double, campo.getA_str_valor())
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.fecha Or campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.fecha_fh) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.DateTime, DateTime.Parse(campo.getA_str_valor.ToString))
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.lista_mul) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.String, campo.getA_str_valor())
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.lista) Then
                    ' CInt converts the value here, so text that is not numeric throws
                    ' InvalidCastException before the command exists in the database.
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Int32, CInt(campo.getA_str_valor()))
                ElseIf (campo.a_int_id_tipoCampoReporte = enu_tipoCampoReporte.bit) Then
                    db.AddInParameter(dbCommand, "@p_" & campo.a_str_campoReporte.Replace(".", "_"), DbType.Byte, campo.getA_str_valor())
                End If
                objReporte = Nothing
            Next
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = p_str_reporte
                ' Only the first table reaches the caller, through the ByRef argument. Any further
                ' result sets are dropped.
                p_dtt = ds.Tables(0)
            Catch ex As Exception
                p_dtt = Nothing
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        Private Shared Function f_bol_enviarUsuario(p_str_sp As String) As Boolean
            Dim existe As Boolean = False
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim ds As New DataSet
            Dim dtt As DataTable
            Dim dbCommand As System.Data.Common.DbCommand

            ' The parameter name is written here as a literal and must match the USERVAL constant.
            dbCommand = db.GetSqlStringCommand("select 1 from information_schema.parameters where specific_name=@p_sp and PARAMETER_NAME='@p_usrVal'")
            db.AddInParameter(dbCommand, "@p_sp", DbType.String, p_str_sp)
            dbCommand.CommandType = CommandType.Text

            Try
                ds = db.ExecuteDataSet(dbCommand)
                dtt = ds.Tables(0)
                If dtt.Rows.Count = 1 Then
                    existe = True
                End If
            Catch ex As Exception
                Throw New Exception("f_bol_enviarUsuario - " & ex.Message)
            End Try

            Return existe
        End Function

        ''' <summary>
        ''' Calls _obtenerFormatosCodigo with a code, an object id, a user id and eid, and returns
        ''' the first table renamed "codigos". Failures are rethrown, prefixed with the method name.
        ''' </summary>
        Public Shared Function f_dtt_obtenerCodigos(ByVal p_str_codigo As String, ByVal p_int_idObjeto As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
            Dim ds As DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand

            dbCommand = db.GetSqlStringCommand("_obtenerFormatosCodigo")
            db.AddInParameter(dbCommand, "@p_codigo", DbType.String, p_str_codigo)
            db.AddInParameter(dbCommand, "@p_id_objeto", DbType.Int32, p_int_idObjeto)
            db.AddInParameter(dbCommand, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            dbCommand.CommandType = CommandType.StoredProcedure
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "codigos"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(String.Format("{0} : {1}", "f_dtt_obtenerCodigos", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Copies the "codigo" value of each row into a single-column table named "text" and passes
        ''' it as a table-valued parameter. When p_dtt_codigos is Nothing, an empty table is sent
        ''' rather than a null. A DBNull codigo becomes an empty string through ToString.
        ''' </summary>
        Public Shared Function f_dtt_obtenerReportesPorCodigoObjeto(ByVal p_str_codigo As String, ByVal p_dtt_codigos As DataTable, ByVal p_str_eid As String) As DataTable
            Dim ds As DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand
            Dim dttCodigos As New DataTable
            Dim sqlParam As System.Data.SqlClient.SqlParameter
            dttCodigos.Columns.Add("text", GetType(String))
            Dim row As DataRow
            If p_dtt_codigos IsNot Nothing Then
                For Each row In p_dtt_codigos.Rows
                    dttCodigos.Rows.Add(row("codigo").ToString)
                Next
            End If

            dbCommand = db.GetSqlStringCommand("_obtenerReportesPorCodigoObjeto")
            db.AddInParameter(dbCommand, "@p_codigo", DbType.String, p_str_codigo)
            db.AddInParameter(dbCommand, "@p_codigos", DbType.Object, dttCodigos)

            ' AddInParameter with DbType.Object does not declare a table-valued parameter, so
            ' SqlDbType.Structured and the type name are set afterwards. This relies on the
            ' command being a SqlCommand; with any other provider the assignment to SqlParameter
            ' fails.
            sqlParam = dbCommand.Parameters("@p_codigos")
            sqlParam.SqlDbType = SqlDbType.Structured
            sqlParam.TypeName = "dbo.typ_text"

            db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            dbCommand.CommandType = CommandType.StoredProcedure
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "reportes"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(String.Format("{0} : {1}", "f_dtt_obtenerReportesPorCodigoObjeto", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the first column of the first row, but only when the procedure returns exactly
        ''' one table and that value is neither DBNull nor empty. Every other shape returns
        ''' String.Empty. For example, two result tables give an empty string even when the first
        ''' one holds a name.
        ''' </summary>
        Public Shared Function f_str_obtenerNombreReporte(ByVal p_str_codigo As String, ByVal p_int_idObjeto As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
            Dim ds As DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand

            dbCommand = db.GetSqlStringCommand("_GetReportName")
            db.AddInParameter(dbCommand, "@Code", DbType.String, p_str_codigo)
            db.AddInParameter(dbCommand, "@Id", DbType.Int32, p_int_idObjeto)
            db.AddInParameter(dbCommand, "@IdUser", DbType.Int32, p_int_idUsuario)
            db.AddInParameter(dbCommand, "@Eid", DbType.String, p_str_eid)

            dbCommand.CommandType = CommandType.StoredProcedure

            Try
                ds = db.ExecuteDataSet(dbCommand)
                If (ds.Tables.Count = 1) Then
                    If (ds.Tables(0).Rows.Count > 0) Then
                        If (ds.Tables(0).Columns.Count > 0) Then
                            If (ds.Tables(0).Rows(0).Item(0) IsNot DBNull.Value) Then
                                If (Not ds.Tables(0).Rows(0).Item(0).ToString = "") Then
                                    ' The Object cell is converted to String implicitly as it is
                                    ' returned.
                                    Return ds.Tables(0).Rows(0).Item(0)
                                End If
                            End If
                        End If
                    End If
                End If
                Return String.Empty
            Catch ex As Exception
                Throw New Exception(String.Format("{0} : {1}", "f_str_obtenerNombreReporte", ex.Message))
            End Try
        End Function


#End Region

#Region "Methods"

        ''' <summary>
        ''' Loads one row by id. If reg_rep_reporte returns no row, no error is raised and the
        ''' instance keeps its defaults, with a_int_id 0. Callers can detect a missing record only
        ''' by checking a_int_id.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dr As SqlDataReader = Nothing
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("reg_rep_reporte")
            cmd.CommandType = CommandType.StoredProcedure
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
            Try
                ' The cast to SqlDataReader assumes the SQL Server provider.
                dr = CType(m_db.ExecuteReader(cmd), SqlDataReader)
                If dr.Read() Then
                    ' In a single-line If, every statement after Then and its colons is
                    ' conditional. A non-null column therefore sets both a_ and m_, so a fresh
                    ' load has no pending changes. A null column leaves both copies at their
                    ' defaults. The check compares the type name string with "System.DBNull".
                    If dr("id").GetType().ToString() <> "System.DBNull" Then Me.a_int_id = dr("id") : Me.m_int_id = Me.a_int_id
                    ' uid and eid are loaded only into their private fields.
                    If dr("uid").GetType().ToString() <> "System.DBNull" Then Me.m_str_uid = dr("uid")
                    If dr("eid").GetType().ToString() <> "System.DBNull" Then Me.m_str_eid = dr("eid")
                    If dr("active").GetType().ToString() <> "System.DBNull" Then Me.a_bol_active = dr("active") : Me.m_bol_active = Me.a_bol_active
                    If dr("reporte").GetType().ToString() <> "System.DBNull" Then Me.a_str_reporte = dr("reporte") : Me.m_str_reporte = Me.a_str_reporte
                    If dr("reporte_codigo").GetType().ToString() <> "System.DBNull" Then Me.a_str_reporte_codigo = dr("reporte_codigo") : Me.m_str_reporte_codigo = Me.a_str_reporte_codigo
                    If dr("id_funcionalidad").GetType().ToString() <> "System.DBNull" Then Me.a_int_id_funcionalidad = dr("id_funcionalidad") : Me.m_int_id_funcionalidad = Me.a_int_id_funcionalidad
                    If dr("esFormato").GetType().ToString() <> "System.DBNull" Then Me.a_bol_esFormato = dr("esFormato") : Me.m_bol_esFormato = Me.a_bol_esFormato
                    If dr("tieneGraficos").GetType().ToString() <> "System.DBNull" Then Me.a_bol_tieneGraficos = dr("tieneGraficos") : Me.m_bol_tieneGraficos = Me.a_bol_tieneGraficos
                    If dr("cabecera").GetType().ToString() <> "System.DBNull" Then Me.a_str_cabecera = dr("cabecera") : Me.m_str_cabecera = Me.a_str_cabecera
                    If dr("orden").GetType().ToString() <> "System.DBNull" Then Me.a_int_orden = dr("orden") : Me.m_int_orden = Me.a_int_orden
                    If dr("basica").GetType().ToString() <> "System.DBNull" Then Me.a_bol_basica = dr("basica") : Me.m_bol_basica = Me.a_bol_basica
                    If dr("tabla").GetType().ToString() <> "System.DBNull" Then Me.a_str_tabla = dr("tabla") : Me.m_str_tabla = Me.a_str_tabla
                End If
            Catch ex As Exception
                ' Closes the reader before rethrowing, with the class name as prefix. The IsClosed
                ' check lets the Finally block run again without closing twice.
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim cmd As System.Data.Common.DbCommand
            Dim rowsAffected As Integer
            Dim mensaje As String = ""
            cmd = m_db.GetSqlStringCommand("upd_rep_reporte")
            cmd.CommandType = CommandType.StoredProcedure
            ' a_int_id is not compared with anything, so changing it sends the update to a
            ' different row.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            ' VB string <> treats Nothing and "" as equal, so setting a loaded empty text to
            ' Nothing adds no parameter.
            If a_str_reporte <> m_str_reporte Then m_db.AddInParameter(cmd, "@p_reporte", DbType.String, Me.a_str_reporte)
            If a_str_reporte_codigo <> m_str_reporte_codigo Then m_db.AddInParameter(cmd, "@p_reporte_codigo", DbType.String, Me.a_str_reporte_codigo)
            If a_int_id_funcionalidad <> m_int_id_funcionalidad Then m_db.AddInParameter(cmd, "@p_id_funcionalidad", DbType.Int32, Me.a_int_id_funcionalidad)
            If a_bol_esFormato <> m_bol_esFormato Then m_db.AddInParameter(cmd, "@p_esFormato", DbType.Boolean, Me.a_bol_esFormato)
            If a_bol_tieneGraficos <> m_bol_tieneGraficos Then m_db.AddInParameter(cmd, "@p_tieneGraficos", DbType.Boolean, Me.a_bol_tieneGraficos)
            If a_str_cabecera <> m_str_cabecera Then m_db.AddInParameter(cmd, "@p_cabecera", DbType.String, Me.a_str_cabecera)
            If a_int_orden <> m_int_orden Then m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, Me.a_int_orden)
            If a_bol_basica <> m_bol_basica Then m_db.AddInParameter(cmd, "@p_basica", DbType.Boolean, Me.a_bol_basica)
            If a_str_tabla <> m_str_tabla Then m_db.AddInParameter(cmd, "@p_tabla", DbType.String, Me.a_str_tabla)
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    rowsAffected = m_db.ExecuteNonQuery(cmd)
                End If
                ' The m_ copies are refreshed only after ExecuteNonQuery returns without an
                ' exception. rowsAffected is not checked, so zero affected rows still counts as
                ' success. After a failure the differences remain, and a retry sends them again.
                m_bol_active = a_bol_active : m_str_reporte = a_str_reporte : m_str_reporte_codigo = a_str_reporte_codigo
                m_int_id_funcionalidad = a_int_id_funcionalidad : m_bol_esFormato = a_bol_esFormato : m_bol_tieneGraficos = a_bol_tieneGraficos
                m_str_cabecera = a_str_cabecera : m_int_orden = a_int_orden : m_bol_basica = a_bol_basica : m_str_tabla = a_str_tabla
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Recreates m_db when it is Nothing. uid and eid are
        ''' stored on the instance before the call, so they stay set even if the insert fails.
        ''' Creator and modifier are both m_int_id_usuario_modifico.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim cmd As System.Data.Common.DbCommand
            Dim dr As SqlDataReader = Nothing
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte")
            Dim mensaje As String = ""
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            ' a_bol_active is not among the insert parameters, so the active state of the new row
            ' depends on the procedure.
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
            m_db.AddInParameter(cmd, "@p_reporte", DbType.String, Me.a_str_reporte)
            m_db.AddInParameter(cmd, "@p_reporte_codigo", DbType.String, Me.a_str_reporte_codigo)
            m_db.AddInParameter(cmd, "@p_id_funcionalidad", DbType.Int32, Me.a_int_id_funcionalidad)
            m_db.AddInParameter(cmd, "@p_esFormato", DbType.Boolean, Me.a_bol_esFormato)
            m_db.AddInParameter(cmd, "@p_tieneGraficos", DbType.Boolean, Me.a_bol_tieneGraficos)
            m_db.AddInParameter(cmd, "@p_cabecera", DbType.String, Me.a_str_cabecera)
            m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, Me.a_int_orden)
            m_db.AddInParameter(cmd, "@p_basica", DbType.Boolean, Me.a_bol_basica)
            m_db.AddInParameter(cmd, "@p_tabla", DbType.String, Me.a_str_tabla)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    dr = CType(m_db.ExecuteReader(cmd, p_trn), SqlDataReader)
                Else
                    dr = CType(m_db.ExecuteReader(cmd), SqlDataReader)
                End If
                If dr.Read() Then
                    ' The procedure must return a row with an "id" column; with no row, the fixed
                    ' Spanish message is returned instead. The m_ copies are not refreshed here.
                    ' For example, if a_str_reporte is "X", a later f_strActualizar still sees
                    ' m_str_reporte "" and sends @p_reporte again.
                    Me.a_int_id = dr("id")
                Else
                    mensaje = "No se insertó el registro"
                End If
            Catch ex As Exception
                mensaje = ex.Message
            Finally
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
            Return mensaje
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim cmd As System.Data.Common.DbCommand
            Dim rowsAffected As Integer
            Dim mensaje As String = ""
            cmd = m_db.GetSqlStringCommand("act_rep_reporte")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    rowsAffected = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                ' The returned message starts with the class and method name, unlike
                ' f_strActualizar, which returns the bare text.
                mensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Activates or deactivates a row by id without an instance. The id arrives as text and
        ''' goes through CInt. A p_bol_active of "0" means False, and any other text, including "",
        ''' means True. p_trn is required in the signature but may be Nothing.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim cmd As System.Data.Common.DbCommand
            Dim rowsAffected As Integer
            Dim mensaje As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            cmd = db.GetSqlStringCommand("act_rep_reporte")
            cmd.CommandType = CommandType.StoredProcedure
            ' CInt on text that is not numeric throws here, before the Try, so the caller gets the
            ' exception instead of a message.
            db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    rowsAffected = db.ExecuteNonQuery(cmd, p_trn)
                Else
                    rowsAffected = db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                mensaje = " - f_strActivarXID : " + ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Adds filter, order and field-list parameters only when they are not empty, so the
        ''' procedure's own defaults apply to any that are left out. The result table is named
        ''' "rep_reporte".
        ''' </summary>
        Public Shared Function f_dttrep_reportes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("sel_rep_reportes")
            Else
                dbCommand = db.GetSqlStringCommand("sel_rep_reportes_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            If Not p_str_filtro = "" Then
                db.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If Not p_str_orden = "" Then
                db.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
            End If
            If Not p_str_campos = "" Then
                db.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttrep_reportes : " & ex.Message)
            End Try
        End Function

        Public Shared Function f_dttListarep_reportes(ByVal p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("lis_rep_reportes")
            Else
                dbCommand = db.GetSqlStringCommand("lis_rep_reportes_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListarep_reportes : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets a_str_funcionalidad_aux only when exactly one table with exactly one row comes
        ''' back; otherwise the field keeps its value. A DBNull "funcionalidad" cannot be converted
        ''' to String, so it throws, and that error is rethrown with the class name. m_db is used as
        ''' it stands.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim ds As New DataSet
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("reg_rep_reporte_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                If (ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1) Then
                    Me.a_str_funcionalidad_aux = ds.Tables(0).Rows(0)("funcionalidad")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        Public Function f_dtt_opcionReportes(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_rep_opcionReportesXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_rep_opcionReportesXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttopcionReporte : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for report fields. The error prefix carries its own label rather than the
        ''' method name.
        ''' </summary>
        Public Function f_dtt_campoReportes(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_rep_campoReportesXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_rep_campoReportesXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttcampoReporte : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for indicators linked to the report.
        ''' </summary>
        Public Function f_dtt_indicadores(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_rep_indicadoresXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_rep_indicadoresXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttindicador : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for the data sources of the report.
        ''' </summary>
        Public Function f_dtt_origenDatos(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_rep_origenDatosXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_rep_origenDatosXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttorigenDato : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern over sel_esXreporte and its _m twin.
        ''' </summary>
        Public Function f_dtt_glaEnvioCorreos(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_esXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_esXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttglaEnvioCorreo : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for the mail sends linked to the report.
        ''' </summary>
        Public Function f_dtt_envioCorreos(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_gen_envioCorreosXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_gen_envioCorreosXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttenvioCorreo : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for the report's category links.
        ''' </summary>
        Public Function f_dtt_reporte_categorias(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ds As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbCommand = m_db.GetSqlStringCommand("sel_rep_reporte_categoriasXreporte")
            Else
                dbCommand = m_db.GetSqlStringCommand("sel_rep_reporte_categoriasXreporte_m")
                m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_id_reporte", DbType.Int32, Me.a_int_id)
            Try
                ds = m_db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "rep_reporte"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttreporte_categoria : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calls ins_rep_reporte_aux, the same procedure as f_strInsertar_rep_reporte_aux, with the
        ''' same parameters. The method uses m_db without recreating it.
        ''' </summary>
        Public Function f_strActualizar_rep_reporte_aux(ByVal p_str_uid As String, ByVal p_str_reporte As String, ByVal p_str_reporte_codigo As String, ByVal p_str_reporte_funcionalidad_funcionalidad As String, ByVal p_str_reporte_funcionalidad_funcionalidad_codigo As String) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_reporte", DbType.String, p_str_reporte)
            m_db.AddInParameter(cmd, "@p_reporte_codigo", DbType.String, p_str_reporte_codigo)
            m_db.AddInParameter(cmd, "@p_reporte_funcionalidad_funcionalidad", DbType.String, p_str_reporte_funcionalidad_funcionalidad)
            m_db.AddInParameter(cmd, "@p_reporte_funcionalidad_funcionalidad_codigo", DbType.String, p_str_reporte_funcionalidad_funcionalidad_codigo)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                ' Reads v_count from the first row of the last result table, so earlier result
                ' sets are skipped; with three tables the index is 2. No table, no row, or a
                ' DBNull value throws here and is returned as the message. A caller can tell a
                ' count from error text only by its content.
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Same call and return rule as the method above: a v_count string, or the error text.
        ''' </summary>
        Public Function f_strInsertar_rep_reporte_aux(ByVal p_str_uid As String, ByVal p_str_reporte As String, ByVal p_str_reporte_codigo As String, ByVal p_str_reporte_funcionalidad_funcionalidad As String, ByVal p_str_reporte_funcionalidad_funcionalidad_codigo As String) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_reporte", DbType.String, p_str_reporte)
            m_db.AddInParameter(cmd, "@p_reporte_codigo", DbType.String, p_str_reporte_codigo)
            m_db.AddInParameter(cmd, "@p_reporte_funcionalidad_funcionalidad", DbType.String, p_str_reporte_funcionalidad_funcionalidad)
            m_db.AddInParameter(cmd, "@p_reporte_funcionalidad_funcionalidad_codigo", DbType.String, p_str_reporte_funcionalidad_funcionalidad_codigo)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Runs ins_rep_reporte_categoria with an explicit report id rather than a_int_id. The
        ''' creation date travels as a string, and the procedure interprets it. The v_count or the
        ''' error text is returned as in the aux methods.
        ''' </summary>
        Public Function f_strActualizar_rep_reporte_categoria(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reporte_categoria As String, ByVal p_int_id_categoria As Integer, ByVal p_int_id_reporte As Integer) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_categoria")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_reporte_categoria", DbType.String, p_str_reporte_categoria)
            m_db.AddInParameter(cmd, "@p_id_categoria", DbType.Int32, p_int_id_categoria)
            m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, p_int_id_reporte)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Same procedure and parameters as f_strActualizar_rep_reporte_categoria, and the same
        ''' v_count or error-text result.
        ''' </summary>
        Public Function f_strInsertar_rep_reporte_categoria(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reporte_categoria As String, ByVal p_int_id_categoria As Integer, ByVal p_int_id_reporte As Integer) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_categoria")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_reporte_categoria", DbType.String, p_str_reporte_categoria)
            m_db.AddInParameter(cmd, "@p_id_categoria", DbType.Int32, p_int_id_categoria)
            m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, p_int_id_reporte)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Calls ins_rep_reporte_categoria_aux with category and report names and codes, and
        ''' returns v_count or the error text.
        ''' </summary>
        Public Function f_strActualizar_rep_reporte_categoria_aux(ByVal p_str_uid As String, ByVal p_str_reporte_categoria_categoria_categoria As String, ByVal p_str_reporte_categoria_categoria_categoria_codigo As String, ByVal p_str_reporte_categoria_reporte_reporte As String, ByVal p_str_reporte_categoria_reporte_reporte_codigo As String) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_categoria_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_categoria_categoria", DbType.String, p_str_reporte_categoria_categoria_categoria)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_categoria_categoria_codigo", DbType.String, p_str_reporte_categoria_categoria_categoria_codigo)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_reporte_reporte", DbType.String, p_str_reporte_categoria_reporte_reporte)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_reporte_reporte_codigo", DbType.String, p_str_reporte_categoria_reporte_reporte_codigo)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Same procedure, parameters and result rule as f_strActualizar_rep_reporte_categoria_aux.
        ''' </summary>
        Public Function f_strInsertar_rep_reporte_categoria_aux(ByVal p_str_uid As String, ByVal p_str_reporte_categoria_categoria_categoria As String, ByVal p_str_reporte_categoria_categoria_categoria_codigo As String, ByVal p_str_reporte_categoria_reporte_reporte As String, ByVal p_str_reporte_categoria_reporte_reporte_codigo As String) As String
            Dim ds As New DataSet
            Dim mensaje As String = ""
            Dim cmd As System.Data.Common.DbCommand
            cmd = m_db.GetSqlStringCommand("ins_rep_reporte_categoria_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_categoria_categoria", DbType.String, p_str_reporte_categoria_categoria_categoria)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_categoria_categoria_codigo", DbType.String, p_str_reporte_categoria_categoria_categoria_codigo)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_reporte_reporte", DbType.String, p_str_reporte_categoria_reporte_reporte)
            m_db.AddInParameter(cmd, "@p_reporte_categoria_reporte_reporte_codigo", DbType.String, p_str_reporte_categoria_reporte_reporte_codigo)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                mensaje = ex.Message
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Type codes compared with rep_campoReporte.a_int_id_tipoCampoReporte when choosing the
        ''' DbType of each parameter. Codes outside 1 to 7 match no branch, so that field adds no
        ''' parameter. The enum is private, so only this class uses it.
        ''' </summary>
        Private Enum enu_tipoCampoReporte
            texto = 1
            numero = 2
            fecha = 3
            lista = 4
            bit = 5
            lista_mul = 6
            fecha_fh = 7
        End Enum
#End Region

    End Class
End Namespace
