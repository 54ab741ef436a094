' Wraps one milestone row ("hito") of a project document behind SQL Server stored procedures,
' called through an Enterprise Library Database object. The public a_ fields hold the values
' callers read and edit. The private m_ fields keep a snapshot of what the loading constructor
' read, so f_strActualizar can send only the fields that differ from it. Instance write methods
' report failure as a returned message string, where an empty string means success. The loading
' constructor, f_str_enlazarAuxiliares and the shared list queries instead throw a new Exception
' that carries the original message.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos

    ''' <summary>
    ''' The class can be serialized, but m_db is excluded, so any method run on a deserialized copy
    ''' must rebuild the Database before use; the write and aux methods below do this.
    ''' </summary>
    <Serializable()>
    Public Class pro_hito

        ''' <summary>
        ''' Editable current values. Callers set these before f_strInsertar or f_strActualizar, and
        ''' the loading constructor fills them from the database.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_hito As String = ""
        Public a_str_hito_codigo As String = ""
        Public a_int_id_documento_proyecto As Integer = 0
        Public a_str_documento_proyecto_aux As String = ""
        ''' <summary>
        ''' The 1/1/1900 default is what f_strInsertar sends for a date the caller never set, since
        ''' every date parameter is always passed on insert.
        ''' </summary>
        Public a_dat_fecha_planeada As Date = #1/1/1900#
        Public a_dat_fecha_proyectada As Date = #1/1/1900#
        Public a_dat_fecha_real As Date = #1/1/1900#
        Public a_str_Descripcion As String = ""
        Public a_bol_Completado As Boolean = False

        ''' <summary>
        ''' Snapshot of the values as loaded. f_strActualizar compares each a_ field against its m_
        ''' twin. Nothing in this class refreshes the snapshot after an update, so calling
        ''' f_strActualizar twice resends the same changed fields.
        ''' </summary>
        Dim m_int_id As Integer = 0
        Dim m_bol_active As Boolean = True
        Dim m_str_hito As String = ""
        Dim m_str_hito_codigo As String = ""
        Dim m_int_id_documento_proyecto As Integer = 0
        Dim m_str_documento_proyecto_aux As String = ""
        Dim m_dat_fecha_planeada As Date = #1/1/1900#
        Dim m_dat_fecha_proyectada As Date = #1/1/1900#
        Dim m_dat_fecha_real As Date = #1/1/1900#
        Dim m_str_Descripcion As String = ""
        Dim m_bol_Completado As Boolean = False
        ''' <summary>
        ''' uid and eid have no public setter. Only the loading constructor or f_strInsertar fills
        ''' them, and callers read them through f_str_getUid and f_str_getEid.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""

        ''' <summary>
        ''' User id passed to every constructor and sent as the modifier, and on insert also as the
        ''' creator, in all instance write calls.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so a deserialized copy has m_db = Nothing. f_strInsertar, f_strActualizar,
        ''' f_strActivar and the aux methods create it again when it is missing.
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
        ''' Builds an empty record with all defaults and no database read. It is meant for filling
        ''' the a_ fields and then calling f_strInsertar.
        ''' </summary>
        Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one record through reg_pro_hito by id, copying each non-null column into both the
        ''' a_ field and its m_ snapshot.
        ''' </summary>
        Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim r_dtr_datos As SqlDataReader = Nothing
            Dim com_select As DbCommand = m_db.GetSqlStringCommand("reg_pro_hito")
            com_select.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_select, "@p_id", DbType.Int32, p_id)

            Try
                r_dtr_datos = m_db.ExecuteReader(com_select)

                ' When no row matches p_id, nothing is copied and no error is raised, so a_int_id
                ' stays 0. Callers can test that to detect a missing record.
                If r_dtr_datos.Read Then
                    ' A null column is detected by its runtime type name. It leaves the field at
                    ' its declared default instead of failing the implicit conversion.
                    If r_dtr_datos.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = r_dtr_datos.Item("id")
                        m_int_id = a_int_id
                    End If
                    If r_dtr_datos.Item("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = r_dtr_datos.Item("uid")
                    End If
                    If r_dtr_datos.Item("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = r_dtr_datos.Item("eid")
                    End If
                    If r_dtr_datos.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = r_dtr_datos.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If r_dtr_datos.Item("hito").GetType().ToString <> "System.DBNull" Then
                        a_str_hito = r_dtr_datos.Item("hito")
                        m_str_hito = a_str_hito
                    End If
                    If r_dtr_datos.Item("hito_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_hito_codigo = r_dtr_datos.Item("hito_codigo")
                        m_str_hito_codigo = a_str_hito_codigo
                    End If
                    ' The column is read under this exact name with a dot, which differs from the
                    ' @p_id_documento_proyecto parameter name used by the write procedures.
                    If r_dtr_datos.Item("id_documento.proyecto").GetType().ToString <> "System.DBNull" Then
                        a_int_id_documento_proyecto = r_dtr_datos.Item("id_documento.proyecto")
                        m_int_id_documento_proyecto = a_int_id_documento_proyecto
                    End If
                    If r_dtr_datos.Item("fecha_planeada").GetType().ToString <> "System.DBNull" Then
                        a_dat_fecha_planeada = r_dtr_datos.Item("fecha_planeada")
                        m_dat_fecha_planeada = a_dat_fecha_planeada
                    End If
                    If r_dtr_datos.Item("fecha_proyectada").GetType().ToString <> "System.DBNull" Then
                        a_dat_fecha_proyectada = r_dtr_datos.Item("fecha_proyectada")
                        m_dat_fecha_proyectada = a_dat_fecha_proyectada
                    End If
                    If r_dtr_datos.Item("fecha_real").GetType().ToString <> "System.DBNull" Then
                        a_dat_fecha_real = r_dtr_datos.Item("fecha_real")
                        m_dat_fecha_real = a_dat_fecha_real
                    End If
                    If r_dtr_datos.Item("Descripcion").GetType().ToString <> "System.DBNull" Then
                        a_str_Descripcion = r_dtr_datos.Item("Descripcion")
                        m_str_Descripcion = a_str_Descripcion
                    End If
                    If r_dtr_datos.Item("Completado").GetType().ToString <> "System.DBNull" Then
                        a_bol_Completado = r_dtr_datos.Item("Completado")
                        m_bol_Completado = a_bol_Completado
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed here before rethrowing, and the Finally block checks
                ' IsClosed again, so the reader is never closed twice.
                If Not r_dtr_datos Is Nothing Then
                    If Not r_dtr_datos.IsClosed Then
                        r_dtr_datos.Close()
                    End If
                End If
                ' Only the message is carried into the new exception, prefixed with the class
                ' name.
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If Not r_dtr_datos Is Nothing Then
                    If Not r_dtr_datos.IsClosed Then
                        r_dtr_datos.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Updates the loaded record through upd_pro_hito. It returns an empty string on success or
        ''' the exception message on failure, and uses p_trn when one is given.
        ''' </summary>
        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
            Dim f_int_regAfec As Integer
            Dim f_str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim com_update As DbCommand = m_db.GetSqlStringCommand("upd_pro_hito")
            com_update.CommandType = CommandType.StoredProcedure
            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_update, "@p_id", DbType.Int32, a_int_id)
            ' Each field is added only when it differs from the snapshot. For example, after
            ' loading hito "A" and setting a_str_hito = "B", the command carries only @p_id,
            ' @p_hito and @p_id_usuario_Modifico.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(com_update, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_hito <> m_str_hito Then
                m_db.AddInParameter(com_update, "@p_hito", DbType.String, a_str_hito)
            End If
            If a_str_hito_codigo <> m_str_hito_codigo Then
                m_db.AddInParameter(com_update, "@p_hito_codigo", DbType.String, a_str_hito_codigo)
            End If
            If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then
                m_db.AddInParameter(com_update, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
            End If
            If a_dat_fecha_planeada <> m_dat_fecha_planeada Then
                m_db.AddInParameter(com_update, "@p_fecha_planeada", DbType.DateTime, a_dat_fecha_planeada)
            End If
            If a_dat_fecha_proyectada <> m_dat_fecha_proyectada Then
                m_db.AddInParameter(com_update, "@p_fecha_proyectada", DbType.DateTime, a_dat_fecha_proyectada)
            End If
            If a_dat_fecha_real <> m_dat_fecha_real Then
                m_db.AddInParameter(com_update, "@p_fecha_real", DbType.DateTime, a_dat_fecha_real)
            End If
            If a_str_Descripcion <> m_str_Descripcion Then
                m_db.AddInParameter(com_update, "@p_Descripcion", DbType.String, a_str_Descripcion)
            End If
            If a_bol_Completado <> m_bol_Completado Then
                m_db.AddInParameter(com_update, "@p_Completado", DbType.Boolean, a_bol_Completado)
            End If

            ' The modifier id is always sent, even when no data field changed.
            m_db.AddInParameter(com_update, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try

                ' With a transaction, the command joins it and its connection. Without one,
                ' Enterprise Library opens and closes its own connection.
                If p_trn IsNot Nothing Then
                    f_int_regAfec = m_db.ExecuteNonQuery(com_update, p_trn)
                Else
                    f_int_regAfec = m_db.ExecuteNonQuery(com_update)
                End If
            Catch ex As Exception

                'OCURRIO UN EXCEPTION
                f_str_resultado = ex.Message
            End Try

            ' f_int_regAfec is never inspected, so an update that matches zero rows still returns
            ' an empty string.
            Return f_str_resultado

        End Function

        ''' <summary>
        ''' Inserts a new record through ins_pro_hito and stores the id returned by the procedure in
        ''' a_int_id. It returns an empty string on success, or a message when no row comes back or
        ''' an exception occurs.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim r_dtr_datos As SqlDataReader = Nothing
            Dim com_insert As DbCommand = m_db.GetSqlStringCommand("ins_pro_hito")
            Dim f_str_resultado As String = ""
            ' uid and eid are stored on the object before the call, so they stay set even if the
            ' insert then fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            com_insert.CommandType = CommandType.StoredProcedure

            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_insert, "@p_uid", DbType.String, m_str_uid)
            ' Every data field is sent regardless of whether it was set. active is not sent, so
            ' its value is left to the procedure.
            m_db.AddInParameter(com_insert, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(com_insert, "@p_hito", DbType.String, a_str_hito)
            m_db.AddInParameter(com_insert, "@p_hito_codigo", DbType.String, a_str_hito_codigo)
            m_db.AddInParameter(com_insert, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
            m_db.AddInParameter(com_insert, "@p_fecha_planeada", DbType.DateTime, a_dat_fecha_planeada)
            m_db.AddInParameter(com_insert, "@p_fecha_proyectada", DbType.DateTime, a_dat_fecha_proyectada)
            m_db.AddInParameter(com_insert, "@p_fecha_real", DbType.DateTime, a_dat_fecha_real)
            m_db.AddInParameter(com_insert, "@p_Descripcion", DbType.String, a_str_Descripcion)
            m_db.AddInParameter(com_insert, "@p_Completado", DbType.Boolean, a_bol_Completado)

            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(com_insert, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(com_insert, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try

                If p_trn IsNot Nothing Then
                    r_dtr_datos = m_db.ExecuteReader(com_insert, p_trn)
                Else
                    r_dtr_datos = m_db.ExecuteReader(com_insert)
                End If
                ' The new id is read from column "id" of the first returned row. m_int_id and the
                ' other snapshot fields are not updated here.
                If r_dtr_datos.Read Then
                    a_int_id = r_dtr_datos.Item("id")
                Else
                    ' An empty result set without an exception is still treated as a failed insert
                    ' and reported by message.
                    f_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                'OCURRIO UN EXCEPTION
                f_str_resultado = ex.Message
            Finally
                If Not r_dtr_datos Is Nothing Then
                    If Not r_dtr_datos.IsClosed Then
                        r_dtr_datos.Close()
                    End If
                End If
            End Try

            Return f_str_resultado

        End Function

        ''' <summary>
        ''' Writes only the active flag through act_pro_hito. Unlike f_strActualizar, it always
        ''' sends a_bol_active without comparing it to the snapshot, and error messages are prefixed
        ''' with the class and method name.
        ''' </summary>
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
            Dim f_int_regAfec As Integer
            Dim f_str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim com_update As DbCommand = m_db.GetSqlStringCommand("act_pro_hito")
            com_update.CommandType = CommandType.StoredProcedure
            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_update, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(com_update, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(com_update, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try

                If p_trn IsNot Nothing Then
                    f_int_regAfec = m_db.ExecuteNonQuery(com_update, p_trn)
                Else
                    f_int_regAfec = m_db.ExecuteNonQuery(com_update)
                End If
            Catch ex As Exception

                'OCURRIO UN EXCEPTION
                f_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try

            Return f_str_resultado

        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers that only hold an id and a flag as strings. It
        ''' builds its own Database on every call, and p_trn may be Nothing to run outside a
        ''' transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer,
                                              p_trn As DbTransaction) As String
            Dim f_int_regAfec As Integer
            Dim f_str_resultado As String = ""

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim com_update As DbCommand = db.GetSqlStringCommand("act_pro_hito")
            com_update.CommandType = CommandType.StoredProcedure

            'PARAMETROS DE ENTRADA
            db.AddInParameter(com_update, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" deactivates; any other value, including "" or "false",
            ' activates. Both this IIf and the CInt of p_int_id above run outside the Try, so a
            ' non-numeric id throws instead of being returned as a message.
            db.AddInParameter(com_update, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(com_update, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try

                If p_trn IsNot Nothing Then
                    f_int_regAfec = db.ExecuteNonQuery(com_update, p_trn)
                Else
                    f_int_regAfec = db.ExecuteNonQuery(com_update)
                End If
            Catch ex As Exception

                'OCURRIO UN EXCEPTION
                f_str_resultado = " - f_strActivarXID : " & ex.Message
            End Try

            Return f_str_resultado

        End Function

        Public Shared Function f_dttpro_hitos(p_str_filtro As String, p_str_orden As String, p_str_campos As String,
                                              p_str_eid As String) As DataTable

            Dim f_dts_datos As New DataSet
            Dim com_select As DbCommand

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                com_select = db.GetSqlStringCommand("sel_pro_hitos")
            Else
                com_select = db.GetSqlStringCommand("sel_pro_hitos_m")
                db.AddInParameter(com_select, "@p_eid", DbType.String, p_str_eid)
            End If

            com_select.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                db.AddInParameter(com_select, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(com_select, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(com_select, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                f_dts_datos = db.ExecuteDataSet(com_select)
                ' Only the first result table is returned, renamed "pro_hito" so callers can find
                ' it by name.
                f_dts_datos.Tables(0).TableName = "pro_hito"
                Return f_dts_datos.Tables(0)
            Catch ex As Exception
                ' Errors are rethrown with the method name and message only, unlike the instance
                ' write methods, which return them as strings.
                Throw New Exception("f_dttpro_hitos : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same procedure choice on p_str_eid as f_dttpro_hitos, but it uses the lis_ procedures
        ''' and has no filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListapro_hitos(p_str_eid As String) As DataTable

            Dim f_dts_datos As New DataSet
            Dim com_select As DbCommand

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                com_select = db.GetSqlStringCommand("lis_pro_hitos")
            Else
                com_select = db.GetSqlStringCommand("lis_pro_hitos_m")
                db.AddInParameter(com_select, "@p_eid", DbType.String, p_str_eid)
            End If

            com_select.CommandType = CommandType.StoredProcedure


            Try
                f_dts_datos = db.ExecuteDataSet(com_select)
                f_dts_datos.Tables(0).TableName = "pro_hito"
                Return f_dts_datos.Tables(0)

            Catch ex As Exception
                Throw New Exception(" - f_dttListapro_hitos : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Fills a_str_documento_proyecto_aux with a display value for the linked project document.
        ''' It uses a_int_id, so it must run after the record is loaded or inserted.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim f_dts_datos As New DataSet
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim com_select As DbCommand = m_db.GetSqlStringCommand("reg_pro_hito_aux")
            com_select.CommandType = CommandType.StoredProcedure

            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_select, "@p_id", DbType.Int32, a_int_id)

            Try

                f_dts_datos = m_db.ExecuteDataSet(com_select)

                ' The value is copied only when exactly one table with exactly one row comes back;
                ' any other shape leaves the field as it was, with no error.
                If f_dts_datos.Tables.Count = 1 AndAlso f_dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_documento_proyecto_aux = f_dts_datos.Tables(0).Rows(0).Item("documento_proyecto")
                End If

            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Calls ins_pro_hito_aux with a uid, hito and code passed in rather than taken from the
        ''' object's fields. It returns the v_count value as a string, or the exception text on
        ''' failure, so callers cannot tell the two apart by type.
        ''' </summary>
        Public Function f_strActualizar_pro_hito_aux(p_str_uid As String, p_str_hito As String,
                                                    p_str_hito_codigo As String) As String

            Dim f_dts_datos As New DataSet
            Dim f_str_v_count As String = ""

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim com_insert As DbCommand = m_db.GetSqlStringCommand("ins_pro_hito_aux")

            com_insert.CommandType = CommandType.StoredProcedure

            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_insert, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(com_insert, "@p_hito", DbType.String, p_str_hito)
            m_db.AddInParameter(com_insert, "@p_hito_codigo", DbType.String, p_str_hito_codigo)

            Try

                f_dts_datos = m_db.ExecuteDataSet(com_insert)

                ' v_count is read from the first row of the last result table. If that table has
                ' no rows, the index error is caught and its message is returned in place of the
                ' count.
                f_str_v_count = f_dts_datos.Tables(f_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path.
                f_dts_datos.Dispose()

            Catch ex As Exception

                f_str_v_count = ex.Message
            End Try

            Return f_str_v_count

        End Function

        ''' <summary>
        ''' Runs the same procedure with the same parameters and the same result handling as
        ''' f_strActualizar_pro_hito_aux; the two methods differ only in name.
        ''' </summary>
        Public Function f_strInsertar_pro_hito_aux(p_str_uid As String, p_str_hito As String,
                                                   p_str_hito_codigo As String) As String

            Dim f_dts_datos As New DataSet
            Dim f_str_v_count As String = ""

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim com_insert As DbCommand = m_db.GetSqlStringCommand("ins_pro_hito_aux")

            com_insert.CommandType = CommandType.StoredProcedure

            'PARAMETROS DE ENTRADA
            m_db.AddInParameter(com_insert, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(com_insert, "@p_hito", DbType.String, p_str_hito)
            m_db.AddInParameter(com_insert, "@p_hito_codigo", DbType.String, p_str_hito_codigo)

            Try

                f_dts_datos = m_db.ExecuteDataSet(com_insert)

                ' As above, the count comes from the last table's first row, and a missing row
                ' yields an error message instead.
                f_str_v_count = f_dts_datos.Tables(f_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                f_dts_datos.Dispose()

            Catch ex As Exception

                f_str_v_count = ex.Message
            End Try

            Return f_str_v_count

        End Function

    End Class

End Namespace
