' Maps one record of a detail-block table to an object and wraps the stored procedures that load
' it by id, insert it, update only its changed columns, switch its active flag, list records and
' handle auxiliary lookups. Loading by id fills both the public editable fields and a private copy
' of the loaded values. f_strActualizar compares the two sets and sends only the columns that
' differ, so edits belong in the public fields after construction. Instance methods share one
' Enterprise Library Database built from the conexion connection string, while the Shared methods
' build their own. Write methods return the error text as a string, with "" meaning success, while
' the constructor, listings and f_str_enlazarAuxiliares throw wrapped exceptions.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable so the object can be stored or passed between layers. The database handle is
    ''' excluded from serialization, so a deserialized object has m_db set to Nothing until a method
    ''' rebuilds it.
    ''' </summary>
    <Serializable()>
    Public Class gui_detalleBloqueHome
        ''' <summary>
        ''' Public a_ fields are the editable current values that callers change. f_strInsertar
        ''' sends them all, and f_strActualizar sends only those that differ from their m_
        ''' counterpart.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_detalleBloqueHome As String = ""
        Public a_str_detalleBloqueHome_codigo As String = ""
        Public a_int_id_bloqueHome As Integer = 0
        ''' <summary>
        ''' Only filled by f_str_enlazarAuxiliares from the auxiliary procedure's bloqueHome column.
        ''' Load, insert and update never read or write it.
        ''' </summary>
        Public a_str_bloqueHome_aux As String = ""
        Public a_int_tipoCampo As Integer = 0
        Public a_int_orden As Integer = 0
        Public a_int_tipoBloqueHome As Integer = 0
        Public a_int_estrategiaFecha As Integer = 0
        Public a_int_itemsTab As Integer = 0
        Public a_int_posicionTab As Integer = 0
        Public a_int_ordenResultados As Integer = 0
        ''' <summary>
        ''' Private m_ fields hold the values as last loaded by the id constructor. They are the
        ''' baseline for change detection in f_strActualizar and are not refreshed after an insert
        ''' or update.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_detalleBloqueHome As String = ""
        Private m_str_detalleBloqueHome_codigo As String = ""
        Private m_int_id_bloqueHome As Integer = 0
        Private m_str_bloqueHome_aux As String = ""
        Private m_int_tipoCampo As Integer = 0
        Private m_int_orden As Integer = 0
        Private m_int_tipoBloqueHome As Integer = 0
        Private m_int_estrategiaFecha As Integer = 0
        Private m_int_itemsTab As Integer = 0
        Private m_int_posicionTab As Integer = 0
        Private m_int_ordenResultados As Integer = 0
        ''' <summary>
        ''' uid and eid are set only from the loaded row or from the arguments of f_strInsertar, and
        ''' the Get functions below expose them read-only.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id given to the constructor and sent as the modifying user by update and
        ''' activation, and as both creator and modifier by insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Holds the database handle that every instance method uses. Update and insert recreate it
        ''' when it is Nothing, which covers an object that has just been deserialized.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Database = Nothing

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
        ''' Builds an empty object for a new record. All fields keep their defaults (0, "" and
        ''' active True) until the caller sets them and calls f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the record with id p_id through reg_gui_detalleBloqueHome. If no row comes back,
        ''' no error is raised and every field keeps its default, so a_int_id stays 0. Callers can
        ''' test that to detect a missing record.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dtrResultado As SqlDataReader = Nothing
            Dim cmdConsulta As DbCommand = m_db.GetSqlStringCommand("reg_gui_detalleBloqueHome")
            cmdConsulta.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmdConsulta, "@p_id", DbType.Int32, p_id)
            Try
                dtrResultado = m_db.ExecuteReader(cmdConsulta)
                ' Only the first row is read. Each column is copied into both the a_ and m_ field
                ' so that a freshly loaded object has no pending changes.
                If dtrResultado.Read Then
                    ' A NULL column is recognised by its runtime type name and is skipped, leaving
                    ' the field's default. For example, a NULL orden leaves both a_int_orden and
                    ' m_int_orden at 0.
                    If dtrResultado.Item("id").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_id = CType((dtrResultado.Item("id")), Integer)
                        Me.m_int_id = Me.a_int_id
                    End If
                    ' uid and eid have no public a_ copy and are not part of change detection.
                    ' They are only stored privately.
                    If dtrResultado.Item("uid").GetType.ToString() <> "System.DBNull" Then
                        Me.m_str_uid = CType((dtrResultado.Item("uid")), String)
                    End If
                    If dtrResultado.Item("eid").GetType.ToString() <> "System.DBNull" Then
                        Me.m_str_eid = CType((dtrResultado.Item("eid")), String)
                    End If
                    If dtrResultado.Item("active").GetType.ToString() <> "System.DBNull" Then
                        Me.a_bol_active = CType((dtrResultado.Item("active")), Boolean)
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If dtrResultado.Item("detalleBloqueHome").GetType.ToString() <> "System.DBNull" Then
                        Me.a_str_detalleBloqueHome = CType((dtrResultado.Item("detalleBloqueHome")), String)
                        Me.m_str_detalleBloqueHome = Me.a_str_detalleBloqueHome
                    End If
                    If dtrResultado.Item("detalleBloqueHome_codigo").GetType.ToString() <> "System.DBNull" Then
                        Me.a_str_detalleBloqueHome_codigo = CType((dtrResultado.Item("detalleBloqueHome_codigo")), String)
                        Me.m_str_detalleBloqueHome_codigo = Me.a_str_detalleBloqueHome_codigo
                    End If
                    If dtrResultado.Item("id_bloqueHome").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_id_bloqueHome = CType((dtrResultado.Item("id_bloqueHome")), Integer)
                        Me.m_int_id_bloqueHome = Me.a_int_id_bloqueHome
                    End If
                    If dtrResultado.Item("tipoCampo").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_tipoCampo = CType((dtrResultado.Item("tipoCampo")), Integer)
                        Me.m_int_tipoCampo = Me.a_int_tipoCampo
                    End If
                    If dtrResultado.Item("orden").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_orden = CType((dtrResultado.Item("orden")), Integer)
                        Me.m_int_orden = Me.a_int_orden
                    End If
                    If dtrResultado.Item("tipoBloqueHome").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_tipoBloqueHome = CType((dtrResultado.Item("tipoBloqueHome")), Integer)
                        Me.m_int_tipoBloqueHome = Me.a_int_tipoBloqueHome
                    End If
                    If dtrResultado.Item("estrategiaFecha").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_estrategiaFecha = CType((dtrResultado.Item("estrategiaFecha")), Integer)
                        Me.m_int_estrategiaFecha = Me.a_int_estrategiaFecha
                    End If
                    If dtrResultado.Item("itemsTab").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_itemsTab = CType((dtrResultado.Item("itemsTab")), Integer)
                        Me.m_int_itemsTab = Me.a_int_itemsTab
                    End If
                    If dtrResultado.Item("posicionTab").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_posicionTab = CType((dtrResultado.Item("posicionTab")), Integer)
                        Me.m_int_posicionTab = Me.a_int_posicionTab
                    End If
                    If dtrResultado.Item("ordenResultados").GetType.ToString() <> "System.DBNull" Then
                        Me.a_int_ordenResultados = CType((dtrResultado.Item("ordenResultados")), Integer)
                        Me.m_int_ordenResultados = Me.a_int_ordenResultados
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here before rethrowing. The Finally block repeats the
                ' check, and the IsClosed test keeps the second close from running twice.
                If Not dtrResultado Is Nothing Then
                    If Not dtrResultado.IsClosed Then
                        dtrResultado.Close()
                    End If
                End If
                ' The error is rethrown as a plain Exception whose message is prefixed with the
                ' class name and "- New", so callers receive a failure rather than a half-filled
                ' object.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not dtrResultado Is Nothing Then
                    If Not dtrResultado.IsClosed Then
                        dtrResultado.Close()
                    End If
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Actualiza el registro actual
        ''' </summary>
        ''' <param name="p_trn">Transacción en la cual se ejecutará el proceso</param>
        ''' <returns>Retorna una cadena de caracteres con el resultado, si resultado es "" quiere decir que no hubo ningún error</returns>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intResultado As Integer
            Dim cmdActualizar As DbCommand
            Dim strResultado As String = ""
            ' Rebuilds the database handle when it is absent, for example after deserialization.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            cmdActualizar = m_db.GetSqlStringCommand("upd_gui_detalleBloqueHome")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' The id is always sent and selects the row to update.
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, Me.a_int_id)
            ' Each column is added as a parameter only when its a_ value differs from the loaded
            ' m_ value. For example, if a row is loaded with orden 3 and the caller sets
            ' a_int_orden to 5, the command carries only @p_id, @p_orden=5 and
            ' @p_id_usuario_Modifico.
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Me.a_str_detalleBloqueHome <> Me.m_str_detalleBloqueHome Then
                m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome", DbType.String, Me.a_str_detalleBloqueHome)
            End If
            If Me.a_str_detalleBloqueHome_codigo <> Me.m_str_detalleBloqueHome_codigo Then
                m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_codigo", DbType.String, Me.a_str_detalleBloqueHome_codigo)
            End If
            If Me.a_int_id_bloqueHome <> Me.m_int_id_bloqueHome Then
                m_db.AddInParameter(cmdActualizar, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id_bloqueHome)
            End If
            If Me.a_int_tipoCampo <> Me.m_int_tipoCampo Then
                m_db.AddInParameter(cmdActualizar, "@p_tipoCampo", DbType.Int32, Me.a_int_tipoCampo)
            End If
            If Me.a_int_orden <> Me.m_int_orden Then
                m_db.AddInParameter(cmdActualizar, "@p_orden", DbType.Int32, Me.a_int_orden)
            End If
            If Me.a_int_tipoBloqueHome <> Me.m_int_tipoBloqueHome Then
                m_db.AddInParameter(cmdActualizar, "@p_tipoBloqueHome", DbType.Int32, Me.a_int_tipoBloqueHome)
            End If
            If Me.a_int_estrategiaFecha <> Me.m_int_estrategiaFecha Then
                m_db.AddInParameter(cmdActualizar, "@p_estrategiaFecha", DbType.Int32, Me.a_int_estrategiaFecha)
            End If
            If Me.a_int_itemsTab <> Me.m_int_itemsTab Then
                m_db.AddInParameter(cmdActualizar, "@p_itemsTab", DbType.Int32, Me.a_int_itemsTab)
            End If
            If Me.a_int_posicionTab <> Me.m_int_posicionTab Then
                m_db.AddInParameter(cmdActualizar, "@p_posicionTab", DbType.Int32, Me.a_int_posicionTab)
            End If
            If Me.a_int_ordenResultados <> Me.m_int_ordenResultados Then
                m_db.AddInParameter(cmdActualizar, "@p_ordenResultados", DbType.Int32, Me.a_int_ordenResultados)
            End If
            ' The modifying user is always sent, even when no column changed.
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction, the command joins it and commit or rollback stay with the
                ' caller. Without one, it runs on its own connection.
                If Not p_trn Is Nothing Then
                    intResultado = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    intResultado = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                ' Any database error becomes the return value, using only the exception message
                ' with no method prefix. The m_ baseline is not refreshed on success either, so a
                ' second call on the same object sends the same changed columns again.
                strResultado = ex.Message
            End Try
            f_strActualizar = strResultado
        End Function

        ''' <summary>
        ''' Inserta el objeto actual en la base de datos.
        ''' </summary>
        ''' <param name="p_trn">Transacción bajo la cual se ejecuta el proceso</param>
        ''' <returns>Retorna una cadena de caracteres con el resultado, si resultado es "" quiere decir que no hubo ningún error</returns>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dtrConsulta As SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_gui_detalleBloqueHome")
            Dim strResultado As String = ""
            ' uid and eid are stored on the object before the insert runs, so they remain set even
            ' if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
            ' Every editable column is sent regardless of the m_ baseline. The active flag is not
            ' sent, so its value on insert is whatever the procedure decides.
            m_db.AddInParameter(cmdInsertar, "@p_detalleBloqueHome", DbType.String, Me.a_str_detalleBloqueHome)
            m_db.AddInParameter(cmdInsertar, "@p_detalleBloqueHome_codigo", DbType.String, Me.a_str_detalleBloqueHome_codigo)
            m_db.AddInParameter(cmdInsertar, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id_bloqueHome)
            m_db.AddInParameter(cmdInsertar, "@p_tipoCampo", DbType.Int32, Me.a_int_tipoCampo)
            m_db.AddInParameter(cmdInsertar, "@p_orden", DbType.Int32, Me.a_int_orden)
            m_db.AddInParameter(cmdInsertar, "@p_tipoBloqueHome", DbType.Int32, Me.a_int_tipoBloqueHome)
            m_db.AddInParameter(cmdInsertar, "@p_estrategiaFecha", DbType.Int32, Me.a_int_estrategiaFecha)
            m_db.AddInParameter(cmdInsertar, "@p_itemsTab", DbType.Int32, Me.a_int_itemsTab)
            m_db.AddInParameter(cmdInsertar, "@p_posicionTab", DbType.Int32, Me.a_int_posicionTab)
            m_db.AddInParameter(cmdInsertar, "@p_ordenResultados", DbType.Int32, Me.a_int_ordenResultados)
            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    dtrConsulta = m_db.ExecuteReader(cmdInsertar, p_trn)
                Else
                    dtrConsulta = m_db.ExecuteReader(cmdInsertar)
                End If
                ' The procedure is expected to return the new id in the first row's id column.
                ' That id is written back to a_int_id so later update or activation calls address
                ' the new row, while m_int_id keeps its old value.
                If dtrConsulta.Read() Then
                    Me.a_int_id = dtrConsulta("id")
                Else
                    ' No error was raised but no row came back, which is reported as a failure
                    ' message instead of "".
                    strResultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                strResultado = ex.Message
            Finally
                If Not dtrConsulta Is Nothing Then
                    If Not dtrConsulta.IsClosed Then
                        dtrConsulta.Close()
                    End If
                End If
            End Try
            Return strResultado
        End Function

        ''' <summary>
        ''' Activa el registro actual en la base de datos
        ''' </summary>
        ''' <param name="p_trn">Transacción bajo la cual se ejecuta el procesos</param>
        ''' <returns>Retorna una cadena de caracteres con el resultado, si resultado es "" quiere decir que no hubo ningún error</returns>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intResultado As Integer
            Dim cmdActivar As DbCommand
            Dim strResultado As String = ""
            ' Uses m_db directly, unlike update and insert, and sends the current a_bol_active, so
            ' setting a_bol_active to False and calling this deactivates the row.
            cmdActivar = m_db.GetSqlStringCommand("act_gui_detalleBloqueHome")
            cmdActivar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActivar, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(cmdActivar, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmdActivar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    intResultado = m_db.ExecuteNonQuery(cmdActivar, p_trn)
                Else
                    intResultado = m_db.ExecuteNonQuery(cmdActivar)
                End If
            Catch ex As Exception
                ' Error text is prefixed with the class name and the method name so callers can
                ' tell which operation failed.
                strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            f_strActivar = strResultado
        End Function

        ''' <summary>
        ''' Activa un registro en la base de datos.
        ''' </summary>
        ''' <param name="p_int_id">ID del registro a activar.</param>
        ''' <param name="p_bol_active">Indica si el registro estará activo o no. 0=inactivo; 1=activo</param>
        ''' <param name="p_int_idUsuario">ID del usuario que activa el registro.</param>
        ''' <param name="p_trn">Transacción de conexión activa para realizar la actualización.</param>
        ''' <returns>Retorna una cadena de caracteres con el resultado. La cadena vacia "" quiere decir que no hubo error.</returns>
        Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim intResultado As Integer
            Dim strResultado As String = ""
            ' Shared variant that needs no loaded object and builds its own database handle from
            ' the connection string.
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim cmdActivar As DbCommand = db.GetSqlStringCommand("act_gui_detalleBloqueHome")
            cmdActivar.CommandType = CommandType.StoredProcedure
            ' The id arrives as a string and is converted with CInt before the Try block. A
            ' non-numeric value therefore raises an exception to the caller instead of returning
            ' an error string.
            db.AddInParameter(cmdActivar, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other value, such as "1", "", or
            ' "false", is sent as active True.
            db.AddInParameter(cmdActivar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmdActivar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    intResultado = db.ExecuteNonQuery(cmdActivar, p_trn)
                Else
                    intResultado = db.ExecuteNonQuery(cmdActivar)
                End If
            Catch ex As Exception
                ' Returned errors carry only the method name prefix, not the class name.
                strResultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return strResultado
        End Function

        ''' <summary>
        ''' Obtiene todos los gui_detalleBloqueHome.
        ''' </summary>
        ''' <param name="p_str_filtro">Filtro que se aplica en la carga.</param>
        ''' <param name="p_str_orden">Ordenamiento que se aplica en la carga.</param>
        ''' <param name="p_str_campos">Campos a retornar.</param>
        ''' <param name="p_str_eid">EID de la entidad en la cual se están trabajando los gui_detalleBloqueHome.</param>
        ''' <returns>Retorna un datatable con el resultado del query.</returns>
        Public Overloads Shared Function f_dttgui_detalleBloqueHomes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dtsListado As New DataSet()
            Dim cmdListado As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' An empty eid selects the procedure without the _m suffix and sends no @p_eid. Any
            ' other eid selects the _m procedure scoped by that value.
            If p_str_eid = "" Then
                cmdListado = db.GetSqlStringCommand("sel_gui_detalleBloqueHomes")
            Else
                cmdListado = db.GetSqlStringCommand("sel_gui_detalleBloqueHomes_m")
                db.AddInParameter(cmdListado, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdListado.CommandType = CommandType.StoredProcedure
            ' Filter, ordering and column list are added only when non-empty, so an empty argument
            ' leaves the procedure's own default for that parameter in effect.
            If p_str_filtro <> "" Then
                db.AddInParameter(cmdListado, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmdListado, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmdListado, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dtsListado = db.ExecuteDataSet(cmdListado)
                ' The first result table is renamed to the class name and returned. If the
                ' procedure returns no table, the index fails and surfaces through the wrapped
                ' exception below.
                dtsListado.Tables(0).TableName = "gui_detalleBloqueHome"
                Return dtsListado.Tables(0)
            Catch ex As Exception
                ' Failures are rethrown with the method name prefixed to the message, so callers
                ' must handle an exception rather than check a string.
                Throw New Exception("f_dttgui_detalleBloqueHomes : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Obtiene un listado de gui_detalleBloqueHomes
        ''' </summary>
        ''' <param name="p_str_eid">ID de la entidad a listar</param>
        ''' <returns>retorna un DataTable con el resultado del query</returns>
        Public Overloads Shared Function f_dttListagui_detalleBloqueHomes(ByVal p_str_eid As String) As DataTable
            Dim dtsListado As New DataSet()
            Dim cmdListado As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' Same eid rule as the filtered listing: an empty eid uses the procedure without _m,
            ' and any other value passes @p_eid to the _m procedure.
            If p_str_eid = "" Then
                cmdListado = db.GetSqlStringCommand("lis_gui_detalleBloqueHomes")
            Else
                cmdListado = db.GetSqlStringCommand("lis_gui_detalleBloqueHomes_m")
                db.AddInParameter(cmdListado, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdListado.CommandType = CommandType.StoredProcedure
            Try
                dtsListado = db.ExecuteDataSet(cmdListado)
                dtsListado.Tables(0).TableName = "gui_detalleBloqueHome"
                Return dtsListado.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagui_detalleBloqueHomes : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Looks up the auxiliary bloqueHome text for the current a_int_id and stores it in
        ''' a_str_bloqueHome_aux. It uses m_db without rebuilding it, so the object must have been
        ''' constructed rather than deserialized.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dtsAux As New DataSet()
            Dim cmdActualizar As DbCommand
            cmdActualizar = m_db.GetSqlStringCommand("reg_gui_detalleBloqueHome_aux")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                dtsAux = m_db.ExecuteDataSet(cmdActualizar)
                ' The field is set only when the procedure returns exactly one table with exactly
                ' one row. Zero rows, several rows or several tables leave the previous value
                ' unchanged.
                If dtsAux.Tables.Count = 1 AndAlso dtsAux.Tables(0).Rows.Count = 1 Then
                    a_str_bloqueHome_aux = dtsAux.Tables(0).Rows(0).Item("bloqueHome")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs ins_gui_detalleBloqueHome_aux with the five supplied text values and returns the
        ''' v_count value read from the first row of the last result table, converted to a string.
        ''' </summary>
        Public Function f_strActualizar_gui_detalleBloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_detalleBloqueHome As String, ByVal p_str_detalleBloqueHome_codigo As String, ByVal p_str_detalleBloqueHome_bloqueHome_bloqueHome As String, ByVal p_str_detalleBloqueHome_bloqueHome_bloqueHome_codigo As String) As String
            Dim dtsAux As New DataSet()
            Dim strResultado As String = ""
            Dim cmdActualizar As DbCommand
            cmdActualizar = m_db.GetSqlStringCommand("ins_gui_detalleBloqueHome_aux")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome", DbType.String, p_str_detalleBloqueHome)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_codigo", DbType.String, p_str_detalleBloqueHome_codigo)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_detalleBloqueHome_bloqueHome_bloqueHome)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_detalleBloqueHome_bloqueHome_bloqueHome_codigo)
            Try
                dtsAux = m_db.ExecuteDataSet(cmdActualizar)
                ' The count is taken from the last table because the procedure may return several
                ' result sets. An empty last table raises an error that is caught below.
                strResultado = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0).Item("v_count")
                dtsAux.Dispose()
            Catch ex As Exception
                ' On failure the exception message is returned in place of the count, so the
                ' caller has to tell a count from an error message by its content.
                strResultado = ex.Message
            End Try
            Return strResultado
        End Function

        ''' <summary>
        ''' Sends the same five values to the same procedure as the method above and returns v_count
        ''' the same way, or the exception message on failure.
        ''' </summary>
        Public Function f_strInsertar_gui_detalleBloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_detalleBloqueHome As String, ByVal p_str_detalleBloqueHome_codigo As String, ByVal p_str_detalleBloqueHome_bloqueHome_bloqueHome As String, ByVal p_str_detalleBloqueHome_bloqueHome_bloqueHome_codigo As String) As String
            Dim dtsAux As New DataSet()
            Dim strResultado As String = ""
            Dim cmdActualizar As DbCommand
            cmdActualizar = m_db.GetSqlStringCommand("ins_gui_detalleBloqueHome_aux")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome", DbType.String, p_str_detalleBloqueHome)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_codigo", DbType.String, p_str_detalleBloqueHome_codigo)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_detalleBloqueHome_bloqueHome_bloqueHome)
            m_db.AddInParameter(cmdActualizar, "@p_detalleBloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_detalleBloqueHome_bloqueHome_bloqueHome_codigo)
            Try
                dtsAux = m_db.ExecuteDataSet(cmdActualizar)
                ' Reads v_count from the first row of the last result table. The DataSet is
                ' disposed only when this succeeds.
                strResultado = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0).Item("v_count")
                dtsAux.Dispose()
            Catch ex As Exception
                strResultado = ex.Message
            End Try
            Return strResultado
        End Function

    End Class
End Namespace
