' Reads and writes rows that link a license to a parameter, each with a value and flags, through
' stored procedures called with the Enterprise Library Database object. An instance keeps two
' copies of every column: public a_ fields that callers edit and private m_ fields holding what
' the loading constructor read, so f_strActualizar can send only the columns that differ. Shared
' functions build their own Database from the connection string on every call and return
' DataTables or status text, while instance methods use the Database created in the constructor.
' The two bulk methods open one connection and transaction, deactivate every existing link for a
' license or parameter, then reactivate or insert one link per requested id, reusing this
' instance's fields as scratch state between calls.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Namespace capadatos.samm_datos
    <Serializable()> Public Class lic_licencia_parametro
        'Campos de la tabla lic_licencia_parametro
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_licencia_parametro As String = ""
        Public a_int_id_licencia As Integer = 0
        Public a_str_licencia_aux As String = ""
        Public a_int_id_parametro As Integer = 0
        Public a_str_parametro_aux As String = ""
        Public a_str_valor As String = ""
        Public a_bol_esParteSerial As Boolean = False
        ''' <summary>
        ''' Private m_ fields mirror the a_ fields as read by the loading constructor;
        ''' f_strActualizar compares each pair and sends a column only when they differ. With the
        ''' constructor that loads nothing they stay at the same defaults as the a_ fields, so only
        ''' edited columns count as changed.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_licencia_parametro As String = ""
        Private m_int_id_licencia As Integer = 0
        Private m_str_licencia_aux As String = ""
        Private m_int_id_parametro As Integer = 0
        Private m_str_parametro_aux As String = ""
        Private m_str_valor As String = ""
        Private m_bol_esParteSerial As Boolean = False

        ''' <summary>
        ''' uid and eid have no public copy; they are set by the loading constructor or by
        ''' f_strInsertar and exposed only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Identifier of the user recorded as modifier on update and activation, and as both
        ''' creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so a deserialized instance has no Database; f_strInsertar is the only
        ''' instance method that re-creates it when missing.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        Public Shared Function f_dtt_obtenerParametrosLicenciaXLicencia(ByVal p_str_licencia As String) As DataTable
            Dim v_dts_datos As New DataSet
            Dim cmd As DbCommand
            Dim db As Database
            db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            cmd = db.GetSqlStringCommand("_obtenerParametrosLicenciaXLicencia")
            cmd.CommandType = CommandType.StoredProcedure
            db.AddInParameter(cmd, "@p_licencia", DbType.String, p_str_licencia)
            Try
                v_dts_datos = db.ExecuteDataSet(cmd)
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}: {1}", "f_dtt_obtenerParametrosLicenciaXLicencia", ex.Message))
            End Try
        End Function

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
        ''' Creates an empty record bound to a new Database; all columns keep their defaults until
        ''' the caller sets them.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one record by id through reg_lic_licencia_parametro, so the instance starts with
        ''' a_ and m_ fields equal and f_strActualizar sees nothing changed.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim com As DbCommand
            Dim reader As SqlDataReader = Nothing
            com = m_db.GetSqlStringCommand("reg_lic_licencia_parametro")
            com.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(com, "@p_id", DbType.Int32, p_id)

            Try
                reader = m_db.ExecuteReader(com)
                ' Only the first row is read; if the procedure returns none, every field keeps its
                ' default and a_int_id stays 0 without any error.
                If reader.Read() Then

                    ' Each column is copied only when it is not DBNull, leaving the default in
                    ' place otherwise; the value goes into both the a_ and m_ fields so the pair
                    ' starts equal.
                    If reader("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = CInt(reader("id"))
                        Me.m_int_id = Me.a_int_id
                    End If
                    If reader("uid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_uid = CStr(reader("uid"))
                    End If
                    If reader("eid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_eid = CStr(reader("eid"))
                    End If
                    If reader("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = CBool(reader("active"))
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If reader("licencia_parametro").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_licencia_parametro = CStr(reader("licencia_parametro"))
                        Me.m_str_licencia_parametro = Me.a_str_licencia_parametro
                    End If
                    If reader("id_licencia").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_licencia = CInt(reader("id_licencia"))
                        Me.m_int_id_licencia = Me.a_int_id_licencia
                    End If
                    If reader("id_parametro").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_parametro = CInt(reader("id_parametro"))
                        Me.m_int_id_parametro = Me.a_int_id_parametro
                    End If
                    If reader("valor").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_valor = CStr(reader("valor"))
                        Me.m_str_valor = Me.a_str_valor
                    End If
                    If reader("esParteSerial").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_esParteSerial = CBool(reader("esParteSerial"))
                        Me.m_bol_esParteSerial = Me.a_bol_esParteSerial
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed before the wrapped exception is thrown; the Finally block
                ' checks IsClosed again so its second attempt does nothing. The new message
                ' carries the class name and the original message only.
                If Not reader Is Nothing Then
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End If
                Throw New Exception(Me.[GetType]().Name + "- New   : " + ex.Message)
            Finally
                If Not reader Is Nothing Then
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            Dim v_int_res As Integer
            Dim v_str_res As String = ""
            Dim cmd As DbCommand
            cmd = m_db.GetSqlStringCommand("upd_lic_licencia_parametro")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            ' For example, loading a row with valor "A", setting a_str_valor to "B" and calling
            ' this sends only @p_id, @p_valor and the user; untouched fields are omitted.
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Me.a_str_licencia_parametro <> Me.m_str_licencia_parametro Then
                m_db.AddInParameter(cmd, "@p_licencia_parametro", DbType.String, Me.a_str_licencia_parametro)
            End If
            If Me.a_int_id_licencia <> Me.m_int_id_licencia Then
                m_db.AddInParameter(cmd, "@p_id_licencia", DbType.Int32, Me.a_int_id_licencia)
            End If
            If Me.a_int_id_parametro <> Me.m_int_id_parametro Then
                m_db.AddInParameter(cmd, "@p_id_parametro", DbType.Int32, Me.a_int_id_parametro)
            End If
            If Me.a_str_valor <> Me.m_str_valor Then
                m_db.AddInParameter(cmd, "@p_valor", DbType.String, Me.a_str_valor)
            End If
            If Me.a_bol_esParteSerial <> Me.m_bol_esParteSerial Then
                m_db.AddInParameter(cmd, "@p_esParteSerial", DbType.Boolean, Me.a_bol_esParteSerial)
            End If
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction the command runs on that transaction's connection, which lets
                ' the bulk methods group several calls; without one the Database opens and closes
                ' its own connection.
                If Not p_trn Is Nothing Then
                    v_int_res = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_res = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                v_str_res = ex.Message
            End Try
            Return v_str_res
        End Function

        ''' <summary>
        ''' Inserts a new row through ins_lic_licencia_parametro using every a_ column except id and
        ''' active, and stores the given uid and eid on the instance before sending them. The same
        ''' user id is passed as creator and modifier.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Needed after deserialization, where m_db is not restored.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim reader As SqlDataReader = Nothing
            Dim cmd As DbCommand
            cmd = m_db.GetSqlStringCommand("ins_lic_licencia_parametro")
            Dim v_str_resultado As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
            m_db.AddInParameter(cmd, "@p_licencia_parametro", DbType.String, Me.a_str_licencia_parametro)
            m_db.AddInParameter(cmd, "@p_id_licencia", DbType.Int32, Me.a_int_id_licencia)
            m_db.AddInParameter(cmd, "@p_id_parametro", DbType.Int32, Me.a_int_id_parametro)
            m_db.AddInParameter(cmd, "@p_valor", DbType.String, Me.a_str_valor)
            m_db.AddInParameter(cmd, "@p_esParteSerial", DbType.Boolean, Me.a_bol_esParteSerial)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try

                If Not p_trn Is Nothing Then
                    reader = m_db.ExecuteReader(cmd, p_trn)
                Else
                    reader = m_db.ExecuteReader(cmd)
                End If
                ' The new id is read from column id of the first returned row into a_int_id.
                ' Without a row the method returns a fixed not-inserted message; an exception
                ' returns its message; success returns an empty string.
                If reader.Read() Then
                    Me.a_int_id = CInt(reader("id"))
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                ' Closing the reader matters when it runs on a caller's transaction: an open
                ' reader would block the next command on the same connection.
                If Not reader Is Nothing Then
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End If
            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Writes only the active flag for a_int_id through act_lic_licencia_parametro, using the
        ''' current a_bol_active as the new state; the bulk methods set a_int_id and a_bol_active
        ''' before each call. Returns an empty string on success or the class name, method name and
        ''' error message.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            Dim v_int_res As Integer
            Dim v_str_res As String = ""

            Dim cmd As DbCommand
            cmd = m_db.GetSqlStringCommand("act_lic_licencia_parametro")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    v_int_res = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_res = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                v_str_res = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try
            Return v_str_res
        End Function
        ''' <summary>
        ''' Shared variant of f_strActivar for callers that have the id and flag as text.
        ''' CInt(p_int_id) runs before the Try, so a non-numeric id throws instead of returning a
        ''' message.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

            Dim v_int_res As Integer
            Dim v_str_res As String = ""
            Dim db As Database
            db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd As DbCommand
            cmd = db.GetSqlStringCommand("act_lic_licencia_parametro")
            cmd.CommandType = CommandType.StoredProcedure
            db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact text "0" deactivates; anything else, including "", "false" or "1",
            ' activates.
            db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                ' When p_trn is given it is used even though db was created here, because the
                ' command runs on the transaction's own connection.
                If Not p_trn Is Nothing Then
                    v_int_res = db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_res = db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                v_str_res = " - f_strActivarXID : " & ex.Message
            End Try
            Return v_str_res
        End Function
        Public Shared Function f_dttlic_licencia_parametros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim v_dts_datos As New DataSet
            Dim cmd As System.Data.Common.DbCommand
            Dim db As Database
            db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_lic_licencia_parametros")
            Else
                cmd = db.GetSqlStringCommand("sel_lic_licencia_parametros_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure
            ' The filter is passed as text to the procedure; the bulk methods build it like
            ' "[id_licencia]=7".
            If p_str_filtro <> "" Then
                db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                v_dts_datos = db.ExecuteDataSet(cmd)

                v_dts_datos.Tables(0).TableName = "lic_licencia_parametro"

                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttlic_licencia_parametros : " + ex.Message)
            End Try
        End Function

        Public Shared Function f_dttListalic_licencia_parametros(ByVal p_str_eid As String) As DataTable
            Dim v_dts_datos As New DataSet
            Dim cmd As DbCommand
            Dim db As Database
            db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_lic_licencia_parametros")
            Else
                cmd = db.GetSqlStringCommand("lis_lic_licencia_parametros_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dts_datos = db.ExecuteDataSet(cmd)

                v_dts_datos.Tables(0).TableName = "lic_licencia_parametro"

                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListalic_licencia_parametros : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Reads the license and parameter names for a_int_id through
        ''' reg_lic_licencia_parametro_aux into the two _aux fields.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim v_dts_datos As New DataSet
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_lic_licencia_parametro_aux")
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                v_dts_datos = m_db.ExecuteDataSet(cmd)
                ' The fields change only when exactly one table with exactly one row comes back;
                ' otherwise they keep their previous values with no error. A DBNull in either
                ' column makes CStr throw, which is rethrown with the class and method name.
                If v_dts_datos.Tables.Count = 1 Then
                    If v_dts_datos.Tables(0).Rows.Count = 1 Then
                        Me.a_str_licencia_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("licencia"))
                        Me.a_str_parametro_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("parametro"))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.[GetType]().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Calls the same procedure, ins_lic_licencia_parametro_aux, with the same arguments as
        ''' f_strInsertar_lic_licencia_parametro_aux, so the two methods behave identically.
        ''' </summary>
        Public Function f_strActualizar_lic_licencia_parametro_aux(ByVal p_str_uid As String, ByVal p_str_licencia_parametro_licencia_licencia As String, ByVal p_str_licencia_parametro_licencia_licencia_codigo As String, ByVal p_str_licencia_parametro_parametro_parametro As String, ByVal p_str_licencia_parametro_parametro_parametro_codigo As String) As String
            Dim v_dts_datos As New DataSet
            Dim v_str_resultado As String = ""

            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_lic_licencia_parametro_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(cmd, "@p_licencia_parametro_licencia_licencia", DbType.String, p_str_licencia_parametro_licencia_licencia)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_licencia_licencia_codigo", DbType.String, p_str_licencia_parametro_licencia_licencia_codigo)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_parametro_parametro", DbType.String, p_str_licencia_parametro_parametro_parametro)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_parametro_parametro_codigo", DbType.String, p_str_licencia_parametro_parametro_parametro_codigo)
            Try
                v_dts_datos = m_db.ExecuteDataSet(cmd)
                ' The result is the v_count column of the first row of the last result set, as
                ' text. If that set has no rows, Rows(0) throws and the exception message is
                ' returned instead, so callers cannot tell a count from an error by emptiness
                ' alone.
                v_str_resultado = CStr(v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count"))
                v_dts_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Sends the uid and the license and parameter descriptions with their codes to
        ''' ins_lic_licencia_parametro_aux and returns v_count from the last result set, or the
        ''' error message.
        ''' </summary>
        Public Function f_strInsertar_lic_licencia_parametro_aux(ByVal p_str_uid As String, ByVal p_str_licencia_parametro_licencia_licencia As String, ByVal p_str_licencia_parametro_licencia_licencia_codigo As String, ByVal p_str_licencia_parametro_parametro_parametro As String, ByVal p_str_licencia_parametro_parametro_parametro_codigo As String) As String
            Dim v_dts_datos As New DataSet
            Dim v_str_resultado As String = ""

            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_lic_licencia_parametro_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(cmd, "@p_licencia_parametro_licencia_licencia", DbType.String, p_str_licencia_parametro_licencia_licencia)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_licencia_licencia_codigo", DbType.String, p_str_licencia_parametro_licencia_licencia_codigo)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_parametro_parametro", DbType.String, p_str_licencia_parametro_parametro_parametro)
            m_db.AddInParameter(cmd, "@p_licencia_parametro_parametro_parametro_codigo", DbType.String, p_str_licencia_parametro_parametro_parametro_codigo)

            Try
                v_dts_datos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = CStr(v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count"))
                v_dts_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Makes the set of active parameters for license p_int_idlicencia match the array
        ''' parametro, inside one transaction on a new connection. Returns the concatenated messages
        ''' of every step, so an empty string means no step reported an error.
        ''' </summary>
        Public Function f_str_actualizarXlicencia(ByVal parametro() As Integer, ByVal p_int_idlicencia As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim cnx As DbConnection
            Dim trn As DbTransaction
            Dim v_str_resultado As String = ""

            cnx = m_db.CreateConnection


            Using (cnx)
                cnx.Open()
                trn = cnx.BeginTransaction()
                'transacción


                Try

                    '1) anular los parametros que no se van a actualizar
                    Dim tableLicenciasparametro As DataTable = f_dttlic_licencia_parametros("[id_licencia]=" + CStr(p_int_idlicencia), "", "id,[id_parametro],active", p_str_eid)

                    ' The lookup above runs through a shared function with its own connection,
                    ' outside trn. Every row found is then deactivated: for example, with rows for
                    ' parameters 1, 2 and 3, all three become inactive before step 2 runs.
                    Me.a_bol_active = False
                    For Each row As DataRow In tableLicenciasparametro.Rows
                        Me.a_int_id = row.Item("id")
                        ' f_strActivar and f_strInsertar report failures as returned text rather
                        ' than exceptions, so such a failure is appended here and does not reach
                        ' the Catch; the transaction still commits.
                        v_str_resultado = v_str_resultado + f_strActivar(trn)
                    Next

                    '2) que existan los parametros (inserción)
                    For Each lic As Integer In parametro
                        ' a_bol_active doubles as a found flag: it becomes True only when an
                        ' existing row for this parameter is reactivated.
                        Me.a_bol_active = False
                        For Each row As DataRow In tableLicenciasparametro.Rows
                            ' Continuing the example, with parametro {2, 5} the row for 2 is
                            ' reactivated with its existing id, nothing matches 5, and the rows
                            ' for 1 and 3 stay inactive.
                            If lic = row.Item("id_parametro") Then
                                Me.a_bol_active = True
                                Me.a_int_id = row.Item("id")
                                v_str_resultado = v_str_resultado + f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        ' No existing row matched, so a new one is inserted for this license and
                        ' parameter; it also takes whatever licencia_parametro, valor and
                        ' esParteSerial the instance currently holds, and a_int_id becomes the new
                        ' id. Because the table is not reloaded, a repeated id in the array
                        ' inserts a second row.
                        If Not Me.a_bol_active Then
                            Me.a_int_id_licencia = p_int_idlicencia
                            Me.a_int_id_parametro = lic
                            v_str_resultado = v_str_resultado + f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    ' An empty parametro array still commits, leaving every link for the license
                    ' inactive.
                    trn.Commit()
                Catch ex As Exception
                    Try
                        ' A rollback failure is caught separately so its type and message are
                        ' appended instead of escaping; in both cases the method returns text
                        ' rather than throwing.
                        trn.Rollback()
                        v_str_resultado = v_str_resultado + ex.Message
                    Catch ex2 As Exception
                        'manejo del exception de rollback
                        v_str_resultado = v_str_resultado + "Rollback Exception Type: " + ex2.GetType().ToString()
                        v_str_resultado = v_str_resultado + " - Message: " + ex2.Message
                    End Try
                Finally
                    ' Close and the enclosing Using both release the connection; closing an
                    ' already closed connection does nothing.
                    cnx.Close()
                End Try
            End Using

            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Mirror of f_str_actualizarXlicencia with the roles swapped: makes the set of active
        ''' licenses for parameter p_int_idparametro match the array licencia, under the same
        ''' transaction, lookup and error rules.
        ''' </summary>
        Public Function f_str_actualizarXparametro(ByVal licencia() As Integer, ByVal p_int_idparametro As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim cnx As DbConnection
            Dim trn As DbTransaction
            Dim v_str_resultado As String = ""

            cnx = m_db.CreateConnection


            Using (cnx)
                cnx.Open()
                trn = cnx.BeginTransaction()
                'transacción


                Try

                    '1) anular las licencias que no se van a actualizar
                    Dim tableLicenciasparametro As DataTable = f_dttlic_licencia_parametros("[id_parametro]=" + CStr(p_int_idparametro), "", "id,[id_licencia],active", p_str_eid)

                    ' Every existing link of this parameter, found through a lookup outside trn,
                    ' is deactivated first.
                    Me.a_bol_active = False
                    For Each row As DataRow In tableLicenciasparametro.Rows
                        Me.a_int_id = row.Item("id")
                        v_str_resultado = v_str_resultado + f_strActivar(trn)
                    Next

                    '2) que existan las licencias (inserción)
                    For Each lic As Integer In licencia
                        Me.a_bol_active = False
                        For Each row As DataRow In tableLicenciasparametro.Rows
                            ' Matching is by id_licencia; a match is reactivated, otherwise a new
                            ' row is inserted for that license and this parameter, with a_int_id
                            ' replaced by the new id.
                            If lic = row.Item("id_licencia") Then
                                Me.a_bol_active = True
                                Me.a_int_id = row.Item("id")
                                v_str_resultado = v_str_resultado + f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        If Not Me.a_bol_active Then
                            Me.a_int_id_parametro = p_int_idparametro
                            Me.a_int_id_licencia = lic
                            v_str_resultado = v_str_resultado + f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    ' Commits even when steps returned error text; only exceptions thrown inside
                    ' the Try roll back.
                    trn.Commit()
                Catch ex As Exception
                    Try
                        trn.Rollback()
                        v_str_resultado = v_str_resultado + ex.Message
                    Catch ex2 As Exception
                        'manejo del exception de rollback
                        v_str_resultado = v_str_resultado + "Rollback Exception Type: " + ex2.GetType().ToString()
                        v_str_resultado = v_str_resultado + " - Message: " + ex2.Message
                    End Try
                Finally
                    cnx.Close()
                End Try
            End Using

            Return v_str_resultado
        End Function

    End Class
End Namespace
