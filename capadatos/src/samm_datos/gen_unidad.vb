' Maps one unit record to stored procedures through an Enterprise Library Database. The public a_
' fields hold the values callers edit. The private m_ fields keep the values as loaded, so
' f_strActualizar can send only the columns that changed. The id constructor loads a record and
' f_strInsertar creates one and fills in its id; the shared functions open their own Database to
' list rows or switch the active flag by id. Read methods throw wrapped exceptions, while write
' methods return the error text, or an empty string on success.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Binary serialization copies the field values but not m_db, which is marked NonSerialized, so a
''' deserialized instance has m_db set to Nothing.
''' </summary>
<Serializable()> _
Public Class gen_unidad
 ''' <summary>
 ''' Editable values. Set these before calling f_strActualizar, f_strInsertar or f_strActivar, which
 ''' read them as parameters.
 ''' </summary>
 Public a_int_id As Integer = 0
 Public a_bol_active As Boolean = True
 Public a_str_unidad As String = ""
 Public a_str_unidad_codigo As String = ""
 ''' <summary>
 ''' Values as loaded by the id constructor, set together with the matching a_ field. With the
 ''' one-argument constructor they keep these defaults, so f_strActualizar sends a field only if it
 ''' differs from 0, True or "".
 ''' </summary>
 Private m_int_id As Integer = 0
 Private m_bol_active As Boolean = True
 Private m_str_unidad As String = ""
 Private m_str_unidad_codigo As String = ""

    ''' <summary>
    ''' Filled only by the loading constructor or by f_strInsertar. The class has no other setter
    ''' for these.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to the constructor. Every write sends it as the modifying user, and
    ''' f_strInsertar also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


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
 ''' Only f_strInsertar rebuilds this when it is Nothing. The other instance methods use it as it
 ''' is, so they need an instance built by a constructor.
 ''' </summary>
 <NonSerialized()> _
 Private m_db As Database

    ''' <summary>
    ''' Constructor for a record that does not exist yet. It opens the Database but reads nothing,
    ''' so a_int_id stays 0 until f_strInsertar succeeds.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim cnn As New conexion

        m_db = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record by id through reg_gen_unidad and reads only the first row. If no row comes
    ''' back, no error is raised and every field keeps its default.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim cnn As New conexion

        m_db = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_unidad")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(cmd)
            If dr.Read() Then
                ' A DBNull column is skipped and the field keeps its default. Setting the a_ and
                ' m_ copies together means a freshly loaded object has nothing pending for
                ' f_strActualizar.
                If dr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = dr.Item("id")
                    m_int_id = Me.a_int_id
         End If
                ' uid and eid have no public field. They can only be read through f_str_getUid and
                ' f_str_getEid.
                If dr.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dr.Item("uid")
                End If
                If dr.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dr.Item("eid")
                End If
         If dr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = dr.Item("active")
                    m_bol_active = Me.a_bol_active
         End If
         If dr.Item("unidad").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_unidad = dr.Item("unidad")
                    m_str_unidad = Me.a_str_unidad
         End If
         If dr.Item("unidad_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_unidad_codigo = dr.Item("unidad_codigo")
                    m_str_unidad_codigo = Me.a_str_unidad_codigo
         End If
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing. The Finally block checks IsClosed, so it does
            ' not close the reader a second time.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                dr.Close()
            End If
            End If
            ' The caller gets a plain Exception whose message is the class name followed by the
            ' original message.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim iRes As Integer
        Dim strRes As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_gen_unidad")
    cmd.CommandType = CommandType.StoredProcedure
       m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
       If Me.a_bol_active <> m_bol_active Then
             m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
       End If
       If Me.a_str_unidad <> m_str_unidad Then
             m_db.AddInParameter(cmd, "@p_unidad", DbType.String, Me.a_str_unidad)
       End If
       If Me.a_str_unidad_codigo <> m_str_unidad_codigo Then
             m_db.AddInParameter(cmd, "@p_unidad_codigo", DbType.String, Me.a_str_unidad_codigo)
       End If
       m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
       Try
            ' If a transaction is given, the command runs inside it and the caller commits or
            ' rolls back. Without one, the call stands alone.
            If Not p_trn Is Nothing Then
                iRes = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
        iRes = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' iRes is not examined, so a call that affects zero rows still returns "".
            strRes = ex.Message
        End Try
    Return strRes
    End Function

    ''' <summary>
    ''' Inserts the current unidad and unidad_codigo with the given uid and eid, which are also
    ''' stored for the getters. The active flag is not sent. On success the id from the first result
    ''' row goes into a_int_id.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' m_db is Nothing after deserialization, so it is rebuilt here before the command is
        ' created.
        If (m_db Is Nothing) Then
            Dim cnn As New conexion
            m_db = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
        End If
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_unidad")
        Dim strRes As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_unidad", DbType.String, Me.a_str_unidad)
        m_db.AddInParameter(cmd, "@p_unidad_codigo", DbType.String, Me.a_str_unidad_codigo)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            ' An empty result set is reported as a failure message, not as an exception.
            If dr.Read() Then
                ' The m_ snapshots are not updated here. A later f_strActualizar on this object
                ' therefore compares against the constructor defaults.
                Me.a_int_id = dr.Item("id")
            Else
                strRes = "No se insertó el registro"
            End If
        Catch ex As Exception
            strRes = ex.Message
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
       End Try
       Return strRes

  End Function

  ''' <summary>
  ''' Sends a_bol_active every time, unlike f_strActualizar, which sends it only when it has
  ''' changed. The error text is prefixed with the class and method name.
  ''' </summary>
  Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    Dim iRes As Integer
    Dim strRes As String = ""
    Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_gen_unidad")
    cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
    m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
    m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
      If Not p_trn Is Nothing Then
        iRes = m_db.ExecuteNonQuery(cmd, p_trn)
      Else
        iRes = m_db.ExecuteNonQuery(cmd)
      End If
    Catch ex As Exception
      strRes = Me.GetType().Name + " - f_strActivar : " + ex.Message
    End Try
    Return strRes
  End Function

  ''' <summary>
  ''' Shared version for callers holding string values. The id must convert with CInt; that
  ''' conversion happens outside the Try, so a non-numeric id throws instead of returning a message.
  ''' p_trn is required in the signature but may be Nothing.
  ''' </summary>
  Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
    Dim iRes As Integer
    Dim strRes As String = ""
    Dim cnn As New conexion
    Dim db As Database = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
    Dim cmd As DbCommand = db.GetSqlStringCommand("act_gen_unidad")
    cmd.CommandType = CommandType.StoredProcedure
    db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
    ' Only "0" means False. Any other string, including "" or "false", sends True.
    db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
    db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
    Try
      If Not p_trn Is Nothing Then
        iRes = db.ExecuteNonQuery(cmd, p_trn)
      Else
        iRes = db.ExecuteNonQuery(cmd)
      End If
    Catch ex As Exception
      strRes = " - f_strActivarXID : " + ex.Message
    End Try
    Return strRes
  End Function

  Public Shared Function f_dttgen_unidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim cmd As DbCommand
        Dim cnn As New conexion
        Dim db As Database = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
    If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_gen_unidades")
        Else
            cmd = db.GetSqlStringCommand("sel_gen_unidades_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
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
            dst = db.ExecuteDataSet(cmd)
            dst.Tables(0).TableName = "gen_unidad"
            Return dst.Tables(0)
        Catch ex As Exception
      ' Unlike the write methods, failures here are thrown, not returned as text.
      Throw New Exception("f_dttgen_unidades : " + ex.Message)
        End Try
  End Function

  ''' <summary>
  ''' Same eid choice as f_dttgen_unidades but with no filter, order or field parameters, using the
  ''' lis_ procedures.
  ''' </summary>
  Public Shared Function f_dttListagen_unidades(ByVal p_str_eid As String) As DataTable
    Dim dst As New DataSet
    Dim cmd As DbCommand
    Dim cnn As New conexion
    Dim db As Database = conexion.CrearBaseDatos(cnn.f_str_cadenaConexion)
    If p_str_eid = "" Then
      cmd = db.GetSqlStringCommand("lis_gen_unidades")
    Else
      cmd = db.GetSqlStringCommand("lis_gen_unidades_m")
      db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
    End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            dst = db.ExecuteDataSet(cmd)
            dst.Tables(0).TableName = "gen_unidad"
            Return dst.Tables(0)
        Catch ex As Exception
      Throw New Exception(" - f_dttListagen_unidades : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_gen_unidad_aux for a_int_id. It changes no field of this object, and any failure is
    ''' rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dst As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_unidad_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dst = m_db.ExecuteDataSet(cmd)
            If dst.Tables.Count = 1 AndAlso dst.Tables(0).Rows.Count = 1 Then

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns catalogs linked to this unit's a_int_id. The eid chooses between the plain and _m
    ''' procedures, as in the shared list functions. The table is renamed gen_unidad here as well.
    ''' </summary>
    Public Function f_dtt_catalogos(ByVal p_str_eid As String) As DataTable
        Dim dst As DataSet = New DataSet()
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_catalogosXunidad")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_catalogosXunidad_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_unidad", DbType.Int32, Me.a_int_id)
        Try
            dst = m_db.ExecuteDataSet(cmd)
            dst.Tables(0).TableName = "gen_unidad"
            Return dst.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttcatalogo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_catalogos but for attributes, with its own procedures.
    ''' </summary>
    Public Function f_dtt_atributos(ByVal p_str_eid As String) As DataTable
        Dim dst As DataSet = New DataSet()
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_atributosXunidad")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_atributosXunidad_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_unidad", DbType.Int32, Me.a_int_id)
        Try
            dst = m_db.ExecuteDataSet(cmd)
            dst.Tables(0).TableName = "gen_unidad"
            Return dst.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttatributo : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calls ins_gen_unidad_aux with the given values and returns the v_count value as text. A
    ''' caller can tell a count from an error message only by the content of the string.
    ''' </summary>
    Public Function f_strActualizar_gen_unidad_aux(ByVal p_str_uid As String, ByVal p_str_unidad As String, ByVal p_str_unidad_codigo As String) As String
        Dim dst As DataSet = New DataSet()
        Dim strRes As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_unidad_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_unidad", DbType.String, p_str_unidad)
        m_db.AddInParameter(cmd, "@p_unidad_codigo", DbType.String, p_str_unidad_codigo)
        Try
            dst = m_db.ExecuteDataSet(cmd)
            ' The last result table is used, so any earlier result sets from the procedure are
            ' ignored. If that table has no rows, the IndexOutOfRangeException is caught and its
            ' message is returned.
            strRes = dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count")
            dst.Dispose()
        Catch ex As Exception
            strRes = ex.Message
        End Try
        Return strRes
    End Function

    ''' <summary>
    ''' Uses the same procedure and parameters as f_strActualizar_gen_unidad_aux, so both return the
    ''' same kind of result.
    ''' </summary>
    Public Function f_strInsertar_gen_unidad_aux(ByVal p_str_uid As String, ByVal p_str_unidad As String, ByVal p_str_unidad_codigo As String) As String
        Dim dst As DataSet = New DataSet()
        Dim strRes As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_unidad_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_unidad", DbType.String, p_str_unidad)
        m_db.AddInParameter(cmd, "@p_unidad_codigo", DbType.String, p_str_unidad_codigo)
        Try
            dst = m_db.ExecuteDataSet(cmd)
            strRes = dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count")
            dst.Dispose()
        Catch ex As Exception
            strRes = ex.Message
        End Try
        Return strRes
    End Function


End Class
End Namespace
