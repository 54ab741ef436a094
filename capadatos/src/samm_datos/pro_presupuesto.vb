' Maps one budget row to an object and runs its stored procedures through the Enterprise Library
' Database abstraction. The id constructor loads a row, instance methods insert, update, toggle
' the active flag or fill a display value, and shared methods list rows into DataTables or toggle
' a row by id without an instance. Each editable value is kept twice: a public a_ field the caller
' changes and a private m_ copy of the value as loaded, and the update sends only fields whose
' copies differ. Write methods return an error message, empty on success, while loading and query
' methods throw a wrapped exception.
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Marked serializable so instances can be stored, for example in session state; every field
    ''' except the database handle travels with the instance.
    ''' </summary>
    <Serializable()>
    Public Class pro_presupuesto

        'Atributos publicos
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Public a_ fields are the values callers read and edit; an update compares each one with
        ''' its private m_ twin to decide what to send.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_presupuesto As String = ""
        Public a_str_presupuesto_codigo As String = ""
        Public a_int_presupuestoAsignado As Integer = 0
        Public a_dbl_porcentajeProyectoTotal As Double = 0
        Public a_int_id_documento_proyecto As Integer = 0
        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares, never by the loading constructor, and never
        ''' written back by insert or update.
        ''' </summary>
        Public a_str_documento_proyecto_aux As String = ""

        'Propiedades
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' Private m_ copies hold the values as last loaded by the id constructor; they act as the
        ''' baseline for change detection in f_strActualizar, and nothing else writes them.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_presupuesto As String = ""
        Private m_str_presupuesto_codigo As String = ""
        Private m_int_presupuestoAsignado As Integer = 0
        Private m_dbl_porcentajeProyectoTotal As Double = 0
        Private m_int_id_documento_proyecto As Integer = 0
        Private m_str_documento_proyecto_aux As String = ""

        ''' <summary>
        ''' uid and eid are set either from the loaded row or from the arguments of f_strInsertar;
        ''' eid is also the scope value that the listing methods accept.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Id of the acting user, fixed at construction and sent as creator and modifier on insert
        ''' and as modifier on update and activation.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Not serialized, so it is Nothing after deserialization. The instance methods recreate it
        ''' when it is missing.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        'Getter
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
        ''' Constructor vacio para crear instancia
        ''' </summary>
        Sub New(p_int_idUsuarioModifico As Integer)
            ' Builds the handle now, although the write methods also rebuild it if it is missing
            ' after deserialization.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Constructor, crea una instancia de acuerdo a un ID
        ''' </summary>
        ''' <param name="p_int_idUsuarioModifico">Id de usuario que utiliza los metodos</param>
        Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim drdResultado As SqlClient.SqlDataReader = Nothing
            Dim dbcComando As Common.DbCommand

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' Loads a single row by id through the reg_pro_presupuesto procedure; if no row comes
            ' back, every field keeps its default, so a_int_id stays 0.
            dbcComando = m_db.GetSqlStringCommand("reg_pro_presupuesto")
            dbcComando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)

            'Ejecucion del comando
            Try
                drdResultado = m_db.ExecuteReader(dbcComando)
                If drdResultado.Read Then
                    'Id
                    If drdResultado.Item("id").GetType.ToString <> "System.DBNull" Then
                        ' Assigning to the a_ field first and then copying it to m_ makes both
                        ' equal, so a fresh load has no pending changes for f_strActualizar.
                        a_int_id = drdResultado.Item("id")
                        m_int_id = a_int_id
                    End If

                    'UId
                    If drdResultado.Item("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = drdResultado.Item("uid")
                    End If

                    'Eid
                    If drdResultado.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = drdResultado.Item("eid")
                    End If

                    'Active
                    If drdResultado.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = drdResultado.Item("active")
                        m_bol_active = a_bol_active
                    End If

                    'presupuesto
                    If drdResultado.Item("presupuesto").GetType.ToString <> "System.DBNull" Then
                        a_str_presupuesto = drdResultado.Item("presupuesto")
                        m_str_presupuesto = a_str_presupuesto
                    End If

                    'presupuesto_codigo
                    If drdResultado.Item("presupuesto_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_presupuesto_codigo = drdResultado.Item("presupuesto_codigo")
                        m_str_presupuesto_codigo = a_str_presupuesto_codigo
                    End If

                    'presupuestoAsignado
                    If drdResultado.Item("presupuestoAsignado").GetType.ToString <> "System.DBNull" Then
                        a_int_presupuestoAsignado = drdResultado.Item("presupuestoAsignado")
                        m_int_presupuestoAsignado = a_int_presupuestoAsignado
                    End If

                    'porcentajeProyectoTotal
                    If drdResultado.Item("porcentajeProyectoTotal").GetType.ToString <> "System.DBNull" Then
                        a_dbl_porcentajeProyectoTotal = drdResultado.Item("porcentajeProyectoTotal")
                        m_dbl_porcentajeProyectoTotal = a_dbl_porcentajeProyectoTotal
                    End If

                    'id_documento.proyecto
                    If drdResultado.Item("id_documento.proyecto").GetType.ToString <> "System.DBNull" Then
                        a_int_id_documento_proyecto = drdResultado.Item("id_documento.proyecto")
                        m_int_id_documento_proyecto = a_int_id_documento_proyecto
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here before rethrowing; the Finally block checks IsClosed,
                ' so it does not close it a second time.
                If Not drdResultado Is Nothing Then
                    If Not drdResultado.IsClosed Then
                        drdResultado.Close()
                    End If
                End If
                ' Loading errors are thrown, not returned, with the class name and "- New"
                ' prefixed to the original message.
                Throw New Exception(Me.GetType.Name + "- New" + "   : " + ex.Message)
            Finally
                If Not drdResultado Is Nothing Then
                    If Not drdResultado.IsClosed Then
                        drdResultado.Close()
                    End If
                End If
            End Try
        End Sub

        'Funciones y procedimientos
        Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
            Dim dbcComando As Common.DbCommand
            Dim intFilasAfectadas As Integer
            Dim strMensajeError As String = ""


            ' Recreates the handle when the instance was deserialized, since m_db is not
            ' serialized.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            dbcComando = m_db.GetSqlStringCommand("upd_pro_presupuesto")
            dbcComando.CommandType = CommandType.StoredProcedure

            ' The id is always sent; on an instance that was never loaded or inserted it is 0.
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

            If Not a_bol_active = m_bol_active Then
                m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_presupuesto <> m_str_presupuesto Then
                m_db.AddInParameter(dbcComando, "@p_presupuesto", DbType.String, a_str_presupuesto)
            End If
            If a_str_presupuesto_codigo <> m_str_presupuesto_codigo Then
                m_db.AddInParameter(dbcComando, "@p_presupuesto_codigo", DbType.String, a_str_presupuesto_codigo)
            End If
            If Not a_int_presupuestoAsignado = m_int_presupuestoAsignado Then
                m_db.AddInParameter(dbcComando, "@p_presupuestoAsignado", DbType.Int32, a_int_presupuestoAsignado)
            End If
            ' Exact Double comparison: any difference, however small, counts as a change and sends
            ' the parameter.
            If Not a_dbl_porcentajeProyectoTotal = m_dbl_porcentajeProyectoTotal Then
                m_db.AddInParameter(dbcComando, "@p_porcentajeProyectoTotal", DbType.Double, a_dbl_porcentajeProyectoTotal)
            End If
            If Not a_int_id_documento_proyecto = m_int_id_documento_proyecto Then
                m_db.AddInParameter(dbcComando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
            End If

            m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecucion del comando de actualización
            Try
                ' With a transaction the command joins it and the caller decides commit or
                ' rollback; without one it runs on its own connection.
                If Not p_trn Is Nothing Then
                    intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando)
                End If
            Catch ex As Exception
                strMensajeError = ex.Message
            End Try

            Return strMensajeError
        End Function

        ''' <summary>
        ''' Inserta un registro de presupuesto en la base de datos
        ''' </summary>
        ''' <param name="p_trn">Transacci&oacute;n dentro de la cual se insertar&aacute; el registro</param>
        ''' <returns>Cadena de mensajes de error en la inserci&oacute;n del registro, si retorna vac&iacute;o no hubo error</returns>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String
            Dim dbcComando As Common.DbCommand
            Dim drdResultado As SqlClient.SqlDataReader = Nothing
            Dim strMensajeError As String = ""

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            dbcComando = m_db.GetSqlStringCommand("ins_pro_presupuesto")
            ' The given uid and eid are kept on the instance before the call, so they remain set
            ' even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbcComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)

            m_db.AddInParameter(dbcComando, "@p_presupuesto", DbType.String, a_str_presupuesto)
            m_db.AddInParameter(dbcComando, "@p_presupuesto_codigo", DbType.String, a_str_presupuesto_codigo)
            m_db.AddInParameter(dbcComando, "@p_presupuestoAsignado", DbType.Int32, a_int_presupuestoAsignado)
            m_db.AddInParameter(dbcComando, "@p_porcentajeProyectoTotal", DbType.Double, a_dbl_porcentajeProyectoTotal)
            m_db.AddInParameter(dbcComando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)

            ' The same acting user is recorded as both creator and modifier of the new row.
            m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecucion del comando de inserción
            Try
                If Not p_trn Is Nothing Then
                    drdResultado = m_db.ExecuteReader(dbcComando, p_trn)
                Else
                    drdResultado = m_db.ExecuteReader(dbcComando)
                End If
                ' No row returned is treated as a failed insert and reported with a message,
                ' because no new id is available.
                If drdResultado.Read Then
                    ' Only a_int_id changes; the m_ baseline stays at its defaults, so a later
                    ' f_strActualizar on this instance treats every non-default field as changed.
                    a_int_id = drdResultado("id")
                Else
                    strMensajeError = "No se insertó el registro"
                End If
            Catch ex As Exception
                strMensajeError = ex.Message
            Finally
                If Not drdResultado Is Nothing Then
                    If Not drdResultado.IsClosed Then
                        drdResultado.Close()
                    End If
                End If
            End Try

            Return strMensajeError
        End Function

        ''' <summary>
        ''' Activa o desactiva un registro en la base de datos
        ''' </summary>
        ''' <param name="p_trn">Transacci&oacute;n dentro de la cual se actualizar&aacute; el registro</param>
        ''' <returns>Cadena de mensajes de error en la actualizaci&oacute;n del registro, si retorna vac&iacute;o la actualizaci&oacute;n fue correcta</returns>
        Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
            Dim dbcComando As Common.DbCommand
            Dim intFilasAfectadas As Integer
            Dim strMensajeError As String = ""


            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            dbcComando = m_db.GetSqlStringCommand("act_pro_presupuesto")
            dbcComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)

            m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecucion del comando de actualización
            Try
                If Not p_trn Is Nothing Then
                    intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando)
                End If
            Catch ex As Exception
                ' The returned message carries the class name and method name before the original
                ' error text.
                strMensajeError = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try

            Return strMensajeError
        End Function

        ''' <summary>
        ''' Shared variant of f_strActivar for callers holding only string values, such as values
        ''' taken from a web request, using a new database handle for each call.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
            Dim bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbcComando As Common.DbCommand
            Dim intFilasAfectadas As Integer
            Dim strMensajeError As String = ""

            dbcComando = bd.GetSqlStringCommand("act_pro_presupuesto")
            dbcComando.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try block, so a non-numeric id raises an exception to the
            ' caller instead of being returned as a message.
            bd.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" deactivates; any other value, including "1", "" or
            ' "false", activates the row.
            bd.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

            bd.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            'Ejecucion del comando de actualización
            Try
                ' ByVal p_trn has no default here, so callers must pass Nothing explicitly to run
                ' outside a transaction.
                If Not p_trn Is Nothing Then
                    intFilasAfectadas = bd.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intFilasAfectadas = bd.ExecuteNonQuery(dbcComando)
                End If
            Catch ex As Exception
                strMensajeError = " - f_strActivarXID : " + ex.Message
            End Try

            Return strMensajeError
        End Function

        ''' <summary>
        ''' Lists rows as a DataTable; an empty eid selects the unscoped procedure, any other eid
        ''' selects the _m procedure scoped by that eid.
        ''' </summary>
        Public Shared Function f_dttpro_presupuestos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim dstConsulta As New DataSet
            Dim dbcComando As Common.DbCommand
            Dim bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                dbcComando = bd.GetSqlStringCommand("sel_pro_presupuestos")
            Else
                dbcComando = bd.GetSqlStringCommand("sel_pro_presupuestos_m")
                bd.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
            End If

            'Agrega los parametros que utiliza el procedimiento y asigna el valor
            dbcComando.CommandType = CommandType.StoredProcedure
            ' Filter, order and field list are passed as text only when not empty, so the
            ' procedure applies its own defaults for any omitted value.
            If p_str_filtro <> "" Then
                bd.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                bd.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                bd.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
            End If

            'Ejecuta la operacion y retorna en DataTable
            Try
                dstConsulta = bd.ExecuteDataSet(dbcComando)
                ' The first table is renamed so callers and any later serialization see a stable
                ' table name.
                dstConsulta.Tables(0).TableName = "pro_presupuesto"
                Return dstConsulta.Tables(0)
            Catch ex As Exception
                ' Query errors are thrown with the method name prefixed, unlike the write methods,
                ' which return messages.
                Throw New Exception("f_dttpro_presupuestos : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same eid rule as f_dttpro_presupuestos, with no filter, order or field list, calling the
        ''' lis_ procedures.
        ''' </summary>
        Public Shared Function f_dttListapro_presupuestos(p_str_eid As String) As DataTable
            Dim dstConsulta As New DataSet
            Dim dbcComando As Common.DbCommand
            Dim bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                dbcComando = bd.GetSqlStringCommand("lis_pro_presupuestos")
            Else
                dbcComando = bd.GetSqlStringCommand("lis_pro_presupuestos_m")
                bd.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
            End If

            'Agrega los parametros que utiliza el procedimiento y asigna el valor
            dbcComando.CommandType = CommandType.StoredProcedure

            'Ejecuta la operacion y retorna en DataTable
            Try
                dstConsulta = bd.ExecuteDataSet(dbcComando)
                dstConsulta.Tables(0).TableName = "pro_presupuesto"
                Return dstConsulta.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListapro_presupuestos : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Loads the display text for the linked project document into
        ''' a_str_documento_proyecto_aux, using the current a_int_id, so it must run after a load or
        ''' insert.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim dstDatos As New DataSet
            Dim dbComando As Common.DbCommand

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            dbComando = m_db.GetSqlStringCommand("reg_pro_presupuesto_aux")
            dbComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)

            Try
                dstDatos = m_db.ExecuteDataSet(dbComando)
                ' The value is set only when exactly one table with exactly one row comes back;
                ' zero or several rows leave the previous value unchanged.
                If dstDatos.Tables.Count = 1 Then
                    If dstDatos.Tables(0).Rows.Count = 1 Then
                        ' The value is assigned without a DBNull check, so a null
                        ' documento_proyecto raises a conversion error, which is rethrown below.
                        a_str_documento_proyecto_aux = dstDatos.Tables(0).Rows(0)("documento_proyecto")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub

    End Class
End Namespace
