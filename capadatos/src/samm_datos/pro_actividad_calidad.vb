' Data access for one row that links an activity to a quality criterion, read and written through
' stored procedures via the Enterprise Library Database. Each column is held twice: callers edit
' the public a_ fields, and the private m_ fields keep the values as loaded, so an update sends
' only the columns whose two copies differ. Instance methods build their commands on m_db, while
' the Shared listing and activation methods create their own Database each call. The two resync
' methods combine listing, activation and insertion under one transaction on a connection they
' open themselves.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos
    <Serializable()> Public Class pro_actividad_calidad

        ''' <summary>
        ''' Creates an empty instance for inserting. Each a_ field starts equal to its m_ field, so
        ''' f_strActualizar on such an instance sends only the id and user parameters until an a_
        ''' field is changed.
        ''' </summary>
        Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the row with the given id through reg_pro_actividad_calidad. Each non-null column
        ''' is written to both its a_ and m_ field so the two start equal. A null column keeps the
        ''' field default, and when no row comes back every field keeps its default without an
        ''' error.
        ''' </summary>
        Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)


            Dim dr As SqlDataReader = Nothing
            Dim dbc As Data.Common.DbCommand
            dbc = Me.m_db.GetSqlStringCommand("reg_pro_actividad_calidad")
            dbc.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            Me.m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_id)

            Try
                dr = CType(Me.m_db.ExecuteReader(dbc), SqlClient.SqlDataReader)
                If dr.Read Then
                    ' A null column comes back as DBNull, detected here by its type name;
                    ' assigning it straight to the typed field would fail the implicit conversion.
                    If dr("id").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id = dr("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If dr("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = dr("uid")
                    If dr("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = dr("eid")
                    If dr("active").GetType().ToString <> "System.DBNull" Then
                        Me.a_bol_active = dr("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If

                    If dr("actividad_calidad").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_actividad_calidad = dr("actividad_calidad")
                        Me.m_str_actividad_calidad = Me.a_str_actividad_calidad
                    End If

                    If dr("id_actividad").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_actividad = dr("id_actividad")
                        Me.m_int_id_actividad = Me.a_int_id_actividad
                    End If

                    If dr("id_calidad").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_calidad = dr("id_calidad")
                        Me.m_int_id_calidad = Me.a_int_id_calidad
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed here and Finally checks again. The IsClosed test keeps the
                ' second close from running. The rethrown exception carries only the original
                ' message, prefixed with the class name.
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
            End Try
        End Sub


#Region " Propiedades"
#Region " Propiedades Primarias - Gettables"
        ''' <summary>
        ''' Snapshot of the loaded values, compared against the a_ fields by f_strActualizar.
        ''' m_str_uid and m_str_eid are set only by loading or by f_strInsertar.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_actividad_calidad As String = ""
        Private m_int_id_actividad As Integer = 0
        Private m_str_actividad_aux As String = ""
        Private m_int_id_calidad As Integer = 0
        Private m_str_calidad_aux As String = ""
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id given to either constructor. Every instance write sends it as the modifying
        ''' user, and f_strInsertar sends it as both creator and modifier.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

#End Region

#Region " Propiedades Primarias - Settables"
        ''' <summary>
        ''' Editable copies that callers set before f_strInsertar, f_strActualizar or f_strActivar.
        ''' The resync methods also overwrite a_int_id, a_bol_active and the two link ids as they
        ''' loop, so after such a call these hold the last processed values.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_actividad_calidad As String = ""
        Public a_int_id_actividad As Integer = 0
        Public a_str_actividad_aux As String = ""
        Public a_int_id_calidad As Integer = 0
        Public a_str_calidad_aux As String = ""
#End Region

#End Region

#Region " Metodos"

        ''' <summary>
        ''' Returns an empty string on success or the exception message on failure. The affected row
        ''' count is stored but not checked, so an id that matches no row still returns an empty
        ''' string.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intCantidadFilas As Integer
            Dim strMensaje As String = ""

            Dim dbc As Data.Common.DbCommand
            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbc = Me.m_db.GetSqlStringCommand("upd_pro_actividad_calidad")
            dbc.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)
            ' Optional parameters are added only when the a_ value differs from the loaded m_
            ' value. Example: a row loaded with active True, with a_bol_active then set to False,
            ' sends only @p_active besides @p_id and the user id.
            If Me.a_bol_active <> Me.m_bol_active Then Me.m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
            If Me.a_str_actividad_calidad <> Me.m_str_actividad_calidad Then Me.m_db.AddInParameter(dbc, "@p_actividad_calidad", DbType.String, Me.a_str_actividad_calidad)
            If Me.a_int_id_actividad <> Me.m_int_id_actividad Then Me.m_db.AddInParameter(dbc, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
            If Me.a_int_id_calidad <> Me.m_int_id_calidad Then Me.m_db.AddInParameter(dbc, "@p_id_calidad", DbType.Int32, Me.a_int_id_calidad)

            Me.m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                ' Without a transaction the library runs the command on a connection it opens
                ' itself. With one, the command runs on the transaction's connection and takes
                ' part in its commit or rollback.
                If p_trn Is Nothing Then
                    intCantidadFilas = Me.m_db.ExecuteNonQuery(dbc)
                Else
                    intCantidadFilas = Me.m_db.ExecuteNonQuery(dbc, p_trn)
                End If
            Catch ex As Exception
                strMensaje = ex.Message
            End Try

            Return strMensaje
        End Function


        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dr As SqlDataReader = Nothing
            Dim dbc As DbCommand = Me.m_db.GetSqlStringCommand("ins_pro_actividad_calidad")
            Dim mensajeError As String = ""
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            dbc.CommandType = CommandType.StoredProcedure

            Me.m_db.AddInParameter(dbc, "@p_uid", DbType.String, Me.m_str_uid)
            Me.m_db.AddInParameter(dbc, "@p_eid", DbType.String, Me.m_str_eid)
            Me.m_db.AddInParameter(dbc, "@p_actividad_calidad", DbType.String, Me.a_str_actividad_calidad)
            Me.m_db.AddInParameter(dbc, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
            Me.m_db.AddInParameter(dbc, "@p_id_calidad", DbType.Int32, Me.a_int_id_calidad)

            Me.m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If p_trn Is Nothing Then
                    dr = CType(Me.m_db.ExecuteReader(dbc), SqlClient.SqlDataReader)
                Else
                    dr = CType(Me.m_db.ExecuteReader(dbc, p_trn), SqlClient.SqlDataReader)
                End If
                If dr.Read Then
                    ' Only a_int_id is updated here. The m_ snapshot keeps its earlier values, so
                    ' a later f_strActualizar on this instance still compares against them.
                    Me.a_int_id = dr("id")
                Else
                    mensajeError = "No se insertó el registro"
                End If
            Catch ex As Exception
                mensajeError = ex.Message
            Finally
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
            End Try
            Return mensajeError
        End Function

        ''' <summary>
        ''' Sends a_bol_active unconditionally for row a_int_id, so the same call both activates and
        ''' deactivates. Errors are returned with the class and method name as prefix, and an empty
        ''' string means success.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intCantidadFilas As Integer
            Dim strMensaje As String = ""

            Dim dbc As Data.Common.DbCommand
            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbc = Me.m_db.GetSqlStringCommand("act_pro_actividad_calidad")
            dbc.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)
            Me.m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
            Me.m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If p_trn Is Nothing Then
                    intCantidadFilas = Me.m_db.ExecuteNonQuery(dbc)
                Else
                    intCantidadFilas = Me.m_db.ExecuteNonQuery(dbc, p_trn)
                End If
            Catch ex As Exception
                strMensaje = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try

            Return strMensaje
        End Function


        ''' <summary>
        ''' Shared variant that takes the id and the flag as strings. CInt runs before the Try, so a
        ''' non-numeric id raises an exception instead of returning a message. The flag is False
        ''' only for the exact string "0" and True for any other value. Nothing for p_trn runs the
        ''' command without a transaction.
        ''' </summary>
        Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim intCantidadFilas As Integer
            Dim strMensaje As String = ""

            Dim dbc As Data.Common.DbCommand
            dbc = db.GetSqlStringCommand("act_pro_actividad_calidad")
            dbc.CommandType = CommandType.StoredProcedure
            db.AddInParameter(dbc, "@p_id", DbType.Int32, CInt(p_int_id))
            db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn Is Nothing Then
                    intCantidadFilas = db.ExecuteNonQuery(dbc)
                Else
                    intCantidadFilas = db.ExecuteNonQuery(dbc, p_trn)
                End If
            Catch ex As Exception
                strMensaje = " - f_strActivarXID : " & ex.Message
            End Try

            Return strMensaje
        End Function


        Shared Function f_dttpro_actividad_calidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim ds As New DataSet
            Dim dbc As DbCommand

            If p_str_eid = "" Then
                dbc = db.GetSqlStringCommand("sel_pro_actividad_calidades")
            Else
                dbc = db.GetSqlStringCommand("sel_pro_actividad_calidades_m")
                db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            dbc.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)

            Try
                ds = db.ExecuteDataSet(dbc)
                ds.Tables(0).TableName = "pro_actividad_calidad"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttpro_actividad_calidades : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid switch as the listing above, on the lis_ procedures, with no filter, order or
        ''' field parameters.
        ''' </summary>
        Shared Function f_dttListapro_actividad_calidades(ByVal p_str_eid As String) As DataTable
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim ds As New DataSet
            Dim dbc As DbCommand

            If p_str_eid = "" Then
                dbc = db.GetSqlStringCommand("lis_pro_actividad_calidades")
            Else
                dbc = db.GetSqlStringCommand("lis_pro_actividad_calidades_m")
                db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            dbc.CommandType = CommandType.StoredProcedure
            Try
                ds = db.ExecuteDataSet(dbc)
                ds.Tables(0).TableName = "pro_actividad_calidad"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListapro_actividad_calidades : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills the two display names from reg_pro_actividad_calidad_aux for a_int_id. They are
        ''' set only when exactly one table with exactly one row comes back; otherwise the earlier
        ''' values stay. A null name fails the string conversion and surfaces as the wrapped
        ''' exception.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim ds As New DataSet
            Dim dbc As DbCommand

            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbc = Me.m_db.GetSqlStringCommand("reg_pro_actividad_calidad_aux")
            dbc.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                ds = Me.m_db.ExecuteDataSet(dbc)
                If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
                    Me.a_str_actividad_aux = ds.Tables(0).Rows(0)("actividad")
                    Me.a_str_calidad_aux = ds.Tables(0).Rows(0)("calidad")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' The field initializer runs before the constructor bodies, so m_db is ready when the
        ''' loading constructor uses it. It is not serialized. After deserialization it is Nothing,
        ''' and f_strInsertar, f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and the two
        ''' resync methods recreate it.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ''' <summary>
        ''' Re-synchronizes the links of one activity so that exactly the criteria in calidad end up
        ''' active, all inside one transaction. An empty array deactivates every existing link and
        ''' inserts nothing. Errors from f_strActivar and f_strInsertar come back as strings, not
        ''' exceptions; when any is reported, the transaction is rolled back instead of committed.
        ''' </summary>
        Public Function f_str_actualizarXactividad(ByVal calidad() As Integer, ByVal p_int_idactividad As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim mensajeError As String = ""

            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim conn As DbConnection = Me.m_db.CreateConnection()

            Using conn

                conn.Open()
                Dim trn As DbTransaction = conn.BeginTransaction()

                Try

                    ' The listing creates its own Database and runs without trn, so this read is
                    ' not part of the transaction. The field list asks for id, id_calidad and
                    ' active of this activity's rows.
                    Dim dt As DataTable = Me.f_dttpro_actividad_calidades("[id_actividad]=" & p_int_idactividad, "", "id,[id_calidad],active", p_str_eid)

                    ' First pass: every existing link of the activity is deactivated, so links
                    ' whose criterion is absent from calidad end up inactive.
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        Me.a_int_id = dr("id")
                        mensajeError &= Me.f_strActivar(trn)
                    Next
                    'insertar los no existentes
                    For Each id_calidad As Integer In calidad
                        ' a_bol_active doubles as a found flag. After the inner loop it is True
                        ' only when a row for this criterion exists, and that same value was sent
                        ' by f_strActivar.
                        Me.a_bol_active = False

                        For Each dr As DataRow In dt.Rows
                            'existe
                            If id_calidad = dr("id_calidad") Then
                                ' Existing link: it is reactivated inside the same transaction,
                                ' undoing the first pass for this row, and the search stops at the
                                ' first match.
                                Me.a_bol_active = True
                                Me.a_int_id = dr("id")
                                mensajeError &= Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next

                        ' No row was found, so a new link is inserted. dt is not refreshed after
                        ' inserts, so a criterion repeated in calidad with no existing row is
                        ' inserted once per occurrence. Example: existing rows for criteria 3 and
                        ' 5 with calidad {5, 7}: 3 and 5 are deactivated, 5 is reactivated, and 7
                        ' is inserted.
                        If Not Me.a_bol_active Then
                            'insertar
                            Me.a_int_id_actividad = p_int_idactividad
                            Me.a_int_id_calidad = id_calidad
                            mensajeError &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' Any non-empty message collected in the loops rolls back every deactivation,
                    ' reactivation and insert made so far. The returned string then lists each
                    ' message in order.
                    If mensajeError = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch ex As Exception
                    ' An exception, such as one rethrown by the listing, also rolls back. If
                    ' Rollback itself throws, ex.Message is not appended; only the rollback
                    ' failure's type and message are reported.
                    Try
                        trn.Rollback()
                        mensajeError &= ex.Message
                    Catch exR As Exception
                        mensajeError &= "Rollback Exception Type: " & exR.GetType().ToString()
                        mensajeError &= " - Message: " & exR.Message
                    End Try
                Finally
                    ' The connection is closed here on every path, and the Using block disposes it
                    ' afterwards.
                    conn.Close()
                End Try
            End Using
            Return mensajeError
        End Function

        ''' <summary>
        ''' Mirror of f_str_actualizarXactividad with the roles swapped. For one criterion it
        ''' deactivates every link, reactivates those whose activity is in the array and inserts the
        ''' rest, all in one transaction. It commits only when no message was collected.
        ''' </summary>
        Public Function f_str_actualizarXcalidad(ByVal actividad() As Integer, ByVal p_int_idcalidad As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim mensajeError As String = ""

            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim conn As DbConnection = Me.m_db.CreateConnection()

            Using conn

                conn.Open()
                Dim trn As DbTransaction = conn.BeginTransaction()

                Try

                    ' Rows are selected by id_calidad, and the field list brings id_actividad,
                    ' which the inner loop matches against each array value.
                    Dim dt As DataTable = Me.f_dttpro_actividad_calidades("[id_calidad]=" & p_int_idcalidad, "", "id,[id_actividad],active", p_str_eid)

                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        Me.a_int_id = dr("id")
                        mensajeError &= Me.f_strActivar(trn)
                    Next
                    'insertar los no existentes
                    For Each id_actividad As Integer In actividad
                        Me.a_bol_active = False

                        For Each dr As DataRow In dt.Rows
                            'existe
                            If id_actividad = dr("id_actividad") Then
                                Me.a_bol_active = True
                                Me.a_int_id = dr("id")
                                mensajeError &= Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next

                        If Not Me.a_bol_active Then
                            'insertar
                            Me.a_int_id_calidad = p_int_idcalidad
                            Me.a_int_id_actividad = id_actividad
                            mensajeError &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' As in the activity variant, a single non-empty message rolls back every
                    ' change made in this call.
                    If mensajeError = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        trn.Rollback()
                        mensajeError &= ex.Message
                    Catch exR As Exception
                        mensajeError &= "Rollback Exception Type: " & exR.GetType().ToString()
                        mensajeError &= " - Message: " & exR.Message
                    End Try
                Finally
                    conn.Close()
                End Try
            End Using
            Return mensajeError
        End Function

    End Class
End Namespace
