' Reads and writes rows that pair an id_documento.proyecto with an id_ejecutores, using stored
' procedures through an Enterprise Library Database. Callers edit the public a_ fields, while the
' private m_ fields keep the values read by the loading constructor, so f_strActualizar sends only
' the columns that differ. Instance methods use the Database built in the constructors, and the
' shared methods build their own. The two f_str_actualizarX methods call the query method,
' f_strActivar and f_strInsertar inside one transaction and commit only if every call returned an
' empty message. Write methods return failures as text, while loading and query methods throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
  ''' <summary>
  ''' m_db is NonSerialized, so after deserialization it is Nothing; only f_strInsertar rebuilds it,
  ''' and every other instance method needs an instance made by a constructor.
  ''' </summary>
  <Serializable()>
  Public Class doc_documento_proyecto_ejecutores

    ''' <summary>
    ''' Working values that callers set before f_strActualizar, f_strInsertar or f_strActivar; after
    ''' a load they start equal to the matching m_ fields.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_proyecto_ejecutores As String = ""
    Public a_int_id_ejecutores As Integer = 0
    ''' <summary>
    ''' Display-only text filled by f_str_enlazarAuxiliares; no write method sends either aux field.
    ''' </summary>
    Public a_str_ejecutores_aux As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    Public a_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' Snapshot set only by the loading constructor and never refreshed after a write, so a second
    ''' f_strActualizar with the same a_ values resends the same columns.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_proyecto_ejecutores As String = ""
    Private m_int_id_ejecutores As Integer = 0
    Private m_str_ejecutores_aux As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write and also as the creating user in f_strInsertar.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()>
    Private m_db As Database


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
    ''' Leaves every field at its default, with a_int_id 0; suited to f_strInsertar or to the
    ''' shared-style sync methods.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
      m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Runs reg_doc_documento_proyecto_ejecutores for p_id and reads only the first row; if no row
    ''' comes back, all fields keep their defaults. Each non-null column goes into both its a_ and
    ''' m_ field, except uid and eid, which go only to m_.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
      m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      Dim dtrResultado As SqlClient.SqlDataReader = Nothing
      Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_ejecutores")
      dbcComando.CommandType = CommandType.StoredProcedure
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
      m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
      Try
        dtrResultado = m_db.ExecuteReader(dbcComando)
        If dtrResultado.Read() Then
          ' A null column arrives as DBNull, so its type name is checked and the default is kept
          ' instead of failing the conversion.
          If dtrResultado("id").GetType().ToString() <> "System.DBNull" Then
            a_int_id = dtrResultado("id")
            m_int_id = a_int_id
          End If
          If dtrResultado("uid").GetType().ToString() <> "System.DBNull" Then
            m_str_uid = dtrResultado("uid")
          End If
          If dtrResultado("eid").GetType().ToString() <> "System.DBNull" Then
            m_str_eid = dtrResultado("eid")
          End If
          If dtrResultado("active").GetType().ToString() <> "System.DBNull" Then
            a_bol_active = dtrResultado("active")
            m_bol_active = a_bol_active
          End If
          ' Column names here contain a dot, unlike the procedure parameter names used by the
          ' write methods.
          If dtrResultado("documento.proyecto_ejecutores").GetType().ToString() <> "System.DBNull" Then
            a_str_documento_proyecto_ejecutores = dtrResultado("documento.proyecto_ejecutores")
            m_str_documento_proyecto_ejecutores = a_str_documento_proyecto_ejecutores
          End If
          If dtrResultado("id_ejecutores").GetType().ToString() <> "System.DBNull" Then
            a_int_id_ejecutores = dtrResultado("id_ejecutores")
            m_int_id_ejecutores = a_int_id_ejecutores
          End If
          If dtrResultado("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
            a_int_id_documento_proyecto = dtrResultado("id_documento.proyecto")
            m_int_id_documento_proyecto = a_int_id_documento_proyecto
          End If
        End If
      Catch ex As Exception
        ' The reader is closed before the exception is rethrown with the class name as a prefix,
        ' and Finally closes it only if it is still open.
        If Not dtrResultado Is Nothing AndAlso Not dtrResultado.IsClosed Then
          dtrResultado.Close()
        End If
        Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
      Finally
        If Not dtrResultado Is Nothing AndAlso Not dtrResultado.IsClosed Then
          dtrResultado.Close()
        End If
      End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

      Dim intResultado As Integer
      Dim strResultado As String = ""
      Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_ejecutores")
      dbcComando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
      If a_bol_active <> m_bol_active Then
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
      End If
      If a_str_documento_proyecto_ejecutores <> m_str_documento_proyecto_ejecutores Then
        m_db.AddInParameter(dbcComando, "@p_documento_proyecto_ejecutores", DbType.String, a_str_documento_proyecto_ejecutores)
      End If
      If a_int_id_ejecutores <> m_int_id_ejecutores Then
        m_db.AddInParameter(dbcComando, "@p_id_ejecutores", DbType.Int32, a_int_id_ejecutores)
      End If
      If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then
        m_db.AddInParameter(dbcComando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
      End If
      m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        ' With a transaction, the command runs on that transaction's connection; without one, the
        ' Database opens and closes its own connection.
        If p_trn IsNot Nothing Then
          intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
        Else
          intResultado = m_db.ExecuteNonQuery(dbcComando)
        End If
      Catch ex As Exception
        strResultado = ex.Message
      End Try
      Return strResultado

    End Function

    ''' <summary>
    ''' Stores uid and eid in m_ and sends every a_ value except active, using the current user as
    ''' both creator and modifier. The new id is read from the first result row into a_int_id. The
    ''' method returns "", "No se insertó el registro" when no row comes back, or the exception
    ''' text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

      ' Rebuilds the Database when m_db was dropped by deserialization.
      If m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      End If
      Dim dtrResultado As SqlClient.SqlDataReader = Nothing
      Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_ejecutores")
      Dim strResultado As String = ""
      m_str_eid = p_str_eid
      m_str_uid = p_str_uid
      dbcComando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
      m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
      m_db.AddInParameter(dbcComando, "@p_documento_proyecto_ejecutores", DbType.String, a_str_documento_proyecto_ejecutores)
      m_db.AddInParameter(dbcComando, "@p_id_ejecutores", DbType.Int32, a_int_id_ejecutores)
      m_db.AddInParameter(dbcComando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
      m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
      m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        If p_trn IsNot Nothing Then
          dtrResultado = m_db.ExecuteReader(dbcComando, p_trn)
        Else
          dtrResultado = m_db.ExecuteReader(dbcComando)
        End If
        If dtrResultado.Read() Then
          a_int_id = dtrResultado("id")
        Else
          strResultado = "No se insertó el registro"
        End If
      Catch ex As Exception
        strResultado = ex.Message
      Finally
        If Not dtrResultado Is Nothing AndAlso Not dtrResultado.IsClosed Then
          dtrResultado.Close()
        End If
      End Try
      Return strResultado
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, it sends a_bol_active whatever the snapshot holds, so callers set
    ''' a_int_id and a_bol_active first; errors come back prefixed with the class name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
      Dim intResultado As Integer
      Dim strResultado As String = ""
      Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_proyecto_ejecutores")
      dbcComando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
      m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
      m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        If p_trn IsNot Nothing Then
          intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
        Else
          intResultado = m_db.ExecuteNonQuery(dbcComando)
        End If
      Catch ex As Exception
        strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
      End Try
      Return strResultado

    End Function

    ''' <summary>
    ''' Takes id and flag as text. CInt runs outside the Try, so a non-numeric id throws instead of
    ''' returning a message. Only "0" gives False, and any other text, such as "1" or "false", gives
    ''' True. p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

      Dim intResultado As Integer
      Dim strResultado As String = ""
      Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      Dim dbcComando As DbCommand = db.GetSqlStringCommand("act_doc_documento_proyecto_ejecutores")
      dbcComando.CommandType = CommandType.StoredProcedure
      db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
      db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
      Try
        If p_trn IsNot Nothing Then
          intResultado = db.ExecuteNonQuery(dbcComando, p_trn)
        Else
          intResultado = db.ExecuteNonQuery(dbcComando)
        End If
      Catch ex As Exception
        strResultado = " - f_strActivarXID : " + ex.Message
      End Try
      Return strResultado

    End Function

    Public Shared Function f_dttdoc_documento_proyecto_ejecutoreses(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

      Dim dtsDatos As New DataSet
      Dim dbcComando As DbCommand
      Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      If p_str_eid = "" Then
        dbcComando = db.GetSqlStringCommand("sel_doc_documento_proyecto_ejecutoreses")
      Else
        dbcComando = db.GetSqlStringCommand("sel_doc_documento_proyecto_ejecutoreses_m")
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
        dtsDatos = db.ExecuteDataSet(dbcComando)
        dtsDatos.Tables(0).TableName = "doc_documento.proyecto_ejecutores"
        Return dtsDatos.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttdoc_documento.proyecto_ejecutoreses : " + ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Uses the same eid-based choice between the plain and _m list procedures, but takes no
    ''' filter, order or field arguments.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_proyecto_ejecutoreses(p_str_eid As String) As DataTable

      Dim dtsDatos As New DataSet
      Dim dbcComando As DbCommand
      Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
      If p_str_eid = "" Then
        dbcComando = db.GetSqlStringCommand("lis_doc_documento_proyecto_ejecutoreses")
      Else
        dbcComando = db.GetSqlStringCommand("lis_doc_documento_proyecto_ejecutoreses_m")
        db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
      End If
      dbcComando.CommandType = CommandType.StoredProcedure

      Try
        dtsDatos = db.ExecuteDataSet(dbcComando)
        dtsDatos.Tables(0).TableName = "doc_documento_proyecto_ejecutores"
        Return dtsDatos.Tables(0)
      Catch ex As Exception
        Throw New Exception(" - f_dttListadoc_documento.proyecto_ejecutoreses : " + ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Copies the ejecutores and documento_proyecto columns only when the procedure returns exactly
    ''' one table with exactly one row; otherwise the aux fields keep their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

      Dim dtsDatos As New DataSet
      Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_ejecutores_aux")
      dbcComando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
      Try
        dtsDatos = m_db.ExecuteDataSet(dbcComando)
        If dtsDatos.Tables.Count = 1 Then
          If dtsDatos.Tables(0).Rows.Count = 1 Then
            a_str_ejecutores_aux = dtsDatos.Tables(0).Rows(0)("ejecutores")
            a_str_documento_proyecto_aux = dtsDatos.Tables(0).Rows(0)("documento_proyecto")
          End If
        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
      End Try

    End Sub

    ''' <summary>
    ''' Makes the active links of one document match the array: every existing link is deactivated,
    ''' existing ones named in the array are reactivated, and the rest are inserted. For example,
    ''' with existing ejecutores 1 and 2 and the array {2,3}, 1 ends inactive, 2 is active, and a
    ''' row for 3 is inserted. dtbDatos is not reread, so an id repeated in the array that was not
    ''' already linked is inserted twice.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_proyecto(ejecutores As Integer(), p_int_iddocumento_proyecto As Integer, p_str_eid As String, p_str_uid As String) As String
      Dim strResultado As String = ""
      Using dbcConexion As DbConnection = m_db.CreateConnection()
        dbcConexion.Open()
        ' The transaction is passed to f_strActivar and f_strInsertar so that all their changes
        ' commit or roll back together.
        Dim trn As DbTransaction = dbcConexion.BeginTransaction()
        Try
          ' The query uses its own Database and connection, outside trn, so it sees only committed
          ' rows; the field list must include id and id_ejecutores for the loops below.
          Dim dtbDatos As DataTable = f_dttdoc_documento_proyecto_ejecutoreses("[id_documento.proyecto]=" & p_int_iddocumento_proyecto, "", "id,[id_ejecutores],active", p_str_eid)
          ' Setting the flag to False makes each f_strActivar in the first loop deactivate an
          ' existing row.
          a_bol_active = False
          For Each drwDatos As DataRow In dtbDatos.Rows
            a_int_id = drwDatos("id")
            ' f_strActivar and f_strInsertar return their failures as text, so trn commits only
            ' when the collected text is still "" and is rolled back otherwise; the returned
            ' string is "" only when every step succeeded.
            strResultado += f_strActivar(trn)
          Next
          For Each p_int_idejecutores As Integer In ejecutores
            ' a_bol_active doubles as the found flag: it becomes True only when an existing row
            ' matches, and that row is then reactivated.
            a_bol_active = False
            For Each drwDatos As DataRow In dtbDatos.Rows
              If p_int_idejecutores = drwDatos("id_ejecutores") Then
                a_bol_active = True
                a_int_id = drwDatos("id")
                strResultado += f_strActivar(trn)
                Exit For
              End If
            Next
            ' No existing row matched, so a new one is inserted; active is not sent on insert, so
            ' its stored value depends on the procedure.
            If a_bol_active = False Then
              a_int_id_documento_proyecto = p_int_iddocumento_proyecto
              a_int_id_ejecutores = p_int_idejecutores
              strResultado += f_strInsertar(p_str_uid, p_str_eid, trn)
            End If
          Next
          ' Any returned message, even from a single failed step, discards every change made in
          ' this call.
          If strResultado = "" Then
            trn.Commit()
          Else
            trn.Rollback()
          End If
        Catch ex As Exception
          Try
            trn.Rollback()
            strResultado += ex.Message
          Catch ex2 As Exception
            strResultado += "Rollback Exception Type: " & ex2.GetType().ToString()
            strResultado += " - Message: " & ex2.Message
          End Try
        Finally
          dbcConexion.Close()
        End Try
      End Using
      Return strResultado
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXdocumento_proyecto with the roles swapped: the executor is fixed,
    ''' and its document links are made to match the array.
    ''' </summary>
    Public Function f_str_actualizarXejecutores(documento_proyecto As Integer(), p_int_idejecutores As Integer, p_str_eid As String, p_str_uid As String) As String
      Dim strResultado As String = ""
      Using dbcConexion As DbConnection = m_db.CreateConnection()
        dbcConexion.Open()
        Dim trn As DbTransaction = dbcConexion.BeginTransaction()
        Try
          ' The field list must include id and id_documento.proyecto, because the matching loop
          ' below reads both.
          Dim dtbDatos As DataTable = f_dttdoc_documento_proyecto_ejecutoreses("[id_ejecutores]=" & p_int_idejecutores, "", "id,[id_documento.proyecto],active", p_str_eid)
          a_bol_active = False
          For Each drwDatos As DataRow In dtbDatos.Rows
            a_int_id = drwDatos("id")
            strResultado += f_strActivar(trn)
          Next
          For Each p_int_iddocumento_proyecto As Integer In documento_proyecto
            a_bol_active = False
            For Each drwDatos As DataRow In dtbDatos.Rows
              If p_int_iddocumento_proyecto = drwDatos("id_documento.proyecto") Then
                a_bol_active = True
                a_int_id = drwDatos("id")
                strResultado += f_strActivar(trn)
                Exit For
              End If
            Next
            ' No existing link was found for this document, so both ids are set before the insert,
            ' which uses the same transaction.
            If a_bol_active = False Then
              a_int_id_ejecutores = p_int_idejecutores
              a_int_id_documento_proyecto = p_int_iddocumento_proyecto
              strResultado += f_strInsertar(p_str_uid, p_str_eid, trn)
            End If
          Next
          ' Commits only when no deactivate, reactivate or insert step returned a message.
          If strResultado = "" Then
            trn.Commit()
          Else
            trn.Rollback()
          End If
        Catch ex As Exception
          Try
            trn.Rollback()
            strResultado += ex.Message
          Catch ex2 As Exception
            strResultado += "Rollback Exception Type: " & ex2.GetType().ToString()
            strResultado += " - Message: " & ex2.Message
          End Try
        Finally
          ' Closes the connection even after a failed rollback; the Using block then disposes it.
          dbcConexion.Close()
        End Try
      End Using
      Return strResultado
    End Function

  End Class
End Namespace
