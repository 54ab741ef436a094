' Maps one row that links a document to a contact onto public fields, and reads and writes that
' row through stored procedures using the Enterprise Library Database object. An instance is
' either created empty or loaded by id. A load copies each column into both a public a_ field and
' a private m_ snapshot, and f_strActualizar later compares the two so it sends only the changed
' columns. The write methods return an empty string on success and error text otherwise, and each
' accepts an optional transaction. The two batch methods rely on this: they concatenate those
' texts and commit only when the total is empty.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Every field except m_db survives serialization, so a deserialized instance keeps its values
    ''' and its snapshot but must rebuild its Database before use.
    ''' </summary>
    <Serializable()> _
    Public Class doc_documento_contacto



        #Region " Atributos "
        '--- Atributos principales de la Clase 
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' The public a_ fields are the values callers edit and the write methods send. a_int_id
        ''' identifies the row, and f_strInsertar overwrites it with the key the new row receives.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_documento_contacto As String = ""
        Public a_int_id_documento As Integer = 0
        ''' <summary>
        ''' No write method sends the _aux strings; only f_str_enlazarAuxiliares fills them, from
        ''' the documento and contacto columns.
        ''' </summary>
        Public a_str_documento_aux As String = ""
        Public a_int_id_contacto As Integer = 0
        Public a_str_contacto_aux As String = ""

        ''' <summary>
        ''' The m_ fields hold the values as last read by the loading constructor. f_strActualizar
        ''' adds a column parameter only where an a_ value differs from its m_ twin. Nothing here
        ''' refreshes the snapshot after a write, so until the object is reloaded, each later update
        ''' resends every column changed since the load.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_documento_contacto As String = ""
        Private m_int_id_documento As Integer = 0
        Private m_str_documento_aux As String = ""
        Private m_int_id_contacto As Integer = 0
        Private m_str_contacto_aux As String = ""

        '--- Atributos Privados
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Comes from the constructor and is sent as the modifying user on every instance write;
        ''' f_strInsertar also sends it as the creating user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' The Database object is not serialized. After deserialization it is Nothing, which is why
        ''' f_strInsertar, f_strActualizar and f_strActivar recreate it. Other instance methods use
        ''' it without that check.
        ''' </summary>
        <NonSerialized()> Private m_db As Database
        #End Region

        #Region "Getters"
        ''' <summary>
        ''' Read-only access: uid and eid stay empty until a row is loaded or inserted.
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
        #End Region

        #Region "Constructores"

        ''' <summary>
        ''' Builds an empty instance for inserting. The defaults give id 0 and active True, and m_db
        ''' is created at once so that methods which do not recreate it can run.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            Dim myConexion As New conexion
            m_db = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub


        ''' <summary>
        ''' Loads one row by id through reg_doc_documento_contacto. If no row comes back, every
        ''' field keeps its default, so a_int_id stays 0 and a caller can test it to detect a
        ''' missing record. Unlike the write methods, errors here are rethrown with the class name
        ''' as a prefix instead of being returned as text.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim myConexion As New conexion
            m_db = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)

            Dim dtrConsulta As SqlDataReader = Nothing
            Dim cmdConsulta As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_contacto")
            cmdConsulta.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(cmdConsulta, "@p_id", DbType.Int32, p_id)

            Try
                dtrConsulta = m_db.ExecuteReader(cmdConsulta)
                If dtrConsulta.Read Then
                    ' A column is copied only when its value's type name is not System.DBNull, so
                    ' a null column leaves the default in place. Each copy sets the a_ field and
                    ' the m_ snapshot to the same value, which makes a fresh load look unchanged
                    ' to f_strActualizar.
                    If dtrConsulta.Item("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = dtrConsulta.Item("id")
                        m_int_id = a_int_id
                    End If
                    If dtrConsulta.Item("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = CType(dtrConsulta.Item("uid"), String)
                    If dtrConsulta.Item("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = CType(dtrConsulta.Item("eid"), String)
                    If dtrConsulta.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = dtrConsulta.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtrConsulta.Item("documento_contacto").GetType.ToString <> "System.DBNull" Then
                        a_str_documento_contacto = dtrConsulta.Item("documento_contacto")
                        m_str_documento_contacto = a_str_documento_contacto
                    End If
                    If dtrConsulta.Item("id_documento").GetType.ToString <> "System.DBNull" Then
                        a_int_id_documento = dtrConsulta.Item("id_documento")
                        m_int_id_documento = a_int_id_documento
                    End If
                    If dtrConsulta.Item("id_contacto").GetType.ToString <> "System.DBNull" Then
                        a_int_id_contacto = dtrConsulta.Item("id_contacto")
                        m_int_id_contacto = a_int_id_contacto
                    End If

                End If

            Catch ex As Exception
                ' The reader is closed here before the rethrow; the Finally block checks IsClosed,
                ' so it skips a second close.
                If dtrConsulta IsNot Nothing Then
                    If Not dtrConsulta.IsClosed Then dtrConsulta.Close()
                End If
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If dtrConsulta Is Nothing Then
                Else
                    If Not dtrConsulta.IsClosed Then
                        dtrConsulta.Close()
                    End If
                End If
            End Try


        End Sub


        #End Region

        #Region " Metodos Generador "

        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
            Dim existe As Integer
            Dim rta As String = ""
            If m_db Is Nothing Then
                Dim myConexion As New conexion
                m_db = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            End If
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_contacto")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)

            If Not a_bol_active = m_bol_active Then
                m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If Not a_str_documento_contacto = m_str_documento_contacto Then
                m_db.AddInParameter(cmdActualizar, "@p_documento_contacto", DbType.String, a_str_documento_contacto)
            End If
            If Not a_int_id_documento = m_int_id_documento Then
                m_db.AddInParameter(cmdActualizar, "@p_id_documento", DbType.Int32, a_int_id_documento)
            End If
            If Not a_int_id_contacto = m_int_id_contacto Then
                m_db.AddInParameter(cmdActualizar, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            End If
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction, the command runs on that transaction's connection; without
                ' one, the Database opens and closes a connection of its own.
                If p_trn IsNot Nothing Then
                    existe = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    existe = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                rta = ex.Message
            End Try
            Return rta
        End Function

        ''' <summary>
        ''' Inserts a new row through ins_doc_documento_contacto and stores the returned key in
        ''' a_int_id. The uid and eid arguments are kept in the private fields, but the m_ snapshot
        ''' of the other columns is left unchanged. Returns an empty string on success, "No se
        ''' insertó el registro" when the result has no row, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

            If m_db Is Nothing Then
                Dim myConexion As New conexion
                m_db = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            End If
            Dim dtrConsulta As SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto")
            Dim rta As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmdInsertar, "@p_documento_contacto", DbType.String, a_str_documento_contacto)
            m_db.AddInParameter(cmdInsertar, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(cmdInsertar, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            ' The same user is recorded as both creator and last modifier.
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    dtrConsulta = m_db.ExecuteReader(cmdInsertar, p_trn)
                Else
                    dtrConsulta = m_db.ExecuteReader(cmdInsertar)
                End If

                ' The new key is read from column id of the first row. An empty result is reported
                ' as a failed insert rather than raised as an exception.
                If dtrConsulta.Read Then
                    a_int_id = dtrConsulta.Item("id")
                Else
                    rta = "No se insertó el registro"
                End If

            Catch ex As Exception
                rta = ex.Message
            Finally
                If dtrConsulta IsNot Nothing Then
                    If Not dtrConsulta.IsClosed Then
                        dtrConsulta.Close()
                    End If
                End If
            End Try
            Return rta
        End Function
        ''' <summary>
        ''' Sets the active flag of row a_int_id to a_bol_active through act_doc_documento_contacto.
        ''' Both batch methods call this inside their transaction and treat any non-empty return as
        ''' a reason to roll back; the error text here is prefixed with the class and method name.
        ''' </summary>
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
            Dim existe As Integer
            Dim rta As String = ""
            If m_db Is Nothing Then
                Dim myConexion As New conexion
                m_db = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            End If
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_contacto")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    existe = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    existe = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                rta = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return rta
        End Function

        '---- metodo que activa o desactiva un registro por su id
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            ' Shared form of f_strActivar that takes the id and flag as strings and builds its own
            ' Database, so it needs no instance; p_trn may be Nothing.
            Dim existe As Integer
            Dim rta As String = ""
            Dim myConexion As New conexion
            Dim m_db As Database = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_contacto")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric id such as "abc" throws to the caller
            ' instead of being returned as text; "12" becomes 12.
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False. Values such as "1", "", "false" or "no" all
            ' activate the row.
            m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn IsNot Nothing Then
                    existe = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    existe = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                rta = " - f_strActivarXID : " + ex.Message
            End Try
            Return rta
        End Function


        ''' <summary>
        ''' Returns all link rows visible for an eid, optionally filtered, ordered and narrowed to
        ''' chosen fields. Errors are rethrown as exceptions with the method name as a prefix.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_contactos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim cmd As DbCommand
            Dim myConexion As New conexion
            Dim db As Database = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)

            ' An empty eid selects sel_doc_documento_contactos with no eid parameter; any other
            ' value selects the _m variant and passes @p_eid.
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_doc_documento_contactos")
            Else
                cmd = db.GetSqlStringCommand("sel_doc_documento_contactos_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are added only when non-empty, so passing "" leaves
            ' that parameter off the command entirely.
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
                ds = db.ExecuteDataSet(cmd)
                ' Only the first result table is returned, renamed doc_documento_contacto.
                ds.Tables(0).TableName = "doc_documento_contacto"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_documento_contactos : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Uses the same eid switch as f_dttdoc_documento_contactos, calling the lis_ procedures
        ''' with no filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListadoc_documento_contactos(p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim cmd As DbCommand
            Dim myConexion As New conexion
            Dim db As Database = conexion.CrearBaseDatos(myConexion.f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_doc_documento_contactos")
            Else
                cmd = db.GetSqlStringCommand("lis_doc_documento_contactos_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            Try
                ds = db.ExecuteDataSet(cmd)
                ds.Tables(0).TableName = "doc_documento_contacto"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documento_contactos : " + ex.Message)
            End Try
        End Function


        '--- Funcion Enlazar Auxiliares
        Public Sub f_str_enlazarAuxiliares()
            ' Fills the two _aux strings for a_int_id from reg_doc_documento_contacto_aux. They
            ' are set only when the result is exactly one table with exactly one row; any other
            ' shape leaves their previous values unchanged.
            Dim ds As New DataSet
            Dim cmd As DbCommand

            cmd = m_db.GetSqlStringCommand("reg_doc_documento_contacto_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            Try
                ds = m_db.ExecuteDataSet(cmd)
                If ds.Tables.Count = 1 Then
                    If ds.Tables(0).Rows.Count = 1 Then
                        a_str_documento_aux = ds.Tables(0).Rows(0).Item("documento")
                        a_str_contacto_aux = ds.Tables(0).Rows(0).Item("contacto")
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub


        ' -- Funcion Actualizar Auxiliares
        Public Function f_strActualizar_doc_documento_contacto_aux(p_str_uid As String, p_str_documento_contacto_documento_documento As String, p_str_documento_contacto_documento_documento_codigo As String, p_int_documento_contacto_documento_documento_numero As Integer, p_str_documento_contacto_contacto_contacto As String, p_str_documento_contacto_contacto_contacto_codigo As String) As String
            ' Runs ins_doc_documento_contacto_aux with the same six parameters as
            ' f_strInsertar_doc_documento_contacto_aux, so both methods send an identical command.
            Dim ds As New DataSet
            Dim rta As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto_aux")
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento", DbType.String, p_str_documento_contacto_documento_documento)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento_codigo", DbType.String, p_str_documento_contacto_documento_documento_codigo)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento_numero", DbType.Int32, p_int_documento_contacto_documento_documento_numero)
            m_db.AddInParameter(cmd, "@p_documento_contacto_contacto_contacto", DbType.String, p_str_documento_contacto_contacto_contacto)
            m_db.AddInParameter(cmd, "@p_documento_contacto_contacto_contacto_codigo", DbType.String, p_str_documento_contacto_contacto_contacto_codigo)

            Try
                ds = m_db.ExecuteDataSet(cmd)
                ' The result is the v_count column of the first row of the last returned table,
                ' converted to a string. If no table or row comes back, the indexing throws and
                ' the exception message is returned instead, so callers can tell a count from an
                ' error only by its content.
                rta = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
                ds.Dispose()
            Catch ex As Exception
                rta = ex.Message
            End Try
            Return rta
        End Function


        ' -- Funcion Insertar Auxiliares
        Public Function f_strInsertar_doc_documento_contacto_aux(p_str_uid As String, p_str_documento_contacto_documento_documento As String, p_str_documento_contacto_documento_documento_codigo As String, p_int_documento_contacto_documento_documento_numero As Integer, p_str_documento_contacto_contacto_contacto As String, p_str_documento_contacto_contacto_contacto_codigo As String) As String
            ' Returns v_count from the last table or the exception message, in the same way as
            ' f_strActualizar_doc_documento_contacto_aux.
            Dim ds As New DataSet
            Dim rta As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento", DbType.String, p_str_documento_contacto_documento_documento)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento_codigo", DbType.String, p_str_documento_contacto_documento_documento_codigo)
            m_db.AddInParameter(cmd, "@p_documento_contacto_documento_documento_numero", DbType.Int32, p_int_documento_contacto_documento_documento_numero)
            m_db.AddInParameter(cmd, "@p_documento_contacto_contacto_contacto", DbType.String, p_str_documento_contacto_contacto_contacto)
            m_db.AddInParameter(cmd, "@p_documento_contacto_contacto_contacto_codigo", DbType.String, p_str_documento_contacto_contacto_contacto_codigo)

            Try
                ds = m_db.ExecuteDataSet(cmd)
                rta = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
                ds.Dispose()
            Catch ex As Exception
                rta = ex.Message
            End Try
            Return rta
        End Function

        'Funcion para actualizar los contactos de un documento especifico
        Public Function f_str_actualizarXdocumento(contacto() As Integer, p_int_iddocumento As Integer, p_str_eid As String, p_str_uid As String) As String
            ' Makes the active contacts of document p_int_iddocumento match the contacto array
            ' inside one transaction. Every existing link is first deactivated; then each wanted
            ' contact is either reactivated, if a row exists, or inserted. For example, existing
            ' links to contacts 5 and 7 with an array of {7, 9} leave 5 inactive, 7 active, and a
            ' new row for 9.
            Dim cn As DbConnection
            Dim trans As DbTransaction
            Dim rta As String = ""
            cn = m_db.CreateConnection
            Using cn
                cn.Open()
                trans = cn.BeginTransaction
                Try
                    ' The existing rows are read through the shared query, which opens its own
                    ' connection outside the transaction. For document 42 the filter is
                    ' [id_documento]=42, and the field list requests only id, id_contacto and
                    ' active.
                    Dim dt As DataTable = f_dttdoc_documento_contactos("[id_documento]=" & p_int_iddocumento, "", "id,[id_contacto],active", p_str_eid)
                    ' False is sent for every listed row, clearing all links before the wanted set
                    ' is applied.
                    a_bol_active = False
                    For Each Rw As DataRow In dt.Rows
                        a_int_id = Rw.Item("id")
                        rta &= f_strActivar(trans)
                    Next

                    For Each u As Integer In contacto
                        ' a_bol_active doubles as the found flag: it becomes True only when a row
                        ' for this contact exists, and that same True is the value f_strActivar
                        ' writes.
                        a_bol_active = False
                        For Each existentes As DataRow In dt.Rows
                            If u = existentes.Item("id_contacto") Then
                                a_bol_active = True
                                a_int_id = existentes.Item("id")
                                rta &= f_strActivar(trans)
                                Exit For
                            End If
                        Next

                        ' No row matched, so a new link is inserted and a_int_id is overwritten
                        ' with its key. Because dt is not reloaded, a contact that appears twice
                        ' in the array and has no existing row is inserted once per occurrence.
                        ' The insert also carries whatever a_str_documento_contacto currently
                        ' holds.
                        If Not a_bol_active Then
                            a_int_id_documento = p_int_iddocumento
                            a_int_id_contacto = u
                            rta &= f_strInsertar(p_str_uid, p_str_eid, trans)
                        End If
                    Next

                    ' rta concatenates every returned error text, so the work is committed only
                    ' when every call returned an empty string.
                    If rta = "" Then
                        trans.Commit()
                    Else
                        trans.Rollback()
                    End If
                Catch ex As Exception
                    ' An exception rolls back and appends its message; if the rollback itself
                    ' fails, its exception type and message are appended instead.
                    Try
                        trans.Rollback()
                        rta &= ex.Message
                    Catch ex2 As Exception
                        rta &= "Rollback Exception Type: " & ex2.GetType().ToString()
                        rta &= " - Message: " & ex2.Message
                    End Try
                Finally
                    ' The connection is closed here and disposed again when the Using block ends.
                    cn.Close()
                End Try
            End Using
            Return rta
        End Function

        'Funcion para actualizar los documentos de un contacto especifico
        Public Function f_str_actualizarXcontacto(documento() As Integer, p_int_idcontacto As Integer, p_str_eid As String, p_str_uid As String) As String
            ' Mirrors f_str_actualizarXdocumento with the roles swapped: the documents linked to
            ' contact p_int_idcontacto are deactivated, then each id in documento is reactivated
            ' or inserted. For example, existing documents 3 and 4 with an array of {4} leave 3
            ' inactive and 4 active, and insert nothing.
            Dim cn As DbConnection
            Dim trans As DbTransaction
            Dim rta As String = ""
            cn = m_db.CreateConnection
            Using cn
                cn.Open()
                trans = cn.BeginTransaction
                Try
                    ' For contact 8 the filter is [id_contacto]=8, and only id, id_documento and
                    ' active are requested.
                    Dim dt As DataTable = f_dttdoc_documento_contactos("[id_contacto]=" & p_int_idcontacto, "", "id,[id_documento],active", p_str_eid)
                    a_bol_active = False
                    For Each Rw As DataRow In dt.Rows
                        a_int_id = Rw.Item("id")
                        rta &= f_strActivar(trans)
                    Next

                    For Each u As Integer In documento
                        a_bol_active = False
                        For Each existentes As DataRow In dt.Rows
                            If u = existentes.Item("id_documento") Then
                                a_bol_active = True
                                a_int_id = existentes.Item("id")
                                rta &= f_strActivar(trans)
                                Exit For
                            End If
                        Next

                        ' No existing row links this document, so a new one is inserted,
                        ' overwriting a_int_id with its key; duplicates in the array are inserted
                        ' once per occurrence, as in the document-side method.
                        If Not a_bol_active Then
                            a_int_id_contacto = p_int_idcontacto
                            a_int_id_documento = u
                            rta &= f_strInsertar(p_str_uid, p_str_eid, trans)
                        End If
                    Next

                    ' Commits only when no call returned error text; otherwise every deactivation
                    ' and insert above is rolled back.
                    If rta = "" Then
                        trans.Commit()
                    Else
                        trans.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        trans.Rollback()
                        rta &= ex.Message
                    Catch ex2 As Exception
                        rta &= "Rollback Exception Type: " & ex2.GetType().ToString()
                        rta &= " - Message: " & ex2.Message
                    End Try
                Finally
                    cn.Close()
                End Try
            End Using
            Return rta
        End Function


        #End Region

        #Region "Funciones Auxiliares"

        #End Region

    End Class
End Namespace
