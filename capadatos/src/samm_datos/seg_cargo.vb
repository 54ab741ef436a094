' Loads, inserts, updates and activates one record through stored procedures named for seg_cargo,
' and fetches lists and related rows for it. An instance keeps editable public values beside
' private copies of the values last read or written. The loading constructor fills both sets,
' f_strActualizar sends only the fields that differ and then realigns the copies, and
' f_strInsertar stores the new key in a_int_id for later calls to use. Every database call goes
' through an Enterprise Library Database built from capadatos.conexion: instance methods hold it
' in m_db and rebuild it when it is Nothing, while the shared methods build their own. The write
' methods report failure as a returned string, while the load and query methods throw a wrapped
' exception.
Imports capadatos
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Public a_ fields hold the editable values. Private m_ fields keep the values as last read or
''' updated, so f_strActualizar can send only the differences.
''' </summary>
<Serializable()>    Public Class seg_cargo

        Public a_int_id As Int32 = 0
        ''' <summary>
        ''' Defaults to True, but f_strInsertar sends no active value, so the active state a new
        ''' record gets is set by ins_seg_cargo and not by this field.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_cargo As String = ""
        Public a_str_cargo_codigo As String = ""
        Public a_bol_esTecnico As Boolean = False
        Public a_bol_esComercial As Boolean = False
        Public a_bol_esCoordinador As Boolean = False
        Public a_dbl_valorHora As Double = 0
        Public a_bol_esAdministrativo As Boolean = False
    
        ''' <summary>
        ''' Kept in step with a_int_id on load and after a successful update, but f_strActualizar
        ''' never compares against it and always sends a_int_id as the key.
        ''' </summary>
        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_cargo As String = ""
        Private m_str_cargo_codigo As String = ""
        Private m_bol_esTecnico As Boolean = False
        Private m_bol_esComercial As Boolean = False
        Private m_bol_esCoordinador As Boolean = False
        Private m_dbl_valorHora As Double = 0
        Private m_bol_esAdministrativo As Boolean = False
    
        ''' <summary>
        ''' These two have no public editable counterpart. They are filled only from the loaded row
        ''' or from the arguments of f_strInsertar, are read back through f_str_getUid and
        ''' f_str_getEid, and f_strActualizar never sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id given to either constructor. Every instance write sends it as the modifying
        ''' user, and f_strInsertar also sends it as the creating user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0
        ''' <summary>
        ''' Not serialized, so after deserialization this is Nothing. The instance methods recreate
        ''' it before use.
        ''' </summary>
        <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        ''' <summary>
        ''' Returns "" until a row has been loaded or f_strInsertar has run on this instance.
        ''' </summary>
        Public Overloads Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Public Overloads Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Overloads Function f_int_getIdUsuarioModifico() As Int32
            Return m_int_id_usuario_modifico
        End Function
        ''' <summary>
        ''' Builds the connection only, so all a_ and m_ fields keep their declared defaults. Use
        ''' this for a new record: fill the a_ fields and then call f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads record p_id through reg_seg_cargo and reads only the first row. If no row comes
        ''' back, no error is raised and every field keeps its default, so a_int_id stays 0. Callers
        ''' can test for 0 to detect a missing record.
        ''' </summary>
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Integer)
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtrDatos As SqlDataReader = Nothing
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            ' The procedure name goes through GetSqlStringCommand, and CommandType is then
            ' switched to StoredProcedure. The text therefore runs as a procedure call with named
            ' parameters, not as SQL.
            _sqlCmdComando = m_db.GetSqlStringCommand("reg_seg_cargo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, p_id)
            Try
                _sqlDtrDatos = m_db.ExecuteReader(_sqlCmdComando)
                If _sqlDtrDatos.Read() Then
                    ' Each column is copied only when it is not DBNull, judged by the runtime type
                    ' name of the value. A NULL column leaves the default in place; for example, a
                    ' NULL cargo keeps a_str_cargo as "". The a_ and m_ copies are set together,
                    ' so a freshly loaded object has nothing to send.
                    If _sqlDtrDatos("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = _sqlDtrDatos("id")
                        m_int_id = a_int_id
                    End If
                    ' uid and eid are read only into the private fields.
                    If _sqlDtrDatos("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = _sqlDtrDatos("uid")
                    End If
                    If _sqlDtrDatos("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = _sqlDtrDatos("eid")
                    End If
                    If _sqlDtrDatos("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = _sqlDtrDatos("active")
                        m_bol_active = a_bol_active
                    End If
                    If _sqlDtrDatos("cargo").GetType().ToString() <> "System.DBNull" Then
                        a_str_cargo = _sqlDtrDatos("cargo")
                        m_str_cargo = a_str_cargo
                    End If
                    If _sqlDtrDatos("cargo_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_cargo_codigo = _sqlDtrDatos("cargo_codigo")
                        m_str_cargo_codigo = a_str_cargo_codigo
                    End If
                    If _sqlDtrDatos("esTecnico").GetType().ToString() <> "System.DBNull" Then
                        a_bol_esTecnico = _sqlDtrDatos("esTecnico")
                        m_bol_esTecnico = a_bol_esTecnico
                    End If
                    If _sqlDtrDatos("esComercial").GetType().ToString() <> "System.DBNull" Then
                        a_bol_esComercial = _sqlDtrDatos("esComercial")
                        m_bol_esComercial = a_bol_esComercial
                    End If
                    If _sqlDtrDatos("esCoordinador").GetType().ToString() <> "System.DBNull" Then
                        a_bol_esCoordinador = _sqlDtrDatos("esCoordinador")
                        m_bol_esCoordinador = a_bol_esCoordinador
                    End If
                    ' Converted implicitly to Double, so a stored decimal such as 12.50 arrives as
                    ' 12.5. The comparison in f_strActualizar is then exact equality on that
                    ' Double.
                    If _sqlDtrDatos("valorHora").GetType().ToString() <> "System.DBNull" Then
                        a_dbl_valorHora = _sqlDtrDatos("valorHora")
                        m_dbl_valorHora = a_dbl_valorHora
                    End If
                    If _sqlDtrDatos("esAdministrativo").GetType().ToString() <> "System.DBNull" Then
                        a_bol_esAdministrativo = _sqlDtrDatos("esAdministrativo")
                        m_bol_esAdministrativo = a_bol_esAdministrativo
                    End If
                End If
            Catch ex As System.Exception
                ' The reader is closed before rethrowing. Because the Finally block checks
                ' IsClosed, its own close is skipped when this one has already run.
                If Not _sqlDtrDatos Is Nothing Then
                    If Not _sqlDtrDatos.IsClosed Then
                        _sqlDtrDatos.Close()
                    End If
                End If
                ' The new exception carries only the class name and the original message, for
                ' example "seg_cargo- New   : " followed by the database error text.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not _sqlDtrDatos Is Nothing Then
                    If Not _sqlDtrDatos.IsClosed Then
                        _sqlDtrDatos.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sends the changed fields through upd_seg_cargo. Returns "" on success or the exception
        ''' message on failure, so database errors never escape as exceptions. When p_trn is given,
        ''' the command runs inside that transaction and the caller keeps responsibility for commit
        ''' or rollback.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _int_filasAfectadas As Int32
            Dim _str_res As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("upd_seg_cargo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            ' The key always comes from a_int_id, so whatever value a_int_id holds decides which
            ' record is updated.
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, a_int_id)
            ' Only fields whose edited value differs from the value loaded or last updated are
            ' sent. Unchanged fields are left out of the command, so the procedure has to accept
            ' their absence. Example: if only a_str_cargo changed, the command carries @p_id,
            ' @p_cargo and @p_id_usuario_Modifico.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(_sqlCmdComando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_cargo <> m_str_cargo Then
                m_db.AddInParameter(_sqlCmdComando, "@p_cargo", DbType.String, a_str_cargo)
            End If
            If a_str_cargo_codigo <> m_str_cargo_codigo Then
                m_db.AddInParameter(_sqlCmdComando, "@p_cargo_codigo", DbType.String, a_str_cargo_codigo)
            End If
            If a_bol_esTecnico <> m_bol_esTecnico Then
                m_db.AddInParameter(_sqlCmdComando, "@p_esTecnico", DbType.Boolean, a_bol_esTecnico)
            End If
            If a_bol_esComercial <> m_bol_esComercial Then
                m_db.AddInParameter(_sqlCmdComando, "@p_esComercial", DbType.Boolean, a_bol_esComercial)
            End If
            If a_bol_esCoordinador <> m_bol_esCoordinador Then
                m_db.AddInParameter(_sqlCmdComando, "@p_esCoordinador", DbType.Boolean, a_bol_esCoordinador)
            End If
            If a_dbl_valorHora <> m_dbl_valorHora Then
                m_db.AddInParameter(_sqlCmdComando, "@p_valorHora", DbType.Double, a_dbl_valorHora)
            End If
            If a_bol_esAdministrativo <> m_bol_esAdministrativo Then
                m_db.AddInParameter(_sqlCmdComando, "@p_esAdministrativo", DbType.Boolean, a_bol_esAdministrativo)
            End If
            ' The modifying user is sent on every call, even when nothing changed. In that case
            ' the command carries only @p_id and this parameter.
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    _int_filasAfectadas = m_db.ExecuteNonQuery(_sqlCmdComando, p_trn)
                Else
                    _int_filasAfectadas = m_db.ExecuteNonQuery(_sqlCmdComando)
                End If
                ' The copies are realigned only after the call returns without error, so a failed
                ' update keeps its differences and a retry sends the same parameters. Example:
                ' a_dbl_valorHora 12.5 against m_dbl_valorHora 10 sends @p_valorHora = 12.5; after
                ' success both hold 12.5, and a second call leaves it out.
                m_int_id = a_int_id
                m_bol_active = a_bol_active
                m_str_cargo = a_str_cargo
                m_str_cargo_codigo = a_str_cargo_codigo
                m_bol_esTecnico = a_bol_esTecnico
                m_bol_esComercial = a_bol_esComercial
                m_bol_esCoordinador = a_bol_esCoordinador
                m_dbl_valorHora = a_dbl_valorHora
                m_bol_esAdministrativo = a_bol_esAdministrativo
            Catch ex As Exception
                ' On failure none of the m_ copies change.
                _str_res = ex.Message()
            End Try
            Return _str_res
        End Function

        ''' <summary>
        ''' Inserts a new record through ins_seg_cargo with every editable value except active,
        ''' whatever the m_ copies hold. Returns "" on success, the fixed message when the procedure
        ''' returns no row, or the exception message; it never throws for database errors. p_trn
        ''' works as in f_strActualizar.
        ''' </summary>
        Public Overloads Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            End If
            Dim _sqlDtrDatos As SqlDataReader = Nothing
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo")
            Dim _str_res As String = ""
            ' uid and eid are stored on the instance before execution, so they stay set even when
            ' the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo", DbType.String, a_str_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_codigo", DbType.String, a_str_cargo_codigo)
            m_db.AddInParameter(_sqlCmdComando, "@p_esTecnico", DbType.Boolean, a_bol_esTecnico)
            m_db.AddInParameter(_sqlCmdComando, "@p_esComercial", DbType.Boolean, a_bol_esComercial)
            m_db.AddInParameter(_sqlCmdComando, "@p_esCoordinador", DbType.Boolean, a_bol_esCoordinador)
            m_db.AddInParameter(_sqlCmdComando, "@p_valorHora", DbType.Double, a_dbl_valorHora)
            m_db.AddInParameter(_sqlCmdComando, "@p_esAdministrativo", DbType.Boolean, a_bol_esAdministrativo)
            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    _sqlDtrDatos = m_db.ExecuteReader(_sqlCmdComando, p_trn)
                Else
                    _sqlDtrDatos = m_db.ExecuteReader(_sqlCmdComando)
                End If
                ' The new key is read from column id of the first returned row, and only a_int_id
                ' is set. m_int_id and the other m_ copies keep their prior values. On a new
                ' object, a following f_strActualizar therefore sends every field that differs
                ' from its default.
                If _sqlDtrDatos.Read() Then
                    a_int_id = _sqlDtrDatos("id")
                Else
                    ' Reached when the procedure returns a result set with no rows; a_int_id is
                    ' left as it was.
                    _str_res = "No se insertó el registro"
                End If
            Catch ex As Exception
                _str_res = ex.Message()
            Finally
                If Not _sqlDtrDatos Is Nothing Then
                    If Not _sqlDtrDatos.IsClosed Then
                        _sqlDtrDatos.Close()
                    End If
                End If
            End Try
            Return _str_res
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _int_filasAfectadas As Int32
            Dim _str_res As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand


            _sqlCmdComando = m_db.GetSqlStringCommand("act_seg_cargo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(_sqlCmdComando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    _int_filasAfectadas = m_db.ExecuteNonQuery(_sqlCmdComando, p_trn)
                Else
                    _int_filasAfectadas = m_db.ExecuteNonQuery(_sqlCmdComando)
                End If


            Catch ex As System.Exception
                _str_res = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return _str_res
        End Function
        ''' <summary>
        ''' Shared form of f_strActivar that takes text arguments and builds its own Database, so no
        ''' loaded instance is needed. p_trn has no default, so callers pass Nothing to run outside
        ''' a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
            Dim _int_filasAfectadas As Int32
            Dim _str_res As String = ""
            Dim _db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlCmdComando As System.Data.Common.DbCommand


            _sqlCmdComando = _db.GetSqlStringCommand("act_seg_cargo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try block. A non-numeric id such as "abc" therefore raises an
            ' exception to the caller instead of returning a message, while "15" becomes 15.
            _db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. "1", "false", " 0" and "" all become True.
            _db.AddInParameter(_sqlCmdComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            _db.AddInParameter(_sqlCmdComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    _int_filasAfectadas = _db.ExecuteNonQuery(_sqlCmdComando, p_trn)
                Else
                    _int_filasAfectadas = _db.ExecuteNonQuery(_sqlCmdComando)
                End If


            Catch ex As System.Exception
                ' Unlike f_strActivar, the returned message carries no class name, only the method
                ' label and the error text.
                _str_res = " - f_strActivarXID : " + ex.Message
            End Try
            Return _str_res
        End Function
        Public Shared Function f_dttseg_cargos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As System.Data.DataTable
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            Dim _db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                _sqlCmdComando = _db.GetSqlStringCommand("sel_seg_cargos")
            Else
                _sqlCmdComando = _db.GetSqlStringCommand("sel_seg_cargos_m")
                _db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If

            _sqlCmdComando.CommandType = CommandType.StoredProcedure

            ' These strings go in as parameter values; how they shape the query is decided inside
            ' the procedure.
            If p_str_filtro <> "" Then _db.AddInParameter(_sqlCmdComando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then _db.AddInParameter(_sqlCmdComando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then _db.AddInParameter(_sqlCmdComando, "@p_campos", DbType.String, p_str_campos)
            Try
                _sqlDtsDatos = _db.ExecuteDataSet(_sqlCmdComando)
                ' The first result table is renamed seg_cargo and returned, so consumers can find
                ' it under that name. Any further result tables are not returned.
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"

                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                ' The wrapped exception keeps only the method label and the original message.
                Throw New Exception("f_dttseg_cargos : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Chooses between lis_seg_cargos and lis_seg_cargos_m by p_str_eid, like f_dttseg_cargos,
        ''' but sends no filter, order or field arguments. Failures throw a wrapped exception.
        ''' </summary>
        Public Shared Function f_dttListaseg_cargos(ByVal p_str_eid As String) As System.Data.DataTable
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            Dim _db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                _sqlCmdComando = _db.GetSqlStringCommand("lis_seg_cargos")
            Else
                _sqlCmdComando = _db.GetSqlStringCommand("lis_seg_cargos_m")
                _db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            Try
                _sqlDtsDatos = _db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"

                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(" - f_dttListaseg_cargos : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs reg_seg_cargo_aux for a_int_id and fills a DataSet. Database errors come back as an
        ''' exception prefixed with the class and method names.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("reg_seg_cargo_aux")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                If _sqlDtsDatos.Tables.Count = 1 AndAlso _sqlDtsDatos.Tables(0).Rows.Count = 1 Then

                End If
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        Public Function f_dtt_soporteActividades(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_cat_soporteActividadesXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_cat_soporteActividadesXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                ' The table is named seg_cargo whatever the procedure returns, as in every query
                ' method here.
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dttsoporteActividad : " & ex.Message)
            End Try
        End Function
        Public Function f_dtt_usuarios(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_seg_usuariosXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_seg_usuariosXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dttusuario : " & ex.Message)
            End Try
        End Function
        Public Function f_dtt_soporteItemDocumentos(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dttsoporteItemDocumento : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern, using sel_cat_tarifasXcargo or its _m variant keyed by a_int_id.
        ''' </summary>
        Public Function f_dtt_tarifas(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_cat_tarifasXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_cat_tarifasXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dtttarifa : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern, using sel_com_comisionesXcargo or its _m variant keyed by a_int_id.
        ''' </summary>
        Public Function f_dtt_comisiones(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_com_comisionesXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_com_comisionesXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dttcomision : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern, using sel_seg_cargo_envioCorreosXcargo or its _m variant. Errors are
        ''' thrown with the class name and a method label.
        ''' </summary>
        Public Function f_dtt_cargo_envioCorreos(ByVal p_str_eid As String) As System.Data.DataTable
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_seg_cargo_envioCorreosXcargo")
            Else
                _sqlCmdComando = m_db.GetSqlStringCommand("sel_seg_cargo_envioCorreosXcargo_m")
                m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, a_int_id)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _sqlDtsDatos.Tables(0).TableName = "seg_cargo"
                Return _sqlDtsDatos.Tables(0)
            Catch ex As System.Exception
                Throw New Exception(Me.GetType().Name & " - f_dttcargo_envioCorreo : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs ins_seg_cargo_aux with the given uid, cargo and code, which need not match the
        ''' instance fields. Returns column v_count of the first row of the last result table,
        ''' converted to text. If that table has no rows, Rows(0) throws and the caught message is
        ''' returned, so the same string carries either the v_count text or an error text.
        ''' </summary>
        Public Function f_strActualizar_seg_cargo_aux(p_str_uid As String, p_str_cargo As String, p_str_cargo_codigo As String) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_aux")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo", DbType.String, p_str_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_codigo", DbType.String, p_str_cargo_codigo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                ' Reading the last table allows the procedure to return other result sets before
                ' the one holding v_count. With three tables, for example, Tables(2) is read.
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                ' Dispose runs only when the read succeeded.
                _sqlDtsDatos.Dispose()
               
            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Sends the same procedure and parameters as f_strActualizar_seg_cargo_aux and reads
        ''' v_count from the last table in the same way, returning either that value or the error
        ''' message.
        ''' </summary>
        Public Function f_strInsertar_seg_cargo_aux(p_str_uid As String, p_str_cargo As String, p_str_cargo_codigo As String) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_aux")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo", DbType.String, p_str_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_codigo", DbType.String, p_str_cargo_codigo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                _sqlDtsDatos.Dispose()

            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Passes all nine arguments straight to ins_seg_cargo_envioCorreo without reading or
        ''' changing instance fields, so a_int_id is not used. The related record must be named
        ''' explicitly through p_int_id_cargo.
        ''' </summary>
        Public Function f_strActualizar_seg_cargo_envioCorreo(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_cargo_envioCorreo As String, p_int_id_cargo As Integer, p_int_id_envioCorreo As Integer) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_envioCorreo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The creation date is sent as text, so its format must be one the procedure can
            ' convert.
            m_db.AddInParameter(_sqlCmdComando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo", DbType.String, p_str_cargo_envioCorreo)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, p_int_id_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_envioCorreo", DbType.Int32, p_int_id_envioCorreo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                ' Same v_count read as the other aux methods. An empty last table or a missing
                ' column ends in the catch and returns its message.
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                _sqlDtsDatos.Dispose()

            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Sends the same procedure and nine parameters as f_strActualizar_seg_cargo_envioCorreo
        ''' and returns v_count or the error message in the same way.
        ''' </summary>
        Public Function f_strInsertar_seg_cargo_envioCorreo(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_cargo_envioCorreo As String, p_int_id_cargo As Integer, p_int_id_envioCorreo As Integer) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_envioCorreo")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(_sqlCmdComando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo", DbType.String, p_str_cargo_envioCorreo)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_cargo", DbType.Int32, p_int_id_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_id_envioCorreo", DbType.Int32, p_int_id_envioCorreo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                _sqlDtsDatos.Dispose()

            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Sends the uid and four descriptive strings to ins_seg_cargo_envioCorreo_aux, with no
        ''' instance fields involved. Returns v_count from the first row of the last result table,
        ''' or the caught error message.
        ''' </summary>
        Public Function f_strActualizar_seg_cargo_envioCorreo_aux(p_str_uid As String, p_str_cargo_envioCorreo_cargo_cargo As String, p_str_cargo_envioCorreo_cargo_cargo_codigo As String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo As String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo_codigo As String) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_envioCorreo_aux")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_cargo_cargo", DbType.String, p_str_cargo_envioCorreo_cargo_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_cargo_cargo_codigo", DbType.String, p_str_cargo_envioCorreo_cargo_cargo_codigo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_envioCorreo_envioCorreo", DbType.String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_envioCorreo_envioCorreo_codigo", DbType.String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo_codigo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                _sqlDtsDatos.Dispose()

            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Same procedure, parameters and result handling as
        ''' f_strActualizar_seg_cargo_envioCorreo_aux.
        ''' </summary>
        Public Function f_strInsertar_seg_cargo_envioCorreo_aux(p_str_uid As String, p_str_cargo_envioCorreo_cargo_cargo As String, p_str_cargo_envioCorreo_cargo_cargo_codigo As String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo As String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo_codigo As String) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _sqlDtsDatos As New DataSet
            Dim _str_error As String = ""
            Dim _sqlCmdComando As System.Data.Common.DbCommand
            _sqlCmdComando = m_db.GetSqlStringCommand("ins_seg_cargo_envioCorreo_aux")
            _sqlCmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_sqlCmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_cargo_cargo", DbType.String, p_str_cargo_envioCorreo_cargo_cargo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_cargo_cargo_codigo", DbType.String, p_str_cargo_envioCorreo_cargo_cargo_codigo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_envioCorreo_envioCorreo", DbType.String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo)
            m_db.AddInParameter(_sqlCmdComando, "@p_cargo_envioCorreo_envioCorreo_envioCorreo_codigo", DbType.String, p_str_cargo_envioCorreo_envioCorreo_envioCorreo_codigo)
            Try
                _sqlDtsDatos = m_db.ExecuteDataSet(_sqlCmdComando)
                _str_error = _sqlDtsDatos.Tables(_sqlDtsDatos.Tables.Count - 1).Rows(0)("v_count")
                _sqlDtsDatos.Dispose()

            Catch ex As System.Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
    End Class
End Namespace
