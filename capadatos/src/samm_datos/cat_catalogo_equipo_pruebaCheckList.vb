' Reads and writes rows that link a catalog equipment item to a check-list test, entirely through
' stored procedures called by name through an Enterprise Library Database. An instance holds
' editable public a_ values and private m_ copies of the values as loaded, so an update sends only
' the columns that changed. Records are built empty for insertion or loaded by id, then updated,
' activated or inserted, and each call can join a caller's transaction. The shared methods list
' rows without an instance. The two bulk methods read the current links for one side and then, in
' one transaction, deactivate them all, reactivate the requested ones and insert the missing ones.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common


Namespace capadatos.samm_datos
<Serializable()>
Public Class cat_catalogo_equipo_pruebaCheckList

    ''' <summary>
    ''' Working values that callers read and edit; the two _aux strings are filled only by
    ''' f_str_enlazarAuxiliares and are never sent to the database.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean  = True
    Public a_str_catalogo_equipo_pruebaCheckList As String = ""
    Public a_int_id_pruebaCheckList As Integer = 0
    Public a_str_pruebaCheckList_aux As String = ""
    Public a_int_id_catalogo_equipo As Integer = 0
    Public a_str_catalogo_equipo_aux As String = ""
    
    ''' <summary>
    ''' Copies of the values read by the id constructor; f_strActualizar compares each a_ field with
    ''' its copy to decide which parameters to send, and no method here refreshes these copies after
    ''' an update or insert.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean  = True
    Private m_str_catalogo_equipo_pruebaCheckList As String = ""
    Private m_int_id_pruebaCheckList As Integer = 0
    Private m_str_pruebaCheckList_aux As String = ""
    Private m_int_id_catalogo_equipo As Integer = 0
    Private m_str_catalogo_equipo_aux As String = ""
    ''' <summary>
    ''' Filled from the loaded row or by f_strInsertar, and exposed only through the getter
    ''' functions below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert; only the
    ''' constructors set it.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Left out of serialization, so it is Nothing on a deserialized copy; f_strInsertar is the
    ''' only method that rebuilds it, and the other instance methods use it directly.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Prepares an empty record for insertion without reading anything, so every field keeps its
    ''' default and a_int_id stays 0.
    ''' </summary>
    Sub New (ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record through the reg_ procedure and reads only its first row; if no row comes
    ''' back, every field keeps its default, including a_int_id = 0. Each read value goes to both
    ''' the a_ field and its m_ copy, so nothing counts as changed until the caller edits an a_
    ''' field.
    ''' </summary>
    Sub New (ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim dtrResultado As SqlDataReader = Nothing

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand( "reg_cat_catalogo_equipo_pruebaCheckList")

        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
       
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)

        Try
            dtrResultado = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)

            If dtrResultado.Read Then
                ' A DBNull column is skipped by its type name, so that field keeps its default
                ' instead of failing in CInt, CStr or CBool.
                If (dtrResultado.Item("id").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id = CInt(dtrResultado.Item("id"))
                    m_int_id = Me.a_int_id
                End If

                If (dtrResultado.Item("uid").GetType().ToString() <> "System.DBNull") Then
                    m_str_uid = CStr(dtrResultado.Item("uid"))
                End If

                If (dtrResultado.Item("eid").GetType().ToString() <> "System.DBNull") Then
                    m_str_eid = CStr(dtrResultado.Item("eid"))
                End If

                If (dtrResultado.Item("active").GetType().ToString() <> "System.DBNull") Then
                    Me.a_bol_active = CBool(dtrResultado.Item("active"))
                    m_bol_active = Me.a_bol_active
                End If

                ' The result columns use a dot in this name, while the parameters of the insert
                ' and update procedures use an underscore.
                If (dtrResultado.Item("catalogo.equipo_pruebaCheckList").GetType().ToString() <> "System.DBNull") Then
                    Me.a_str_catalogo_equipo_pruebaCheckList = CStr(dtrResultado.Item("catalogo.equipo_pruebaCheckList"))
                    m_str_catalogo_equipo_pruebaCheckList = Me.a_str_catalogo_equipo_pruebaCheckList
                End If

                If (dtrResultado.Item("id_pruebaCheckList").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id_pruebaCheckList = CInt(dtrResultado.Item("id_pruebaCheckList"))
                    m_int_id_pruebaCheckList = Me.a_int_id_pruebaCheckList
                End If

                If (dtrResultado.Item("id_catalogo.equipo").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id_catalogo_equipo = CInt(dtrResultado.Item("id_catalogo.equipo"))
                    m_int_id_catalogo_equipo = Me.a_int_id_catalogo_equipo
                End If

            End If
        Catch Ex As Exception
            ' The reader is closed before the exception is rethrown with the class name in front;
            ' the Finally block checks IsClosed, so it does not close the reader twice.
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If

            Throw New Exception(Me.GetType().Name + "- New   : " + Ex.Message)
        Finally
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try
    End Sub

    Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("upd_cat_catalogo_equipo_pruebaCheckList")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)

        If (Me.a_bol_active <> m_bol_active) Then
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (Me.a_str_catalogo_equipo_pruebaCheckList <> m_str_catalogo_equipo_pruebaCheckList) Then
            m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList", DbType.String, Me.a_str_catalogo_equipo_pruebaCheckList)
        End If
        If (Me.a_int_id_pruebaCheckList <> m_int_id_pruebaCheckList) Then
            m_db.AddInParameter(dbcComando, "@p_id_pruebaCheckList", DbType.Int32, Me.a_int_id_pruebaCheckList)
        End If
        If (Me.a_int_id_catalogo_equipo <> m_int_id_catalogo_equipo) Then
            m_db.AddInParameter(dbcComando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
        End If

        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' Ejecucion del query
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch Ex As Exception
            strResultado = Ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Inserts the current a_ values, recreating m_db first if it is Nothing, and stores uid and
    ''' eid on the instance. The procedure must return a row with an "id" column, and that value
    ''' becomes a_int_id. The function returns an empty string on success, a fixed message when no
    ''' row comes back, or the exception message.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dtrResultado As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_pruebaCheckList")
        Dim strResultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList", DbType.String, Me.a_str_catalogo_equipo_pruebaCheckList)
        m_db.AddInParameter(dbcComando, "@p_id_pruebaCheckList", DbType.Int32, Me.a_int_id_pruebaCheckList)
        m_db.AddInParameter(dbcComando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)

        ' The same user id is recorded as both creator and modifier.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' Ejecucion del query

            If Not p_trn Is Nothing Then
                dtrResultado = CType(m_db.ExecuteReader(dbcComando, p_trn), SqlDataReader)
            Else
                dtrResultado = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)
            End If

            If dtrResultado.Read Then
                Me.a_int_id = CInt(dtrResultado.Item("id"))
            Else
                strResultado = "No se insertó el registro"
            End If
        Catch Ex As Exception
            strResultado = Ex.Message
        Finally
            ' The reader has to be closed here, because the bulk methods keep issuing commands on
            ' the same transaction connection after this call.
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Sets the active flag of the row a_int_id to a_bol_active. The bulk methods call it once per
    ''' row and change both fields in between. Errors come back as text prefixed with the class and
    ''' method name instead of being thrown.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand( "act_cat_catalogo_equipo_pruebaCheckList")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            'Ejecucion del query
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch Ex As Exception
            strResultado = Me.GetType.Name + " - f_strActivar : " + Ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and the flag as strings and builds its own
    ''' Database on each call. CInt runs outside the Try, so a non-numeric id throws instead of
    ''' returning text. Only "0" means inactive: "1", "false" and "" all become True.
    ''' </summary>
    Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand = db.GetSqlStringCommand( "act_cat_catalogo_equipo_pruebaCheckList")
        dbcComando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            'Ejecucion del query
            If Not p_trn Is Nothing Then
                intResultado = db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = db.ExecuteNonQuery(dbcComando)
            End If
        Catch Ex As Exception
            strResultado = " - f_strActivarXID : " + Ex.Message
        End Try
        Return strResultado
    End Function

    Shared Function f_dttcat_catalogo_equipo_pruebaCheckListes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim objResultados As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand
        If p_str_eid = "" Then
            dbcComando  = db.GetSqlStringCommand("sel_cat_catalogo_equipo_pruebaCheckListes")
        Else
            dbcComando  = db.GetSqlStringCommand("sel_cat_catalogo_equipo_pruebaCheckListes_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure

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
            objResultados = db.ExecuteDataSet(dbcComando)
            ' This table name contains a dot, unlike the one given by the list function below.
            objResultados.Tables(0).TableName = "cat_catalogo.equipo_pruebaCheckList"
            Return objResultados.Tables(0)
        Catch Ex As Exception
            Throw New Exception("f_dttcat_catalogo.equipo_pruebaCheckListes : " + Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure choice by eid as the function above, using the lis_ procedures, with no
    ''' filter, order or field parameters.
    ''' </summary>
    Shared Function f_dttListacat_catalogo_equipo_pruebaCheckListes(ByVal p_str_eid As String) As DataTable
        Dim objResultados As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand
        If p_str_eid = "" Then
            dbcComando  = db.GetSqlStringCommand("lis_cat_catalogo_equipo_pruebaCheckListes")
        Else
            dbcComando  = db.GetSqlStringCommand("lis_cat_catalogo_equipo_pruebaCheckListes_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure

        Try
            objResultados = db.ExecuteDataSet(dbcComando)
            objResultados.Tables(0).TableName = "cat_catalogo_equipo_pruebaCheckList"
            Return objResultados.Tables(0)
        Catch Ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo.equipo_pruebaCheckListes : " + Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the two _aux display strings for a_int_id, but only when the procedure returns exactly
    ''' one table with exactly one row; any other shape leaves them unchanged. A DBNull in either
    ''' column makes CStr throw, and that error is rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsAux As New DataSet()
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand( "reg_cat_catalogo_equipo_pruebaCheckList_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            If dtsAux.Tables.Count = 1 AndAlso dtsAux.Tables(0).Rows.Count = 1 Then
                Me.a_str_pruebaCheckList_aux = CStr(dtsAux.Tables(0).Rows(0)("pruebaCheckList"))
                Me.a_str_catalogo_equipo_aux = CStr(dtsAux.Tables(0).Rows(0)("catalogo_equipo"))
            End If
        Catch Ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the same ins_..._aux procedure with the same parameters as
    ''' f_strInsertar_cat_catalogo_equipo_pruebaCheckList_aux, so the two functions behave the same.
    ''' </summary>
    Function f_strActualizar_cat_catalogo_equipo_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String, ByVal p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo As String) As String
        Dim objResultados As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando = m_db.GetSqlStringCommand( "ins_cat_catalogo_equipo_pruebaCheckList_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo)
        Try
            objResultados = m_db.ExecuteDataSet(dbcComando)

            ' Reads "v_count" from the first row of the last table returned. If that table has no
            ' rows, Rows(0) throws, and the message is returned instead, so callers get either a
            ' count or error text as the same string.
            strResultado = CStr(objResultados.Tables(objResultados.Tables.Count - 1).Rows(0).Item("v_count"))

            objResultados.Dispose()
        Catch Ex As Exception
            strResultado = Ex.Message
        End Try
        Return strResultado
    End Function
    
    ''' <summary>
    ''' Returns the v_count reported by the procedure as a string, or the exception message when the
    ''' call fails.
    ''' </summary>
    Function f_strInsertar_cat_catalogo_equipo_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String, ByVal p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo As String) As String
        Dim objResultados As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando = m_db.GetSqlStringCommand( "ins_cat_catalogo_equipo_pruebaCheckList_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo)
        Try
            objResultados = m_db.ExecuteDataSet(dbcComando)

            strResultado = CStr(objResultados.Tables(objResultados.Tables.Count - 1).Rows(0).Item("v_count"))

            objResultados.Dispose()
        Catch Ex As Exception
            strResultado = Ex.Message
        End Try

        Return strResultado
    End Function

    ''' <summary>
    ''' Makes the active links of one equipment match the given list of check-list ids, using one
    ''' transaction on a new connection. The errors of each step are appended to the result.
    ''' f_strActivar and f_strInsertar return errors as text instead of throwing, so a failed step
    ''' neither stops the loops nor prevents the commit. The instance's a_ fields are left holding
    ''' whatever the last step set.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo_equipo(ByVal pruebaCheckList As Integer(), ByVal p_int_idcatalogo_equipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim strResultado As String = ""

        Dim trnTransaccion As DbTransaction
        'solo se usa cuando la transaccion es sql normal
        Dim cnConexion As DbConnection = m_db.CreateConnection()

        Using cnConexion
            cnConexion.Open()
            trnTransaccion = cnConexion.BeginTransaction()

            Try

                Dim dttcat_catalogo_equipo_pruebaCheckListes As DataTable

                'obtener los registros actuales
                dttcat_catalogo_equipo_pruebaCheckListes = f_dttcat_catalogo_equipo_pruebaCheckListes("[id_catalogo.equipo]=" + CStr(p_int_idcatalogo_equipo), "", "id,[id_pruebaCheckList],active", p_str_eid)


                'proceso 1: desactiva con active=0 todos los registros actuales
                Me.a_bol_active = False
                ' Every existing link is first set inactive; the loop below turns back on only the
                ' ones still requested.
                For Each dtrcat_catalogo_equipo_pruebaCheckList As DataRow In dttcat_catalogo_equipo_pruebaCheckListes.Rows
                    Me.a_int_id = CInt(dtrcat_catalogo_equipo_pruebaCheckList.Item("id"))
                    strResultado += f_strActivar(trnTransaccion)
                Next

                'proceso 2: activa con activo=1 los que ya estan en la BD
                For Each idpruebaCheckList As Integer In pruebaCheckList
                    ' Reset for each requested id and used as a found flag: it becomes True only
                    ' when a matching existing row is reactivated.
                    Me.a_bol_active = False
                    For Each dtrcat_catalogo_equipo_pruebaCheckList As DataRow In dttcat_catalogo_equipo_pruebaCheckListes.Rows
                        ' The comparison uses late binding on the column value. Example: existing
                        ' rows id 10 (test 3) and id 11 (test 4) with the list {4, 5}. Both rows
                        ' are first deactivated, row 11 is reactivated here, and test 5 matches
                        ' nothing, so it is inserted below.
                        If idpruebaCheckList = dtrcat_catalogo_equipo_pruebaCheckList.Item("id_pruebaCheckList") Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(dtrcat_catalogo_equipo_pruebaCheckList.Item("id"))
                            strResultado += f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next
                    'proceso 3: Insertar nuevos
                    If Not Me.a_bol_active Then
                        Me.a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                        Me.a_int_id_pruebaCheckList = idpruebaCheckList
                        ' f_strInsertar overwrites a_int_id with the new row's id, and the next
                        ' entry in the list reassigns it before it is used again.
                        strResultado += f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next

                ' Reached whenever nothing has thrown, even if the result string already holds
                ' error text from earlier steps.
                trnTransaccion.Commit()

            Catch Ex As Exception
                ' After a rollback, the original message is appended; if the rollback itself
                ' throws, that exception's type and message are appended instead of the original
                ' message.
                Try
                    trnTransaccion.Rollback()
                    strResultado += Ex.Message
                Catch ExRoll As Exception
                    strResultado += "Rollback Exception Type: " + ExRoll.GetType().ToString()
                    strResultado += " - Message: " + ExRoll.Message
                End Try
            Finally
                ' Closes the connection explicitly in every case; Using then disposes it.
                cnConexion.Close()
            End Try
        End Using
        Return strResultado
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXcatalogo_equipo with the roles swapped: it fixes one check-list
    ''' test and makes its active equipment links match the given array, following the same
    ''' deactivate, reactivate and insert steps in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXpruebaCheckList(ByVal catalogo_equipo As Integer(), ByVal p_int_idpruebaCheckList As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim strResultado As String = ""

        Dim trnTransaccion As DbTransaction
        'solo se usa cuando la transaccion es sql normal
        Dim cnConexion As DbConnection = m_db.CreateConnection()

        Using cnConexion
            cnConexion.Open()
            trnTransaccion = cnConexion.BeginTransaction()

            Try

                Dim dttcat_catalogo_equipo_pruebaCheckListes As DataTable

                'obtener los registros actuales
                dttcat_catalogo_equipo_pruebaCheckListes = f_dttcat_catalogo_equipo_pruebaCheckListes("[id_pruebaCheckList]=" + CStr(p_int_idpruebaCheckList), "", "id,[id_catalogo.equipo],active", p_str_eid)


                'proceso 1: desactiva con active=0 todos los registros actuales
                Me.a_bol_active = False
                ' Deactivates each existing link of this test before any link is reactivated.
                For Each dtrcat_catalogo_equipo_pruebaCheckList As DataRow In dttcat_catalogo_equipo_pruebaCheckListes.Rows
                    Me.a_int_id = CInt(dtrcat_catalogo_equipo_pruebaCheckList.Item("id"))
                    strResultado += f_strActivar(trnTransaccion)
                Next

                'proceso 2: activa con activo=1 los que ya estan en la BD
                For Each idcatalogo_equipo As Integer In catalogo_equipo
                    ' Acts as a found flag for this equipment id; when no existing row matches, it
                    ' stays False and a new link is inserted.
                    Me.a_bol_active = False
                    For Each dtrcat_catalogo_equipo_pruebaCheckList As DataRow In dttcat_catalogo_equipo_pruebaCheckListes.Rows
                        ' The dotted column is read here by its name, while the insert parameter
                        ' uses the underscore form.
                        If idcatalogo_equipo = dtrcat_catalogo_equipo_pruebaCheckList.Item("id_catalogo.equipo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(dtrcat_catalogo_equipo_pruebaCheckList.Item("id"))
                            strResultado += f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next
                    'proceso 3: Insertar nuevos
                    If Not Me.a_bol_active Then
                        Me.a_int_id_pruebaCheckList = p_int_idpruebaCheckList
                        Me.a_int_id_catalogo_equipo = idcatalogo_equipo
                        ' Inserts inside the transaction; the new row is not added to the table
                        ' read earlier, so a repeated id inserts again.
                        strResultado += f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next

                ' Commits unless an exception was thrown directly in this block; any text already
                ' returned by the steps is still kept in the result.
                trnTransaccion.Commit()

            Catch Ex As Exception
                Try
                    ' A rollback that throws replaces the original message in the result with the
                    ' rollback exception's type and message.
                    trnTransaccion.Rollback()
                    strResultado += Ex.Message
                Catch ExRoll As Exception
                    strResultado += "Rollback Exception Type: " + ExRoll.GetType().ToString()
                    strResultado += " - Message: " + ExRoll.Message
                End Try
            Finally
                cnConexion.Close()
            End Try
        End Using
        Return strResultado
    End Function


End Class
End Namespace
