' Maps one doc_opcion record to stored procedures through an Enterprise Library Database object,
' and links options to item documents. The id constructor loads a row into paired fields. The
' public a_ fields carry editable values, and the private m_ fields keep the loaded snapshot, so
' f_strActualizar can send only the columns whose a_ value differs. Instance writes return an
' empty string on success and an error text otherwise, while constructors and listing functions
' throw a wrapped Exception. Shared functions open their own Database, instance methods use m_db
' set by a constructor, and f_strActualizar, f_strInsertar and f_strActivar send the user id given
' at construction.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient


Namespace capadatos.samm_datos
    <Serializable()>
    Public Class doc_opcion

#Region "Atributos"

        ''' <summary>
        ''' Public working values that callers edit. For an existing record they start as copies of
        ''' the loaded row, and they are what the update, insert and activate calls send.
        ''' </summary>
        Public a_int_id As Int32 = 0
        Public a_bol_active As Boolean = True
        Public a_str_opcion As String = ""
        Public a_str_opcion_codigo As String = ""

        ''' <summary>
        ''' Snapshot of the values as loaded by the id constructor. f_strActualizar compares each a_
        ''' field against its match here to decide which parameters to send. After f_strInsertar
        ''' these stay at their defaults, so a later update compares against "" and True.
        ''' </summary>
        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_opcion As String = ""
        Private m_str_opcion_codigo As String = ""
        ''' <summary>
        ''' uid and eid are filled from the loaded row or from the f_strInsertar arguments, and are
        ''' only read back through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id sent as creator or modifier by the record writes; only the constructors set it.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0

        ''' <summary>
        ''' Excluded from serialization, so a deserialized copy has m_db = Nothing. f_strInsertar
        ''' recreates it in that case; the other instance methods use it as it is.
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


#End Region

#Region "Constructores"

        ''' <summary>
        ''' Creates an empty record for insertion. All a_ fields keep their defaults (id 0, active
        ''' True, empty strings), and no query runs.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub

        ''' <summary>
        ''' Loads record p_id through reg_doc_opcion and copies the first returned row into both the
        ''' a_ and m_ fields. If no row comes back, every field keeps its default, so a_int_id stays
        ''' 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
            m_db = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim v_drd_lector As SqlDataReader = Nothing
            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_opcion")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, p_id)

            Try
                v_drd_lector = m_db.ExecuteReader(v_cmr_comando)
                If v_drd_lector.Read Then
                    ' Each column is copied only when its value is not DBNull, which is detected
                    ' by comparing the runtime type name. A NULL column therefore leaves the field
                    ' at its default instead of failing the implicit conversion.
                    If v_drd_lector("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = v_drd_lector("id")
                        m_int_id = a_int_id
                    End If
                    If v_drd_lector("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = v_drd_lector("uid")
                    End If
                    If v_drd_lector("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = v_drd_lector("eid")
                    End If

                    If v_drd_lector("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = v_drd_lector("active")
                        m_bol_active = a_bol_active
                    End If

                    If v_drd_lector("opcion").GetType.ToString <> "System.DBNull" Then
                        a_str_opcion = v_drd_lector("opcion")
                        m_str_opcion = a_str_opcion
                    End If

                    If v_drd_lector("opcion_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_opcion_codigo = v_drd_lector("opcion_codigo")
                        m_str_opcion_codigo = a_str_opcion_codigo
                    End If

                End If
            Catch ex As Exception
                ' On failure the reader is closed here before the rethrow. The IsClosed checks
                ' keep the Finally block from closing it a second time.
                If Not (v_drd_lector Is Nothing) Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
                ' The message is prefixed with the type name, giving "doc_opcion- New   : "
                ' followed by the original text; the original exception is not attached as inner.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not (v_drd_lector Is Nothing) Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
            End Try
        End Sub

#End Region

#Region "Metodos Compartidos (Publicos)"


        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("upd_doc_opcion")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, a_int_id)

            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(v_cmr_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If

            If a_str_opcion <> m_str_opcion Then
                m_db.AddInParameter(v_cmr_comando, "@p_opcion", DbType.String, a_str_opcion)
            End If

            If a_str_opcion_codigo <> m_str_opcion_codigo Then
                m_db.AddInParameter(v_cmr_comando, "@p_opcion_codigo", DbType.String, a_str_opcion_codigo)
            End If
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    ' With a transaction the command joins it, and the caller keeps the commit or
                    ' rollback.
                    v_int_resultado = m_db.ExecuteNonQuery(v_cmr_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(v_cmr_comando)
                End If

            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            ' The affected row count is not checked, so an update that matches no row still
            ' returns "".
            Return v_str_resultado

        End Function

        ''' <summary>
        ''' Inserts a new record via ins_doc_opcion after storing the given uid and eid on the
        ''' object, then reads the new id from the first returned row into a_int_id. Returns "" on
        ''' success, the no-insert message when no row comes back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' m_db can be Nothing after deserialization, so it is recreated here.
            If m_db Is Nothing Then
                m_db = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim v_drd_lector As SqlDataReader = Nothing
            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_opcion")
            Dim v_str_resultado As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            v_cmr_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_cmr_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, m_str_eid)

            ' a_bol_active is not passed here; only f_strActivar and f_strActualizar send the
            ' active flag.
            m_db.AddInParameter(v_cmr_comando, "@p_opcion", DbType.String, a_str_opcion)
            m_db.AddInParameter(v_cmr_comando, "@p_opcion_codigo", DbType.String, a_str_opcion_codigo)
            ' The constructor's user id is sent as both creator and modifier.
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    v_drd_lector = m_db.ExecuteReader(v_cmr_comando, p_trn)
                Else
                    v_drd_lector = m_db.ExecuteReader(v_cmr_comando)
                End If
                If v_drd_lector.Read Then
                    ' A DBNull id would throw on this conversion, and its message would become the
                    ' returned result.
                    a_int_id = v_drd_lector("id")
                Else
                    v_str_resultado = "No se insertó el registro"
                End If

            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If Not (v_drd_lector Is Nothing) Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
            End Try

            Return (v_str_resultado)
        End Function

        ''' <summary>
        ''' Sets the active flag of a_int_id to a_bol_active through act_doc_opcion. The flag is
        ''' always sent, whatever the loaded value, and errors come back prefixed with the type
        ''' name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("act_doc_opcion")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(v_cmr_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not (p_trn Is Nothing) Then
                    v_int_resultado = m_db.ExecuteNonQuery(v_cmr_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(v_cmr_comando)
                End If
            Catch ex As Exception
                v_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message

            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Shared variant of f_strActivar for callers holding raw strings. It opens its own
        ''' Database and needs no loaded instance. p_trn has no default, but passing Nothing runs
        ''' the command without a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            Dim v_db As Database = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim v_cmr_comando As DbCommand = v_db.GetSqlStringCommand("act_doc_opcion")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric id such as "abc" throws to the caller
            ' instead of being returned as a message.
            v_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; "1", "" or any other text yields True.
            v_db.AddInParameter(v_cmr_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            v_db.AddInParameter(v_cmr_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not (p_trn Is Nothing) Then
                    v_int_resultado = v_db.ExecuteNonQuery(v_cmr_comando, p_trn)
                Else
                    v_int_resultado = v_db.ExecuteNonQuery(v_cmr_comando)
                End If
            Catch ex As Exception
                v_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try

            Return v_str_resultado
        End Function

        Public Shared Function f_dttdoc_opciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

            Dim v_ds_datos As New DataSet

            Dim v_cmr_comando As DbCommand
            Dim v_db As Database = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then 'Maestro
                v_cmr_comando = v_db.GetSqlStringCommand("sel_doc_opciones")
            Else
                v_cmr_comando = v_db.GetSqlStringCommand("sel_doc_opciones_m")
                v_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, p_str_eid)
            End If


            v_cmr_comando.CommandType = CommandType.StoredProcedure

            If Not p_str_filtro = "" Then
                v_db.AddInParameter(v_cmr_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If Not p_str_orden = "" Then
                v_db.AddInParameter(v_cmr_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If Not p_str_campos = "" Then
                v_db.AddInParameter(v_cmr_comando, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                v_ds_datos = v_db.ExecuteDataSet(v_cmr_comando)
                ' Only the first result table is returned. If none comes back, the index fails and
                ' is rethrown with the function name.
                v_ds_datos.Tables(0).TableName = "doc_opcion"
                Return v_ds_datos.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_dttdoc_opciones : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Uses the same master/eid switch as f_dttdoc_opciones, but with the lis_ procedures and
        ''' no filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListadoc_opciones(ByVal p_str_eid As String) As DataTable
            Dim v_ds_datos As New DataSet
            Dim v_cmr_comando As DbCommand
            Dim v_db As Database = capadatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then 'Maestro
                v_cmr_comando = v_db.GetSqlStringCommand("lis_doc_opciones")
            Else
                v_cmr_comando = v_db.GetSqlStringCommand("lis_doc_opciones_m")
                v_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            v_cmr_comando.CommandType = CommandType.StoredProcedure

            Try
                v_ds_datos = v_db.ExecuteDataSet(v_cmr_comando)
                v_ds_datos.Tables(0).TableName = "doc_opcion"
                Return v_ds_datos.Tables(0)

            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_opciones : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Runs reg_doc_opcion_aux for the current a_int_id on the instance connection. Any failure
        ''' is rethrown with the type name and method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim v_ds_datos As New DataSet


            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_opcion_aux")
            v_cmr_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, a_int_id)

            Try
                v_ds_datos = m_db.ExecuteDataSet(v_cmr_comando)

                If v_ds_datos.Tables.Count = 1 Then
                    If v_ds_datos.Tables(0).Rows.Count = 1 Then
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub


        ''' <summary>
        ''' Returns the item documents linked to this option, keyed by a_int_id, so it needs an
        ''' instance whose id is set. The eid switch works as in f_dttdoc_opciones, and the returned
        ''' table is also named doc_opcion.
        ''' </summary>
        Public Function f_dtt_opcion_itemDocumentos(ByVal p_str_eid As String) As DataTable

            Dim v_ds_datos As New DataSet
            Dim v_cmr_comando As DbCommand
            If p_str_eid = "" Then 'Maestro
                v_cmr_comando = m_db.GetSqlStringCommand("sel_doc_opcion_itemDocumentosXopcion")
            Else
                v_cmr_comando = m_db.GetSqlStringCommand("sel_doc_opcion_itemDocumentosXopcion_m")
                m_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            v_cmr_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_cmr_comando, "@p_id_opcion", DbType.Int32, a_int_id)
            Try
                v_ds_datos = m_db.ExecuteDataSet(v_cmr_comando)
                v_ds_datos.Tables(0).TableName = "doc_opcion"
                Return v_ds_datos.Tables(0)

            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttopcion_itemDocumento : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Calls ins_doc_opcion_itemDocumento with every argument exactly as given. It uses none of
        ''' the object's fields, only its m_db. The returned text is the v_count column of the first
        ''' row of the last result table, or the exception message on failure.
        ''' </summary>
        Public Function f_strActualizar_doc_opcion_itemDocumento(p_int_id As Int32, p_str_uid As String, p_str_eid As String,
            p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_opcion_itemDocumento As String, p_int_id_opcion As Int32, p_int_id_itemDocumento As Int32) As String

            Dim v_ds_datos As New DataSet
            Dim v_str_resultado As String = ""

            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_opcion_itemDocumento")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(v_cmr_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(v_cmr_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(v_cmr_comando, "@p_opcion_itemDocumento", DbType.String, p_str_opcion_itemDocumento)
            m_db.AddInParameter(v_cmr_comando, "@p_id_opcion", DbType.Int32, p_int_id_opcion)
            m_db.AddInParameter(v_cmr_comando, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)

            Try
                v_ds_datos = m_db.ExecuteDataSet(v_cmr_comando)
                ' If the last table has no rows or no v_count column, the exception is caught and
                ' its message becomes the result, so the returned text may be either a count or an
                ' error message.
                v_str_resultado = v_ds_datos.Tables(v_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
                v_ds_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return (v_str_resultado)
        End Function

        ''' <summary>
        ''' Uses the same procedure, parameters and result handling as
        ''' f_strActualizar_doc_opcion_itemDocumento. The link's id, creation date and user ids are
        ''' sent exactly as passed.
        ''' </summary>
        Public Function f_strInsertar_doc_opcion_itemDocumento(p_int_id As Int32, p_str_uid As String, p_str_eid As String,
            p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_opcion_itemDocumento As String, p_int_id_opcion As Int32, p_int_id_itemDocumento As Int32) As String

            Dim v_ds_datos As New DataSet
            Dim v_str_resultado As String = ""

            Dim v_cmr_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_opcion_itemDocumento")
            v_cmr_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmr_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(v_cmr_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_cmr_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmr_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(v_cmr_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(v_cmr_comando, "@p_opcion_itemDocumento", DbType.String, p_str_opcion_itemDocumento)
            m_db.AddInParameter(v_cmr_comando, "@p_id_opcion", DbType.Int32, p_int_id_opcion)
            m_db.AddInParameter(v_cmr_comando, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)

            Try
                v_ds_datos = m_db.ExecuteDataSet(v_cmr_comando)
                v_str_resultado = v_ds_datos.Tables(v_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Dispose runs only on the success path.
                v_ds_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return (v_str_resultado)
        End Function

#End Region

    End Class
End Namespace
