' Maps one link row between a profile id and a bloqueHome id, and reads and writes it only through
' stored procedures. Callers set the public a_ fields as working values, while the private m_
' fields keep the last loaded or saved values. f_strActualizar sends only the fields whose working
' value differs from that snapshot. The two bulk methods reuse a single instance inside one
' transaction: they deactivate every existing link for one side, reactivate the ids passed in, and
' insert the rest. Most instance methods report failure as returned message text, while the
' constructor, the listing methods and f_str_enlazarAuxiliares throw.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()> _
Public Class seg_perfil_bloqueHome
#Region "Propiedades"
    ''' <summary>
    ''' Working values that callers set before saving. With the defaults, a new instance has id 0
    ''' and active True until a load or insert replaces them.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_perfil_bloqueHome As String = ""
    Public a_int_id_perfil As Integer = 0
    ''' <summary>
    ''' This field and a_str_bloqueHome_aux are filled only by f_str_enlazarAuxiliares. No write
    ''' procedure in this class sends them.
    ''' </summary>
    Public a_str_perfil_aux As String = ""
    Public a_int_id_bloqueHome As Integer = 0
    Public a_str_bloqueHome_aux As String = ""

    ''' <summary>
    ''' Snapshot of the loaded values. The constructor that reads by id fills it, and f_strActualizar
    ''' refreshes it after a successful save.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_perfil_bloqueHome As String = ""
    Dim m_int_id_perfil As Integer = 0
    Dim m_str_perfil_aux As String = ""
    Dim m_int_id_bloqueHome As Integer = 0
    Dim m_str_bloqueHome_aux As String = ""

    ''' <summary>
    ''' uid and eid have no setter. They come from the id constructor or from the arguments of
    ''' f_strInsertar, and callers read them through the getters below.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Fixed at construction. It is sent as the modifying user on every write, and also as the
    ''' creating user on insert.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The connection object is not serialized, so a deserialized instance has m_db = Nothing until
    ''' f_strInsertar, f_strActualizar, f_strActivar or one of the re-sync methods re-creates it.
    ''' </summary>
    <NonSerialized()> Dim m_db As Database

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
    '---New seg_perfil_bloqueHome---
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Every snapshot field stays at its default. A later f_strActualizar therefore compares
        ' against defaults: if a_int_id_perfil is 5 and m_int_id_perfil is 0, the profile id is
        ' sent, and active stays unsent while both values are True.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id. The values go into both the working fields and the snapshot, so a
    ''' freshly loaded instance has no pending changes.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dtrResultado As SqlClient.SqlDataReader = Nothing
        Dim dbcComando As Common.DbCommand
        ' The command is created from text, then switched to StoredProcedure so that the text is
        ' run as a procedure name. The same pattern recurs in every method below.
        dbcComando = m_db.GetSqlStringCommand("reg_seg_perfil_bloqueHome")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtrResultado = m_db.ExecuteReader(dbcComando)
            ' When no row comes back, nothing is raised and every field keeps its default. A
            ' lookup of a missing id shows up as a_int_id staying 0.
            If dtrResultado.Read Then
                ' Each column is copied only when its runtime type is not DBNull. A null column
                ' leaves the default in place instead of failing the assignment.
                If dtrResultado("id").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id = dtrResultado("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If dtrResultado("uid").GetType().ToString <> "System.DBNull" Then
                    ' uid and eid have no working copy, so only the snapshot field is set.
                    Me.m_str_uid = dtrResultado("uid")
                End If
                If dtrResultado("eid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_eid = dtrResultado("eid")
                End If
                If dtrResultado("active").GetType().ToString <> "System.DBNull" Then
                    Me.a_bol_active = dtrResultado("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                If dtrResultado("perfil_bloqueHome").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_perfil_bloqueHome = dtrResultado("perfil_bloqueHome")
                    Me.m_str_perfil_bloqueHome = Me.a_str_perfil_bloqueHome
                End If
                If dtrResultado("id_perfil").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_perfil = dtrResultado("id_perfil")
                    Me.m_int_id_perfil = Me.a_int_id_perfil
                End If
                If dtrResultado("id_bloqueHome").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_bloqueHome = dtrResultado("id_bloqueHome")
                    Me.m_int_id_bloqueHome = Me.a_int_id_bloqueHome
                End If

            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally. The IsClosed check keeps the second
            ' call from acting on an already closed reader.
            If dtrResultado IsNot Nothing Then
                If Not dtrResultado.IsClosed Then dtrResultado.Close()
            End If
            ' The failure is rethrown as a plain Exception whose text carries the class name.
            ' Callers see the original error only as part of the message.
            Throw (New Exception(Me.GetType().Name + "- New   : " + ex.Message))
        Finally
            If dtrResultado IsNot Nothing Then
                If Not dtrResultado.IsClosed Then dtrResultado.Close()
            End If
        End Try
    End Sub
#End Region
#Region "Metodos"
    '---Metodo Actualizar---
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intReg As Integer
        Dim strResultado As String = ""
        Dim dbcComando As Common.DbCommand
        ' Re-creates the database object when it is Nothing, as it is after deserialization,
        ' because the field is not serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbcComando = m_db.GetSqlStringCommand("upd_seg_perfil_bloqueHome")
        dbcComando.CommandType = CommandType.StoredProcedure

        ' The id is always sent as the key, while the four fields below are sent only when
        ' changed. Example: the row loaded with id_perfil 3 and the caller sets 7, so
        ' @p_id_perfil=7 is added and the unchanged id_bloqueHome is not sent at all.
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)

        If Me.a_bol_active <> Me.m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)

        If Me.a_str_perfil_bloqueHome <> Me.m_str_perfil_bloqueHome Then m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome", DbType.String, Me.a_str_perfil_bloqueHome)

        If Me.a_int_id_perfil <> Me.m_int_id_perfil Then m_db.AddInParameter(dbcComando, "@p_id_perfil", DbType.Int32, Me.a_int_id_perfil)

        If Me.a_int_id_bloqueHome <> Me.m_int_id_bloqueHome Then m_db.AddInParameter(dbcComando, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id_bloqueHome)



        ' The modifying user is sent on every update, even when no data field changed.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                ' With a transaction, the command runs on that transaction's connection. Without
                ' one, the library opens and closes its own connection.
                intReg = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intReg = m_db.ExecuteNonQuery(dbcComando)
            End If
            ' The snapshot is refreshed only when the execute did not throw, so a failed call
            ' keeps the old values and a retry sends the same changes. intReg is not inspected, so
            ' zero affected rows still counts as success.
            Me.m_bol_active = Me.a_bol_active
            Me.m_str_perfil_bloqueHome = Me.a_str_perfil_bloqueHome
            Me.m_int_id_perfil = Me.a_int_id_perfil
            Me.m_int_id_bloqueHome = Me.a_int_id_bloqueHome

        Catch ex As Exception
            ' The raw message is returned with no prefix. An empty string means the update ran.
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    '---Metodo Insertar---
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Inserts a new row from the working fields and stores the id the procedure returns in
        ' a_int_id. The snapshot fields are not updated, so a later f_strActualizar on the same
        ' instance still sees id_perfil and id_bloqueHome as changed.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim dtrResultado As SqlClient.SqlDataReader = Nothing
        Dim dbcComando As Common.DbCommand
        dbcComando = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome")
        Dim strResultado As String = ""
        ' uid and eid are stored before execution, so they stay set on the instance even if the
        ' insert fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure

        ' The active flag is not among the insert parameters, so a_bol_active has no effect on the
        ' new row here.
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome", DbType.String, Me.a_str_perfil_bloqueHome)
        m_db.AddInParameter(dbcComando, "@p_id_perfil", DbType.Int32, Me.a_int_id_perfil)
        m_db.AddInParameter(dbcComando, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id_bloqueHome)
        ' The same user id is passed as both creator and modifier.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The procedure must return a result row with an "id" column. Its first row
                ' supplies the new key.
                dtrResultado = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtrResultado = m_db.ExecuteReader(dbcComando)
            End If

            If dtrResultado.Read Then
                Me.a_int_id = dtrResultado("id")
            Else
                ' A result with no rows is reported as a message, and a_int_id keeps its previous
                ' value.
                strResultado = "No se insertó el registro"
            End If

        Catch ex As Exception
            strResultado = ex.Message

        Finally
            ' Closing the reader here frees the connection. Inside the bulk methods, the same
            ' transaction's connection runs the next command right after this one.
            If dtrResultado IsNot Nothing Then
                If Not dtrResultado.IsClosed Then dtrResultado.Close()
            End If
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Sets the row identified by a_int_id to a_bol_active. It sends only id, flag and user, and it
    ''' leaves the snapshot untouched, so m_bol_active may then differ from the stored row.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intReg As Integer
        Dim strResultado As String = ""
        Dim dbcComando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbcComando = m_db.GetSqlStringCommand("act_seg_perfil_bloqueHome")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intReg = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intReg = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name. An empty result means
            ' success, which the bulk methods depend on when they concatenate results.
            strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Static form of f_strActivar that needs no instance and creates its own database object. The
    ''' id arrives as text and is converted before the Try, so a non-numeric id throws instead of
    ''' being returned as a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim intReg As Integer
        Dim strResultado As String = ""
        Dim dbcComando As Common.DbCommand
        dbcComando = db.GetSqlStringCommand("act_seg_perfil_bloqueHome")
        dbcComando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact text "0" deactivates. Any other value, such as "1", "" or "false", sends
        ' True.
        db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intReg = db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intReg = db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            ' Unlike the instance version, this prefix carries no class name.
            strResultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return strResultado
    End Function

    Public Shared Function f_dttseg_perfil_bloqueHomes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        '---funcion que se va a dedicar a listarnos los datos y a colocarlos en la data table, devuelve la table en donde estan todos los datos listados---
        Dim dttDatos As New DataSet
        Dim dbcComando As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("sel_seg_perfil_bloqueHomes")
        Else
            dbcComando = db.GetSqlStringCommand("sel_seg_perfil_bloqueHomes_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        'EN lugar de insertar Sql stringcomand insertamos el storeprocedure 
        dbcComando.CommandType = CommandType.StoredProcedure

        ' The filter text is passed through unchanged. The bulk methods below build it as, for
        ' example, "[id_perfil]=5".
        If p_str_filtro <> "" Then
            db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ' The procedure is expected to return at least one table. A failure is rethrown with
            ' the method name prefixed.
            dttDatos = db.ExecuteDataSet(dbcComando)
            dttDatos.Tables(0).TableName = "seg_perfil_bloqueHome"
            Return dttDatos.Tables(0)
        Catch ex As Exception
            Throw (New Exception("f_dttseg_perfil_bloqueHomes : " + ex.Message))
        End Try
    End Function

    'Lista de seg_perfil_bloqueHomes, funcion para listas los datos en la tabla por llave
    Public Shared Function f_dttListaseg_perfil_bloqueHomes(ByVal p_str_eid As String) As DataTable
        ' Same eid-based choice between the plain and the _m procedure as
        ' f_dttseg_perfil_bloqueHomes, without filter, order or field parameters.
        Dim dttDatos As New DataSet
        Dim dbcComando As Common.DbCommand

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("lis_seg_perfil_bloqueHomes")
        Else
            dbcComando = db.GetSqlStringCommand("lis_seg_perfil_bloqueHomes_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dttDatos = db.ExecuteDataSet(dbcComando)
            dttDatos.Tables(0).TableName = "seg_perfil_bloqueHome"
            Return dttDatos.Tables(0)
        Catch ex As Exception
            Throw (New Exception(" - f_dttListaseg_perfil_bloqueHomes : " + ex.Message))
        End Try
    End Function

    '---Metodos relaciones---
    Public Sub f_str_enlazarAuxiliares()
        Dim dttResultado As New DataSet
        Dim dbcComando As Common.DbCommand

        ' Reads the display names for the linked profile and bloqueHome of a_int_id. They are
        ' copied only when exactly one table with exactly one row comes back, otherwise the aux
        ' fields keep their previous values.
        dbcComando = m_db.GetSqlStringCommand("reg_seg_perfil_bloqueHome_aux")

        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dttResultado = m_db.ExecuteDataSet(dbcComando)
            If dttResultado.Tables.Count = 1 Then
                If dttResultado.Tables(0).Rows.Count = 1 Then
                    Me.a_str_perfil_aux = dttResultado.Tables(0).Rows(0)("perfil")
                    Me.a_str_bloqueHome_aux = dttResultado.Tables(0).Rows(0)("bloqueHome")
                End If
            End If

        Catch ex As Exception
            Throw (New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message))
        End Try
    End Sub


    ''' <summary>
    ''' Runs the same ins_ aux procedure, with the same parameters, as
    ''' f_strInsertar_seg_perfil_bloqueHome_aux. It works only from its arguments and touches no
    ''' field of the instance.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_bloqueHome_aux(ByVal p_str_uid As String,
                                                        ByVal p_str_perfil_bloqueHome_perfil_perfil As String,
                                                        ByVal p_str_perfil_bloqueHome_perfil_perfil_codigo As String,
                                                        ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome As String,
                                                        ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo As String
                                                        ) As String
        Dim dttDatos As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando As Common.DbCommand

        dbcComando = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_perfil_perfil", DbType.String, p_str_perfil_bloqueHome_perfil_perfil)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_perfil_perfil_codigo", DbType.String, p_str_perfil_bloqueHome_perfil_perfil_codigo)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo)

        Try
            dttDatos = m_db.ExecuteDataSet(dbcComando)

            ' The result is the "v_count" value of the first row of the last returned table,
            ' converted to text. On failure the exception message comes back in the same string.
            strResultado = dttDatos.Tables(dttDatos.Tables.Count - 1).Rows(0).Item("v_count")
            dttDatos.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Passes the uid and the profile and bloqueHome texts and codes to the aux insert procedure.
    ''' It returns "v_count" from the last result table, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_bloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_perfil_bloqueHome_perfil_perfil As String, ByVal p_str_perfil_bloqueHome_perfil_perfil_codigo As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo As String) As String
        Dim dttDatos As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando As Common.DbCommand

        dbcComando = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_perfil_perfil", DbType.String, p_str_perfil_bloqueHome_perfil_perfil)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_perfil_perfil_codigo", DbType.String, p_str_perfil_bloqueHome_perfil_perfil_codigo)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome)
        m_db.AddInParameter(dbcComando, "@p_perfil_bloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo)

        Try
            dttDatos = m_db.ExecuteDataSet(dbcComando)

            strResultado = dttDatos.Tables(dttDatos.Tables.Count - 1).Rows(0).Item("v_count")
            dttDatos.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Makes the set of active bloqueHome links for one profile match the given array. Example: the
    ''' existing rows are (id 10, bloque 1) and (id 11, bloque 2), and the array is {2,3}. Rows 10
    ''' and 11 are deactivated, 11 is reactivated, and a new row for profile p_int_idperfil with
    ''' bloque 3 is inserted.
    ''' </summary>
    Public Function f_str_actualizarXperfil(ByVal bloqueHome() As Integer, ByVal p_int_idperfil As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim trn As Common.DbTransaction
        Dim strResultado As String = ""
        ' One connection and one transaction are passed to every f_strActivar and f_strInsertar
        ' call, so all the writes commit or roll back together.
        Using con As Common.DbConnection = m_db.CreateConnection()
            con.Open()
            trn = con.BeginTransaction
            ' The current links are read through f_dttseg_perfil_bloqueHomes, which opens its own
            ' connection. This read happens outside trn, before any write.
            Try
                'Recorremos los registros del perfil_bloqueHome para actualizar el estado
                Dim dt_seg_perfil_bloqueHomes As DataTable = f_dttseg_perfil_bloqueHomes("[id_perfil]=" & p_int_idperfil, "", "id,[id_bloqueHome],active", p_str_eid)

                ' a_bol_active does two jobs: it is the value f_strActivar sends, and in the
                ' second loop it marks whether a matching row was found.
                Me.a_bol_active = False
                For Each row As DataRow In dt_seg_perfil_bloqueHomes.Rows
                    ' a_int_id is overwritten for each row, so the instance no longer points at
                    ' the row it was loaded or constructed with.
                    Me.a_int_id = row("id")
                    ' f_strActivar and f_strInsertar report failures as text, not exceptions.
                    ' Their messages are appended here, and any message rolls the transaction back.
                    strResultado = strResultado & Me.f_strActivar(trn)
                Next

                ' The table was read once before this loop and does not include rows inserted
                ' during it. An unmatched id listed twice is therefore inserted twice, and a
                ' matched id listed twice is reactivated twice.
                For Each int_idBloqueHome As Integer In bloqueHome
                    Me.a_bol_active = False
                    For Each row As DataRow In dt_seg_perfil_bloqueHomes.Rows
                        If int_idBloqueHome = row("id_bloqueHome") Then
                            Me.a_bol_active = True
                            Me.a_int_id = row("id")
                            strResultado = strResultado & Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' Still False here only when no existing row matched. A match sets it True
                    ' before the Exit For.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_perfil = p_int_idperfil
                        Me.a_int_id_bloqueHome = int_idBloqueHome
                        ' On success, f_strInsertar sets a_int_id to the new row's id.
                        strResultado = strResultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' The commit is reached only when nothing threw and no message came back.
                If strResultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' The rollback sits in its own Try, so a rollback failure is appended to the
                ' returned text instead of escaping.
                Try
                    trn.Rollback()
                    strResultado = strResultado + ex.Message
                Catch exRollback As Exception
                    strResultado = strResultado + "Rollback Exception Type: " + exRollback.GetType().ToString
                    strResultado = strResultado + " - Message: " + exRollback.Message
                End Try
            Finally
                ' The connection is closed here, and the Using block disposes it as well.
                con.Close()
            End Try
        End Using
        Return strResultado
    End Function

    ''' <summary>
    ''' Same procedure as f_str_actualizarXperfil with the roles swapped. It deactivates every link
    ''' of one bloqueHome, reactivates the profiles in the array that already have a row, and
    ''' inserts links for the rest.
    ''' </summary>
    Public Function f_str_actualizarXbloqueHome(ByVal perfil() As Integer, ByVal p_int_idbloqueHome As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim trn As Common.DbTransaction
        Dim strResultado As String = ""
        Using con As Common.DbConnection = m_db.CreateConnection()
            con.Open()
            trn = con.BeginTransaction
            Try
                'Recorremos los registros del bloqueHome_perfil para actualizar el estado
                Dim dt_seg_perfil_bloqueHomes As DataTable = f_dttseg_perfil_bloqueHomes("[id_bloqueHome]=" & p_int_idbloqueHome, "", "id,[id_perfil],active", p_str_eid)

                Me.a_bol_active = False
                For Each row As DataRow In dt_seg_perfil_bloqueHomes.Rows
                    Me.a_int_id = row("id")
                    strResultado = strResultado & Me.f_strActivar(trn)
                Next

                ' The found flag is reset for each profile id. The existing rows read above are
                ' searched for a match on id_perfil.
                For Each int_idPerfil As Integer In perfil
                    Me.a_bol_active = False
                    For Each row As DataRow In dt_seg_perfil_bloqueHomes.Rows
                        If int_idPerfil = row("id_perfil") Then
                            Me.a_bol_active = True
                            Me.a_int_id = row("id")
                            strResultado = strResultado & Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' No existing link matched, so a new row is inserted for this bloqueHome and
                    ' profile on the same transaction.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_bloqueHome = p_int_idbloqueHome
                        Me.a_int_id_perfil = int_idPerfil
                        strResultado = strResultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' The returned string is the concatenation of every message collected. It is empty
                ' only when the transaction was committed.
                If strResultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    strResultado = strResultado + ex.Message
                Catch exRollback As Exception
                    strResultado = strResultado + "Rollback Exception Type: " + exRollback.GetType().ToString
                    strResultado = strResultado + " - Message: " + exRollback.Message
                End Try
            Finally
                con.Close()
            End Try
        End Using
        Return strResultado
    End Function
#End Region
End Class
End Namespace
