' Reads and writes evaluation records through stored procedures using the Enterprise Library
' Database object built from the connection string supplied by conexion. An instance holds two
' copies of each column: public a_ fields that callers edit and private m_ fields that keep the
' values as loaded, so f_strActualizar can send only the columns whose a_ value differs. Build an
' instance with an id to load a record, or with only the user id to prepare an insert. The m_db
' created in the constructor then serves every instance method, with a_int_id as the key. Shared
' methods build their own Database on each call. Some methods throw wrapped exceptions while
' others return an error text that is empty on success.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data.SqlCe
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Binary serialization skips m_db, so a deserialized copy has m_db set to Nothing; of the
    ''' instance methods only f_strInsertar recreates it when it is missing.
    ''' </summary>
    <Serializable()>
    Public Class doc_evaluacion
        '--------------------------------------------------------
        ' PROPIEDADES DE COLUMNAS DE TABLA EN BASE DE DATOS
        '--------------------------------------------------------
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Caller-editable column values. a_int_id is the key that every instance command sends.
        ''' a_str_subTipodocumento_aux is filled only by f_str_enlazarAuxiliares and is never
        ''' written back.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_evaluacion As String = ""
        Public a_str_evaluacion_codigo As String = ""
        Public a_bol_activa As Boolean = True
        Public a_int_id_subTipodocumento As Integer = 0
        Public a_str_subTipodocumento_aux As String = ""

        '--------------------------------------------------------
        ' PROPIEDADES DE COLUMNAS DE TABLA EN BASE DE DATOS
        '--------------------------------------------------------
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' Snapshot of the loaded values, set only by the loading constructor. Neither
        ''' f_strActualizar nor f_strInsertar refreshes it, so later updates still compare against
        ''' the loaded values and resend every column that differs from them.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_evaluacion As String = ""
        Private m_str_evaluacion_codigo As String = ""
        Private m_bol_activa As Boolean = True
        Private m_int_id_subTipodocumento As Integer = 0
        Private m_str_subTipodocumento_aux As String = ""

        ''' <summary>
        ''' uid and eid come from the loaded row or from the f_strInsertar arguments. The user id is
        ''' sent as the modifier, and as the creator on insert.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Excluded from serialization because a Database connection object cannot be carried
        ''' across.
        ''' </summary>
        <NonSerialized()> Private m_db As Database



        ''' <summary>
        ''' Runs mob_evaluaciones for a subtype and user pair and returns the whole DataSet with
        ''' every table the procedure produced. Unlike the other shared readers, it does not pick or
        ''' rename a table.
        ''' </summary>
        Public Shared Function f_dts_evaluacionesXsubtipoDocumento(p_int_idSubtipoDocumento As Integer, p_int_idUsuario As Integer) As DataSet
            Dim o_dts As DataSet
            Dim o_dbc As DbCommand
            Dim cnx = New conexion
            ' Each call builds a new Database from the current connection string, so no instance
            ' state is involved.
            Dim db As Database = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            o_dbc = db.GetSqlStringCommand("mob_evaluaciones")
            o_dbc.CommandType = CommandType.StoredProcedure
            db.AddInParameter(o_dbc, "@p_idSubtipoDocumento", DbType.Int32, p_int_idSubtipoDocumento)
            db.AddInParameter(o_dbc, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
            Dim str_error As String = ""
            Try
                o_dts = db.ExecuteDataSet(o_dbc)
            Catch ex As Exception
                ' Only the message text is carried into the new exception, prefixed with the
                ' method name.
                Throw New Exception("f_dts_evaluacionesXsubtipoDocumento : " & ex.Message)
            End Try
            Return o_dts
        End Function

        ''' <summary>
        ''' Read-only access to values that are set only inside the class.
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
        ''' <summary>
        ''' Constructor for a record not yet stored: nothing is loaded, so every field keeps its
        ''' default and a_int_id stays 0 until f_strInsertar sets it.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            Dim cnx As New conexion
            m_db = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the record with the given id from the first row of reg_doc_evaluacion. If no row
        ''' comes back, no error is raised and all fields keep their defaults, including a_int_id =
        ''' 0.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim objDts As DataSet
            Dim cnx As New conexion
            m_db = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            Dim o_drd As SqlClient.SqlDataReader = Nothing
            Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("reg_doc_evaluacion")
            o_dbc.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, p_id)
            Try
                o_drd = m_db.ExecuteReader(o_dbc)
                If o_drd.Read() Then
                    ' DBNull is detected by type name, and a null column leaves the field at its
                    ' default. Each non-null value goes to both the a_ and the m_ copy, so right
                    ' after loading f_strActualizar sees no pending changes.
                    If Not o_drd("id").GetType().ToString() = "System.DBNull" Then
                        a_int_id = o_drd("id")
                        m_int_id = a_int_id
                    End If
                    If Not o_drd("uid").GetType().ToString() = "System.DBNull" Then
                        ' uid and eid have no public copy and can only be read through
                        ' f_str_getUid and f_str_getEid.
                        m_str_uid = o_drd("uid")
                    End If
                    If Not o_drd("eid").GetType().ToString() = "System.DBNull" Then
                        m_str_eid = o_drd("eid")
                    End If
                    If Not o_drd("active").GetType().ToString() = "System.DBNull" Then
                        a_bol_active = o_drd("active")
                        m_bol_active = a_bol_active
                    End If
                    If Not o_drd("evaluacion").GetType().ToString() = "System.DBNull" Then
                        a_str_evaluacion = o_drd("evaluacion")
                        m_str_evaluacion = a_str_evaluacion
                    End If
                    If Not o_drd("evaluacion_codigo").GetType().ToString() = "System.DBNull" Then
                        a_str_evaluacion_codigo = o_drd("evaluacion_codigo")
                        m_str_evaluacion_codigo = a_str_evaluacion_codigo
                    End If
                    If Not o_drd("activa").GetType().ToString() = "System.DBNull" Then
                        a_bol_activa = o_drd("activa")
                        m_bol_activa = a_bol_activa
                    End If
                    If Not o_drd("id_subTipodocumento").GetType().ToString() = "System.DBNull" Then
                        a_int_id_subTipodocumento = o_drd("id_subTipodocumento")
                        m_int_id_subTipodocumento = a_int_id_subTipodocumento
                    End If

                End If
            Catch ex As Exception
                ' Closes the reader before rethrowing. The Finally block checks IsClosed, so it
                ' does not close the reader a second time.
                If Not o_drd Is Nothing Then
                    If Not o_drd.IsClosed Then
                        o_drd.Close()
                    End If
                End If
                ' The message is prefixed with the runtime type name, which also names a derived
                ' class if one is used.
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
            Finally
                If Not o_drd Is Nothing Then
                    If Not o_drd.IsClosed Then
                        o_drd.Close()
                    End If
                End If
            End Try

        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_Retorno As Integer
            Dim msgError As String = ""
            Dim o_dbc As DbCommand
            o_dbc = m_db.GetSqlStringCommand("upd_doc_evaluacion")
            o_dbc.CommandType = CommandType.StoredProcedure

            '--------------------------------------------------------
            ' LLAVE PRIMARIA DE TABLA EN BASE DE DATOS
            '--------------------------------------------------------
            m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, a_int_id)

            '--------------------------------------------------------
            ' VALORES NUEVOS PARA ACTUALIZAR EN BASE DE DATOS
            '--------------------------------------------------------
            If a_bol_active <> m_bol_active Then
                ' Each column below is added only when its a_ value differs from the loaded m_
                ' value, so unchanged columns are left out of the call entirely.
                m_db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, a_bol_active)
            End If

            If a_str_evaluacion <> m_str_evaluacion Then
                m_db.AddInParameter(o_dbc, "@p_evaluacion", DbType.String, a_str_evaluacion)
            End If

            If a_str_evaluacion_codigo <> m_str_evaluacion_codigo Then
                m_db.AddInParameter(o_dbc, "@p_evaluacion_codigo", DbType.String, a_str_evaluacion_codigo)
            End If

            If a_bol_activa <> m_bol_activa Then
                m_db.AddInParameter(o_dbc, "@p_activa", DbType.Boolean, a_bol_activa)
            End If

            If a_int_id_subTipodocumento <> m_int_id_subTipodocumento Then
                m_db.AddInParameter(o_dbc, "@p_id_subTipodocumento", DbType.Int32, a_int_id_subTipodocumento)
            End If


            ' The modifier is sent on every update, even when no column changed.
            m_db.AddInParameter(o_dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction the command runs on the caller's transaction, and commit or
                ' rollback stays with the caller. Without one it runs on its own connection.
                If Not p_trn Is Nothing Then
                    int_Retorno = m_db.ExecuteNonQuery(o_dbc, p_trn)
                Else
                    int_Retorno = m_db.ExecuteNonQuery(o_dbc)
                End If
            Catch ex As Exception
                ' Failures are not thrown, so callers must treat any non-empty return as an error.
                msgError = ex.Message
            End Try
            Return msgError
        End Function
        ''' <summary>
        ''' Inserts through ins_doc_evaluacion with every editable column whether or not it changed,
        ''' except a_bol_active, which is not sent. The new id is read from the first returned row
        ''' into a_int_id. Returns an empty string on success.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' m_db can be Nothing here, for example on a deserialized instance, so it is rebuilt
            ' from the connection string.
            If m_db Is Nothing Then
                Dim cnx As New conexion
                m_db = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            End If

            Dim o_drd As SqlClient.SqlDataReader = Nothing
            Dim o_dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_evaluacion")
            Dim msgError As String = ""
            ' uid and eid are stored before the call runs, so they stay on the instance even when
            ' the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            o_dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(o_dbc, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(o_dbc, "@p_eid", DbType.String, m_str_eid)

            '--------------------------------------------------------
            ' VALORES NUEVOS PARA ACTUALIZAR EN BASE DE DATOS
            '--------------------------------------------------------
            m_db.AddInParameter(o_dbc, "@p_evaluacion", DbType.String, a_str_evaluacion)
            m_db.AddInParameter(o_dbc, "@p_evaluacion_codigo", DbType.String, a_str_evaluacion_codigo)
            m_db.AddInParameter(o_dbc, "@p_activa", DbType.Boolean, a_bol_activa)
            m_db.AddInParameter(o_dbc, "@p_id_subTipodocumento", DbType.Int32, a_int_id_subTipodocumento)
            ' The same user id is sent as both the creator and the modifier.
            m_db.AddInParameter(o_dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    o_drd = m_db.ExecuteReader(o_dbc, p_trn)
                Else
                    o_drd = m_db.ExecuteReader(o_dbc)
                End If
                ' When no row is returned, the insert is reported as not done, and a_int_id keeps
                ' its previous value.
                If o_drd.Read Then
                    ' The id column is converted implicitly to Integer. A DBNull here throws, and
                    ' the catch below turns that into the returned message.
                    a_int_id = o_drd("id")
                Else
                    msgError = "No se insertó el registro"
                End If
            Catch ex As Exception
                msgError = ex.Message
            Finally
                ' The reader is closed on every path, including when the command runs on the
                ' caller's transaction.
                If Not o_drd Is Nothing Then
                    If Not o_drd.IsClosed Then
                        o_drd.Close()
                    End If
                End If
            End Try
            Return msgError
        End Function
        ''' <summary>
        ''' Sends a_bol_active for a_int_id through act_doc_evaluacion without comparing it to the
        ''' loaded value, so the flag is always written. The returned error text is prefixed with
        ''' the type and method name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_Retorno As Integer
            Dim msgError As String = ""

            Dim o_dbc As DbCommand
            o_dbc = m_db.GetSqlStringCommand("act_doc_evaluacion")
            o_dbc.CommandType = CommandType.StoredProcedure

            '--------------------------------------------------------
            ' LLAVE PRIMARIA DE TABLA EN BASE DE DATOS
            '--------------------------------------------------------
            m_db.AddInParameter(o_dbc, "@p_id", DbType.Int32, a_int_id)

            '--------------------------------------------------------
            ' VALORES NUEVOS PARA ACTUALIZAR EN BASE DE DATOS
            '--------------------------------------------------------
            m_db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, a_bol_active)

            m_db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    int_Retorno = m_db.ExecuteNonQuery(o_dbc, p_trn)
                Else
                    int_Retorno = m_db.ExecuteNonQuery(o_dbc)
                End If
            Catch ex As Exception
                msgError = Me.GetType.Name & " - f_strActivar : " & ex.Message
            End Try

            Return msgError
        End Function
        ''' <summary>
        ''' Shared form of f_strActivar that takes the id and flag as strings and needs no loaded
        ''' instance. p_trn must be given but may be Nothing, in which case the command runs on its
        ''' own connection.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                    ByVal p_bol_active As String, _
                                    ByVal p_int_idUsuario As Integer, _
                                    ByVal p_trn As DbTransaction) _
                            As String

            Dim int_Retorno As Integer
            Dim msgError As String = ""
            Dim cnx As New conexion
            Dim db As Database = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            Dim o_dbc As DbCommand
            o_dbc = db.GetSqlStringCommand("act_doc_evaluacion")
            o_dbc.CommandType = CommandType.StoredProcedure

            '--------------------------------------------------------
            ' LLAVE PRIMARIA DE TABLA EN BASE DE DATOS
            '--------------------------------------------------------
            db.AddInParameter(o_dbc, "@p_id", DbType.Int32, CInt(p_int_id))

            '--------------------------------------------------------
            ' VALORES NUEVOS PARA ACTUALIZAR EN BASE DE DATOS
            '--------------------------------------------------------
            db.AddInParameter(o_dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))


            db.AddInParameter(o_dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    int_Retorno = db.ExecuteNonQuery(o_dbc, p_trn)
                Else
                    int_Retorno = db.ExecuteNonQuery(o_dbc)
                End If
            Catch ex As Exception
                ' Unlike f_strActivar, the message carries no type name, only the method label.
                msgError = " - f_strActivarXID : " & ex.Message
            End Try

            Return msgError
        End Function
        Public Shared Function f_dttdoc_evaluaciones(ByVal p_str_filtro As String, _
                                    ByVal p_str_orden As String, _
                                    ByVal p_str_campos As String, _
                                    ByVal p_str_eid As String) _
                            As DataTable
            Dim dts_Datos As New DataSet
            Dim o_dbc As DbCommand
            Dim cnx As New conexion
            Dim db As Database = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())
            If p_str_eid = "" Then
                o_dbc = db.GetSqlStringCommand("sel_doc_evaluaciones")
            Else
                o_dbc = db.GetSqlStringCommand("sel_doc_evaluaciones_m")
                db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            o_dbc.CommandType = CommandType.StoredProcedure

            ' Filter, order and fields are sent only when non-empty, so an empty argument leaves
            ' that parameter out of the call.
            If p_str_filtro <> "" Then
                db.AddInParameter(o_dbc, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If p_str_orden <> "" Then
                db.AddInParameter(o_dbc, "@p_orden", DbType.String, p_str_orden)
            End If

            If p_str_campos <> "" Then
                db.AddInParameter(o_dbc, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                dts_Datos = db.ExecuteDataSet(o_dbc)
                ' The first result table is renamed "doc_evaluacion" and returned. When the
                ' procedure yields no table, Tables(0) throws, and the error is rethrown with the
                ' method prefix.
                dts_Datos.Tables(0).TableName = "doc_evaluacion"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_evaluaciones : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Unfiltered listing that chooses its procedure from eid the same way and takes no other
        ''' parameters.
        ''' </summary>
        Public Shared Function f_dttListadoc_evaluaciones(ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim o_dbc As DbCommand
            Dim cnx As New conexion
            Dim db As Database = conexion.CrearBaseDatos(cnx.f_str_cadenaConexion())

            If p_str_eid = "" Then
                o_dbc = db.GetSqlStringCommand("lis_doc_evaluaciones")
            Else
                o_dbc = db.GetSqlStringCommand("lis_doc_evaluaciones_m")
                db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            o_dbc.CommandType = CommandType.StoredProcedure
            Try
                dts_Datos = db.ExecuteDataSet(o_dbc)
                dts_Datos.Tables(0).TableName = "doc_evaluacion"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_evaluaciones : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills a_str_subTipodocumento_aux from reg_doc_evaluacion_aux for a_int_id. It assigns a
        ''' value only when exactly one table with exactly one row comes back, so zero or several
        ''' rows leave the earlier value in place. It returns nothing.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts As New DataSet
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_evaluacion_aux")

            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)

            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
                    ' A DBNull in subTipodocumento cannot be converted to String, so it throws and
                    ' is rethrown with the method prefix.
                    a_str_subTipodocumento_aux = dts.Tables(0).Rows(0).Item("subTipodocumento")

                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Returns the rows tied to this evaluation's id from sel_doc_preguntasXevaluacion, or from
        ''' its _m variant when eid is non-empty. It relies on a_int_id, so a record that was never
        ''' loaded or inserted queries with id 0.
        ''' </summary>
        Public Function f_dtt_preguntas(ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim o_dbc As DbCommand

            If p_str_eid = "" Then
                o_dbc = m_db.GetSqlStringCommand("sel_doc_preguntasXevaluacion")
            Else
                o_dbc = m_db.GetSqlStringCommand("sel_doc_preguntasXevaluacion_m")
                m_db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            o_dbc.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(o_dbc, "@p_id_evaluacion", DbType.Int32, a_int_id)

            Try
                dts_Datos = m_db.ExecuteDataSet(o_dbc)
                ' The table gets the same name as the evaluation listings. Callers that put
                ' several results into one DataSet must rename it to avoid a name clash.
                dts_Datos.Tables(0).TableName = "doc_evaluacion"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                ' The error label reads f_dttpregunta, not the method's own name, so search for
                ' that text when tracing this error.
                Throw New Exception(Me.GetType.Name & " - f_dttpregunta : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern as f_dtt_preguntas, for sel_doc_documento_evaluacionesXevaluacion and its
        ''' _m variant, keyed by a_int_id.
        ''' </summary>
        Public Function f_dtt_documento_evaluaciones(ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim o_dbc As DbCommand

            If p_str_eid = "" Then
                o_dbc = m_db.GetSqlStringCommand("sel_doc_documento_evaluacionesXevaluacion")
            Else
                o_dbc = m_db.GetSqlStringCommand("sel_doc_documento_evaluacionesXevaluacion_m")
                m_db.AddInParameter(o_dbc, "@p_eid", DbType.String, p_str_eid)
            End If

            o_dbc.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(o_dbc, "@p_id_evaluacion", DbType.Int32, a_int_id)

            Try
                dts_Datos = m_db.ExecuteDataSet(o_dbc)
                dts_Datos.Tables(0).TableName = "doc_evaluacion"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_dttdocumento_evaluacion : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Calls ins_doc_evaluacion_aux with the given uid, evaluation texts and subtype texts. It
        ''' uses no instance field except m_db. The return is the v_count value converted to String,
        ''' or an exception message, so on success it is not empty and the caller must tell the two
        ''' apart.
        ''' </summary>
        Public Function f_strActualizar_doc_evaluacion_aux(
            p_str_uid As String, _
            p_str_evaluacion As String, _
            p_str_evaluacion_codigo As String, _
            p_str_evaluacion_subtipoDocumento_subtipoDocumento As String, _
            p_str_evaluacion_subtipoDocumento_subtipoDocumento_codigo As String) _
            As String

            Dim dts As New DataSet
            Dim str_Error As String = ""

            Dim dbCmd As DbCommand

            dbCmd = m_db.GetSqlStringCommand("ins_doc_evaluacion_aux")
            dbCmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCmd, "@p_evaluacion", DbType.String, p_str_evaluacion)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_codigo", DbType.String, p_str_evaluacion_codigo)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_subtipoDocumento_subtipoDocumento", DbType.String, p_str_evaluacion_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_evaluacion_subtipoDocumento_subtipoDocumento_codigo)

            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                ' The last result table is read, so any earlier result sets are skipped. With two
                ' tables, Tables(1) is used. No table gives Tables(-1), and a table with no rows
                ' fails at Rows(0); both are caught and returned as a message.
                str_Error = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path.
                dts.Dispose()

            Catch ex As Exception
                str_Error = ex.Message
            End Try

            Return str_Error
        End Function

        ''' <summary>
        ''' Sends the same procedure and the same parameters as f_strActualizar_doc_evaluacion_aux,
        ''' so for equal inputs both methods behave identically and return the same v_count text.
        ''' </summary>
        Public Function f_strInsertar_doc_evaluacion_aux(
               p_str_uid As String, _
               p_str_evaluacion As String, _
               p_str_evaluacion_codigo As String, _
               p_str_evaluacion_subtipoDocumento_subtipoDocumento As String, _
               p_str_evaluacion_subtipoDocumento_subtipoDocumento_codigo As String) _
               As String
            Dim dts As New DataSet
            Dim str_Error As String = ""
            Dim dbCmd As DbCommand
            dbCmd = m_db.GetSqlStringCommand("ins_doc_evaluacion_aux")
            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCmd, "@p_evaluacion", DbType.String, p_str_evaluacion)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_codigo", DbType.String, p_str_evaluacion_codigo)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_subtipoDocumento_subtipoDocumento", DbType.String, p_str_evaluacion_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(dbCmd, "@p_evaluacion_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_evaluacion_subtipoDocumento_subtipoDocumento_codigo)
            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                str_Error = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
                dts.Dispose()
            Catch ex As Exception
                str_Error = ex.Message
            End Try
            Return str_Error
        End Function

    End Class

End Namespace
