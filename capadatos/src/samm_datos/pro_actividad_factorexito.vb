' Reads and writes rows of the pro_actividad_factorexito table through stored procedures called
' with Enterprise Library's Database, where each row links an id_actividad to an id_factorexito.
' An instance is either built empty for an insert or loaded by id. It keeps the loaded values in
' private m_ fields beside the editable public a_ fields, and it sends updates only for fields
' whose two copies differ. Instance writes report failure as a returned message that is empty on
' success, while the loading constructor, the list queries and f_str_enlazarAuxiliares throw. The
' two bulk methods open their own connection and transaction and reuse
' f_dttpro_actividad_factorexitos, f_strActivar and f_strInsertar to make the active links of one
' actividad or one factorexito match a given array.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic.FileIO.FileSystem


Namespace capadatos.samm_datos
  <Serializable()> _
  Public Class pro_actividad_factorexito
    '@Clase bases
    '@Campos p_int_id, p_bol_active, p_str_actividad_factorexito, p_int_id_actividad, p_int_id_factorexito
    '@Tabla pro_actividad_factorexito


    Public a_int_id As Integer = 0

    Public a_bol_active As Boolean = True

    Public a_str_actividad_factorexito As String = ""

    Public a_int_id_actividad As Integer = 0
    ''' <summary>
    ''' Display text filled only by f_str_enlazarAuxiliares; the loading constructor does not set it
    ''' and no write sends it.
    ''' </summary>
    Public a_str_actividad_aux As String = ""

    Public a_int_id_factorexito As Integer = 0
    Public a_str_factorexito_aux As String = ""


    ''' <summary>
    ''' Snapshot of the values read by the id constructor. f_strActualizar compares each a_ field
    ''' with its m_ copy to decide which parameters to send. With the one-argument constructor both
    ''' copies start at the same defaults, so only fields changed afterwards differ.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_actividad_factorexito As String = ""
    Private m_int_id_actividad As Integer = 0
    Private m_str_actividad_aux As String = ""
    Private m_int_id_factorexito As Integer = 0
    Private m_str_factorexito_aux As String = ""
    ''' <summary>
    ''' Set by the id constructor from the uid and eid columns, or by f_strInsertar from its
    ''' arguments, and returned by f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor, sent as the modifying user on every instance write and
    ''' also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized copy has no database object. f_strInsertar, f_strActualizar,
    ''' f_strActivar and the two bulk updates recreate it when it is Nothing.
    ''' </summary>
    <NonSerialized()> _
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
    ''' Prepares an instance for f_strInsertar: the a_ fields keep their defaults and no row is
    ''' read.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
      MyBase.New()
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads row p_id through reg_pro_actividad_factorexito and copies each non-null column into
    ''' both the a_ and the m_ field, so a later f_strActualizar sends only id and user until an a_
    ''' field is changed. If no row comes back, every field keeps its default and a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
      MyBase.New()
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dtr As SqlClient.SqlDataReader = Nothing
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_factorexito")
      cmd.CommandType = CommandType.StoredProcedure
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
      Try
        dtr = CType(m_db.ExecuteReader(cmd), SqlClient.SqlDataReader)
        If dtr.Read Then
          ' Null columns are detected by the runtime type name of the value, so a DBNull column
          ' leaves the field at its default instead of failing the cast.
          If dtr("id").GetType.ToString <> "System.DBNull" Then
            a_int_id = CType(dtr("id"), Integer)
            m_int_id = a_int_id
          End If
          If dtr("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = CType(dtr("uid"), String)
          If dtr("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = CType(dtr("eid"), String)

          If dtr("active").GetType.ToString <> "System.DBNull" Then
            a_bol_active = CType(dtr("active"), Boolean)
            m_bol_active = a_bol_active
          End If
          If dtr("actividad_factorexito").GetType.ToString <> "System.DBNull" Then
            a_str_actividad_factorexito = CType(dtr("actividad_factorexito"), String)
            m_str_actividad_factorexito = a_str_actividad_factorexito
          End If
          If dtr("id_actividad").GetType.ToString <> "System.DBNull" Then
            a_int_id_actividad = CType(dtr("id_actividad"), Integer)
            m_int_id_actividad = a_int_id_actividad
          End If
          If dtr("id_factorexito").GetType.ToString <> "System.DBNull" Then
            a_int_id_factorexito = CType(dtr("id_factorexito"), Integer)
            m_int_id_factorexito = a_int_id_factorexito
          End If

        End If
      Catch ex As Exception
        ' The reader is closed here and again in Finally, and the IsClosed test makes the second
        ' close do nothing. Any failure, including a missing column, is rethrown with the type
        ' name prefixed.
        If Not dtr Is Nothing Then If Not dtr.IsClosed Then dtr.Close()
        Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
      Finally
        If Not dtr Is Nothing Then If Not dtr.IsClosed Then dtr.Close()
      End Try
    End Sub


    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      Dim f_int_filasafectadas As Integer
      Dim strMSG As String = ""
      Dim cmd As Common.DbCommand
      If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      cmd = m_db.GetSqlStringCommand("upd_pro_actividad_factorexito")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
      If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
      If a_str_actividad_factorexito <> m_str_actividad_factorexito Then
        m_db.AddInParameter(cmd, "@p_actividad_factorexito", DbType.String, a_str_actividad_factorexito)
      End If
      If a_int_id_actividad <> m_int_id_actividad Then
        m_db.AddInParameter(cmd, "@p_id_actividad", DbType.Int32, a_int_id_actividad)
      End If
      If a_int_id_factorexito <> m_int_id_factorexito Then
        m_db.AddInParameter(cmd, "@p_id_factorexito", DbType.Int32, a_int_id_factorexito)
      End If
      m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try

        ' With a transaction the command runs on that transaction's connection; without one the
        ' Database opens and closes a connection of its own.
        If Not p_trn Is Nothing Then
          f_int_filasafectadas = m_db.ExecuteNonQuery(cmd, p_trn)
        Else
          f_int_filasafectadas = m_db.ExecuteNonQuery(cmd)
        End If

      Catch ex As Exception
        strMSG = ex.Message
      End Try
      Return strMSG
    End Function


    ''' <summary>
    ''' Inserts a row from the current a_ fields with the given uid and eid, which are also kept for
    ''' the getters. The active flag is not sent, and one user id fills both creator and modifier.
    ''' On success the first result row supplies the new id, which is stored in a_int_id, while the
    ''' m_ fields are left as they were.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dtr As SqlClient.SqlDataReader = Nothing
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_factorexito")
      Dim strMSG As String = ""
      m_str_eid = p_str_eid
      m_str_uid = p_str_uid
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
      m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
      m_db.AddInParameter(cmd, "@p_actividad_factorexito", DbType.String, a_str_actividad_factorexito)
      m_db.AddInParameter(cmd, "@p_id_actividad", DbType.Int32, a_int_id_actividad)
      m_db.AddInParameter(cmd, "@p_id_factorexito", DbType.Int32, a_int_id_factorexito)
      m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
      m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

      Try
        If Not p_trn Is Nothing Then
          dtr = CType(m_db.ExecuteReader(cmd, p_trn), SqlClient.SqlDataReader)
        Else
          dtr = CType(m_db.ExecuteReader(cmd), SqlClient.SqlDataReader)
        End If
        ' When no result row comes back, a fixed message is returned instead of an exception, so
        ' callers that test for an empty string still see the failure.
        If dtr.Read Then
          a_int_id = CType(dtr("id"), Integer)
        Else
          strMSG = "No se insertó el registro"
        End If
      Catch ex As Exception
        strMSG = ex.Message
      Finally
        If Not dtr Is Nothing Then If Not dtr.IsClosed Then dtr.Close()
      End Try
      Return strMSG
    End Function



    ''' <summary>
    ''' Sets the active flag of row a_int_id to the current a_bol_active, so one method both
    ''' activates and deactivates. The bulk methods rely on this by setting a_bol_active before each
    ''' call.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      Dim f_int_filasafectadas As Integer
      Dim strMSG As String = ""
      Dim cmd As Common.DbCommand
      If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      cmd = m_db.GetSqlStringCommand("act_pro_actividad_factorexito")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
      m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
      m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        If Not p_trn Is Nothing Then
          f_int_filasafectadas = m_db.ExecuteNonQuery(cmd, p_trn)
        Else
          f_int_filasafectadas = m_db.ExecuteNonQuery(cmd)
        End If
      Catch ex As Exception
        strMSG = Me.GetType.Name & " - f_strActivar : " & ex.Message
      End Try
      Return strMSG
    End Function


    ''' <summary>
    ''' Shared form of f_strActivar for callers holding text values. p_int_id goes through CInt
    ''' before the Try, so non-numeric text throws instead of returning a message. p_bol_active
    ''' equal to "0" deactivates, and any other text, including an empty string, activates.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
      Dim f_int_filasafectadas As Integer
      Dim strMSG As String = ""
      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim cmd As Common.DbCommand = db.GetSqlStringCommand("act_pro_actividad_factorexito")
      cmd.CommandType = CommandType.StoredProcedure
      db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
      db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
      Try
        If Not p_trn Is Nothing Then
          f_int_filasafectadas = db.ExecuteNonQuery(cmd, p_trn)
        Else
          f_int_filasafectadas = db.ExecuteNonQuery(cmd)
        End If
      Catch ex As Exception
        strMSG = " - f_strActivarXID : " & ex.Message
      End Try
      Return strMSG
    End Function


    Public Shared Function f_dttpro_actividad_factorexitos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
      Dim dts As New DataSet
      Dim cmd As Common.DbCommand
      Dim m_db As Database
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      If p_str_eid = "" Then
        cmd = m_db.GetSqlStringCommand("sel_pro_actividad_factorexitos")
      Else
        cmd = m_db.GetSqlStringCommand("sel_pro_actividad_factorexitos_m")
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If
      cmd.CommandType = CommandType.StoredProcedure
      If p_str_filtro <> "" Then m_db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
      If p_str_orden <> "" Then m_db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
      If p_str_campos <> "" Then m_db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
      Try
        dts = m_db.ExecuteDataSet(cmd)
        dts.Tables(0).TableName = "pro_actividad_factorexito"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttpro_actividad_factorexitos : " & ex.Message)
      End Try
    End Function


    ''' <summary>
    ''' Uses the same eid-based choice between the plain and _m procedures as
    ''' f_dttpro_actividad_factorexitos, but with no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListapro_actividad_factorexitos(ByVal p_str_eid As String) As DataTable
      Dim dts As New DataSet
      Dim cmd As Common.DbCommand
      Dim m_db As Database
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      If p_str_eid = "" Then
        cmd = m_db.GetSqlStringCommand("lis_pro_actividad_factorexitos")
      Else
        cmd = m_db.GetSqlStringCommand("lis_pro_actividad_factorexitos_m")
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If
      cmd.CommandType = CommandType.StoredProcedure
      Try
        dts = m_db.ExecuteDataSet(cmd)
        dts.Tables(0).TableName = "pro_actividad_factorexito"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(" - f_dttListapro_actividad_factorexitos : " & ex.Message)
      End Try
    End Function


    ''' <summary>
    ''' Fills the two aux strings for row a_int_id only when the procedure returns exactly one table
    ''' with exactly one row; any other shape leaves them unchanged.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
      Dim dts As New DataSet
      Dim cmd As Common.DbCommand
      cmd = m_db.GetSqlStringCommand("reg_pro_actividad_factorexito_aux")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
      Try
        dts = m_db.ExecuteDataSet(cmd)
        If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
          a_str_actividad_aux = CType(dts.Tables(0).Rows(0)("actividad"), String)
          a_str_factorexito_aux = CType(dts.Tables(0).Rows(0)("factorexito"), String)
        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Makes the active links of actividad p_int_idactividad match the factorexito array in one
    ''' transaction. Every existing row is first deactivated, then each array value either
    ''' reactivates its row or is inserted as a new one. Example: rows 10 (factor 3) and 11 (factor
    ''' 5) with factorexito {5, 7} end with 10 inactive, 11 active and a new row for 7. An empty
    ''' array only deactivates. Returns the gathered messages, which are empty when the transaction
    ''' committed.
    ''' </summary>
    Public Function f_str_actualizarXactividad(ByVal factorexito As Integer(), ByVal p_int_idactividad As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
      Dim strMSG As String = ""
      Dim f_dbConection As Common.DbConnection
      Dim f_dbTran As Common.DbTransaction
      If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      f_dbConection = m_db.CreateConnection
      Using f_dbConection
        f_dbConection.Open()
        f_dbTran = f_dbConection.BeginTransaction
        Try
        ' Existing rows are read once, before any change, and the table is never re-read. As a
        ' result, a value repeated in factorexito that had no row is inserted once for each
        ' occurrence.
        Dim f_dttResultado As DataTable = f_dttpro_actividad_factorexitos("[id_actividad]=" & CStr(p_int_idactividad), "", "id,[id_factorexito],active", p_str_eid)
        ' Setting a_bol_active to false makes each f_strActivar in the next loop a deactivation.
        Me.a_bol_active = False
        For Each e As DataRow In f_dttResultado.Rows
          Me.a_int_id = CType(e("id"), Integer)
          ' f_strActivar and f_strInsertar catch their own errors and return them as text. Those
          ' errors are appended here and do not reach the Catch; any appended error makes the
          ' transaction roll back instead of commit.
          strMSG &= f_strActivar(f_dbTran)
        Next
        ' a_bol_active doubles as the found flag. It is reset for each value and set true when a
        ' matching row is reactivated, so it is still false afterwards only if no row matched,
        ' which triggers the insert.
        For Each r As Integer In factorexito
          Me.a_bol_active = False
          For Each e As DataRow In f_dttResultado.Rows
            ' Exit For stops at the first matching row, so when two rows share a factor, only the
            ' first one is reactivated.
            If r = e("id_factorexito") Then
              Me.a_bol_active = True
              Me.a_int_id = CType(e("id"), Integer)
              strMSG &= f_strActivar(f_dbTran)
              Exit For
            End If
          Next
          If Me.a_bol_active = False Then
            Me.a_int_id_actividad = p_int_idactividad
            Me.a_int_id_factorexito = r
            ' f_strInsertar uses a_str_actividad_factorexito as the caller left it and overwrites
            ' a_int_id with the new row's id.
            strMSG &= f_strInsertar(p_str_uid, p_str_eid, f_dbTran)
          End If
        Next

          ' Commit requires every gathered message to be empty, so a single returned error undoes
          ' all the deactivations, reactivations and inserts made so far.
          If strMSG = "" Then
            f_dbTran.Commit()
          Else
            f_dbTran.Rollback()
          End If
        Catch ex As Exception
          ' An exception that escapes the returned-message path, such as one from the select, is
          ' rolled back here. A failure of the rollback itself is appended to the message rather
          ' than thrown.
          Try
            f_dbTran.Rollback()
            strMSG &= ex.Message
          Catch ex2 As Exception
            strMSG &= "Rollback Exception Type: " & ex2.GetType.ToString()
            strMSG &= " - Message: " & ex2.Message
          End Try
        Finally
          ' The connection is closed explicitly here and disposed again when Using ends.
          f_dbConection.Close()
        End Try
      End Using
      Return strMSG
    End Function

    ''' <summary>
    ''' Works like f_str_actualizarXactividad with the roles swapped. Rows of factorexito
    ''' p_int_idfactorexito are deactivated, then each id in actividad reactivates its matching row
    ''' or is inserted with this factorexito, and the transaction commits only when no message was
    ''' gathered.
    ''' </summary>
    Public Function f_str_actualizarXfactorexito(ByVal actividad As Integer(), ByVal p_int_idfactorexito As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
      Dim strMSG As String = ""
      Dim f_dbConection As Common.DbConnection
      Dim f_dbTran As Common.DbTransaction
      If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      f_dbConection = m_db.CreateConnection
      Using f_dbConection
        f_dbConection.Open()
        f_dbTran = f_dbConection.BeginTransaction
        Try
        Dim f_dttResultado As DataTable = f_dttpro_actividad_factorexitos("[id_factorexito]=" & CStr(p_int_idfactorexito), "", "id,[id_actividad],active", p_str_eid)
        Me.a_bol_active = False
        For Each e As DataRow In f_dttResultado.Rows
          Me.a_int_id = CType(e("id"), Integer)
          strMSG &= f_strActivar(f_dbTran)
        Next
        For Each r As Integer In actividad
          Me.a_bol_active = False
          For Each e As DataRow In f_dttResultado.Rows
            ' Rows are matched on id_actividad here, and the same first-match and repeated-value
            ' behaviour as in the other bulk method applies.
            If r = e("id_actividad") Then
              Me.a_bol_active = True
              Me.a_int_id = CType(e("id"), Integer)
              strMSG &= f_strActivar(f_dbTran)
              Exit For
            End If
          Next
          If Me.a_bol_active = False Then
            Me.a_int_id_factorexito = p_int_idfactorexito
            Me.a_int_id_actividad = r
            strMSG &= f_strInsertar(p_str_uid, p_str_eid, f_dbTran)
          End If
        Next
          If strMSG = "" Then
            f_dbTran.Commit()
          Else
            f_dbTran.Rollback()
          End If
        Catch ex As Exception
          Try
            f_dbTran.Rollback()
            strMSG &= ex.Message
          Catch ex2 As Exception
            strMSG &= "Rollback Exception Type: " & ex2.GetType.ToString()
            strMSG &= " - Message: " & ex2.Message
          End Try
        Finally
          f_dbConection.Close()
        End Try
      End Using
      Return strMSG
    End Function


  End Class
End Namespace
