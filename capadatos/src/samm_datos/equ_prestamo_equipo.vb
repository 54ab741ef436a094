' Maps one row linking a loan to a piece of equipment onto an object, and moves it to and from the
' database through stored procedures run with the Enterprise Library Database class. Public a_
' fields hold the values callers edit, while private m_ fields keep the values as last loaded, so
' f_strActualizar can send only the columns whose a_ value differs. Instance methods share m_db,
' which the constructors create and several methods recreate when it is Nothing after
' deserialization. Shared methods open their own Database to activate a row by id and to list
' rows. The two f_str_actualizarX methods reconcile all links of one loan or one piece of
' equipment in a single transaction: they deactivate every existing link, then reactivate or
' insert one link per requested id.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Web

Namespace capadatos.samm_datos
<Serializable()> _
Public Class equ_prestamo_equipo
''' <summary>
''' Public a_ fields are the working values. Callers set them before calling f_strActualizar,
''' f_strInsertar or f_strActivar, and the constructor that takes an id fills them from the stored
''' row.
''' </summary>
Public a_int_id As Integer = 0
Public a_bol_active As Boolean = True
Public a_str_prestamo_equipo As String = ""
''' <summary>
''' Stays 1/1/1900 when the column is NULL or no row was loaded, and f_strInsertar sends that value
''' to the insert procedure as it is.
''' </summary>
Public a_dat_fechaDevolucion_ff As DateTime = #1/1/1900#
Public a_int_id_prestamo As Integer = 0
''' <summary>
''' The two _aux strings are filled only by f_str_enlazarAuxiliares and are not sent by the update
''' or insert calls.
''' </summary>
Public a_str_prestamo_aux As String = ""
Public a_int_id_equipo As Integer = 0
Public a_str_equipo_aux As String = ""
''' <summary>
''' Private m_ fields copy the loaded values and are compared with the a_ fields in f_strActualizar.
''' Nothing in this class refreshes them after an update, so a changed value still counts as changed
''' on later calls.
''' </summary>
Private m_int_id As Integer = 0
Private m_bol_active As Boolean = True
Private m_str_prestamo_equipo As String = ""
Private m_dat_fechaDevolucion_ff As DateTime = #1/1/1900#
Private m_int_id_prestamo As Integer = 0
Private m_str_prestamo_aux As String = ""
Private m_int_id_equipo As Integer = 0
Private m_str_equipo_aux As String = ""
''' <summary>
''' uid and eid are set only from the loaded row or by f_strInsertar, and are read through the
''' getters below.
''' </summary>
Private m_str_uid As String = ""
Private m_str_eid As String = ""
''' <summary>
''' The user id passed to the constructor. Every write sends it as the modifying user, and
''' f_strInsertar also sends it as the creating user.
''' </summary>
Private m_int_id_usuario_modifico As Integer = 0
''' <summary>
''' Not serialized, so a deserialized instance has m_db = Nothing until a method that uses it recreates it.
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
''' <summary>
''' Builds an empty record for inserting, with a_int_id = 0; only the database handle and the
''' modifying user are set.
''' </summary>
Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
    m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
End Sub
''' <summary>
''' Loads the row with the given id through reg_equ_prestamo_equipo. If the procedure returns no
''' row, every field keeps its default, so a_int_id stays 0.
''' </summary>
Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
    m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim Dr_instancia As SqlDataReader = Nothing
    Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("reg_equ_prestamo_equipo")
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
    m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, p_id)
    Try
        Dr_instancia = m_db.ExecuteReader(Cmd_Comando)
        If Dr_instancia.Read Then
            ' Each column is copied only when its runtime type is not DBNull, so a NULL column
            ' leaves the default in place. The a_ and m_ copies get the same value, so the record
            ' starts with no pending changes.
            If Dr_instancia("id").GetType.ToString <> "System.DBNull" Then
                a_int_id = Dr_instancia("id")
                m_int_id = a_int_id
            End If
            ' uid and eid have no public a_ counterpart and cannot be changed through
            ' f_strActualizar.
            If Dr_instancia("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = Dr_instancia("uid")
            If Dr_instancia("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = Dr_instancia("eid")
            If Dr_instancia("active").GetType.ToString <> "System.DBNull" Then
                a_bol_active = Dr_instancia("active")
                m_bol_active = a_bol_active
            End If
            If Dr_instancia("prestamo_equipo").GetType.ToString <> "System.DBNull" Then
                a_str_prestamo_equipo = Dr_instancia("prestamo_equipo")
                m_str_prestamo_equipo = a_str_prestamo_equipo
            End If
            If Dr_instancia("fechaDevolucion_ff").GetType.ToString <> "System.DBNull" Then
                a_dat_fechaDevolucion_ff = Dr_instancia("fechaDevolucion_ff")
                m_dat_fechaDevolucion_ff = a_dat_fechaDevolucion_ff
            End If
            If Dr_instancia("id_prestamo").GetType.ToString <> "System.DBNull" Then
                a_int_id_prestamo = Dr_instancia("id_prestamo")
                m_int_id_prestamo = a_int_id_prestamo
            End If
            If Dr_instancia("id_equipo").GetType.ToString <> "System.DBNull" Then
                a_int_id_equipo = Dr_instancia("id_equipo")
                m_int_id_equipo = a_int_id_equipo
            End If
        End If
    Catch ex As Exception
        ' The reader is closed before rethrowing, and the Finally block checks IsClosed, so the
        ' second close is skipped. The new exception carries the class name and the original
        ' message.
        If Not Dr_instancia Is Nothing Then
            If Not Dr_instancia.IsClosed Then Dr_instancia.Close()
        End If
        Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
    Finally
        If Not Dr_instancia Is Nothing Then
            If Not Dr_instancia.IsClosed Then Dr_instancia.Close()
        End If
    End Try
End Sub
Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    f_strActualizar = ""
    If m_db Is Nothing Then
       m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim Cmd_Comando As DbCommand
    Cmd_Comando = m_db.GetSqlStringCommand("upd_equ_prestamo_equipo")
    Dim i_int_filasAfectadas As Integer
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    ' The id is always taken from a_int_id, so changing it before the call targets a different
    ' row.
    m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, a_int_id)
    If a_bol_active <> m_bol_active Then
        m_db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
    End If
    If a_str_prestamo_equipo <> m_str_prestamo_equipo Then
        m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo", DbType.String, a_str_prestamo_equipo)
    End If
    If a_dat_fechaDevolucion_ff <> m_dat_fechaDevolucion_ff Then
        m_db.AddInParameter(Cmd_Comando, "@p_fechaDevolucion_ff", DbType.DateTime, a_dat_fechaDevolucion_ff)
    End If
    If a_int_id_prestamo <> m_int_id_prestamo Then
        m_db.AddInParameter(Cmd_Comando, "@p_id_prestamo", DbType.Int32, a_int_id_prestamo)
    End If
    If a_int_id_equipo <> m_int_id_equipo Then
        m_db.AddInParameter(Cmd_Comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
    End If
    m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
        ' With a transaction, the command runs on that transaction's connection; without one, the
        ' Database opens and closes its own connection.
        If Not p_trn Is Nothing Then
            i_int_filasAfectadas = m_db.ExecuteNonQuery(Cmd_Comando, p_trn)
        Else
            i_int_filasAfectadas = m_db.ExecuteNonQuery(Cmd_Comando)
        End If
    Catch ex As Exception
        f_strActualizar = ex.Message
    End Try
End Function
''' <summary>
''' Inserts a new link from the current a_ values and the given uid and eid, storing both in the m_
''' fields first; the active flag is not sent. On success, the procedure's first row supplies the
''' new id, which is written to a_int_id, and an empty string is returned. No row yields a fixed
''' Spanish message, and an exception yields its message.
''' </summary>
Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
    If m_db Is Nothing Then
       m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim Dr_instancia As SqlDataReader = Nothing
    Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo")
    Dim i_str_accion As String = ""
    m_str_eid = p_str_eid
    m_str_uid = p_str_uid
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, m_str_uid)
    m_db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, m_str_eid)
    m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo", DbType.String, a_str_prestamo_equipo)
    m_db.AddInParameter(Cmd_Comando, "@p_fechaDevolucion_ff", DbType.DateTime, a_dat_fechaDevolucion_ff)
    m_db.AddInParameter(Cmd_Comando, "@p_id_prestamo", DbType.Int32, a_int_id_prestamo)
    m_db.AddInParameter(Cmd_Comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
    m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
    m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
        If Not p_trn Is Nothing Then
            Dr_instancia = m_db.ExecuteReader(Cmd_Comando, p_trn)
        Else
            Dr_instancia = m_db.ExecuteReader(Cmd_Comando)
        End If
        If Dr_instancia.Read Then
            ' Only a_int_id is updated and the m_ snapshot keeps its old values, so a later
            ' f_strActualizar on this instance compares against the values from before the insert.
            a_int_id = Dr_instancia("id")
          Else
            i_str_accion = "No se insertó el registro"
        End If
    Catch ex As Exception
        i_str_accion = ex.Message
    Finally
        If Not Dr_instancia Is Nothing Then
            If Not Dr_instancia.IsClosed Then Dr_instancia.Close()
        End If
    End Try
    Return i_str_accion
End Function
''' <summary>
''' Sets the active flag of row a_int_id to a_bol_active, whether or not it changed. Errors come
''' back as text prefixed with the class and method name rather than as exceptions, which lets the
''' bulk methods below collect them.
''' </summary>
Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    f_strActivar = ""
    If m_db Is Nothing Then
       m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim Cmd_Comando As DbCommand
    Cmd_Comando = m_db.GetSqlStringCommand("act_equ_prestamo_equipo")
    Dim i_int_filasAfectadas As Integer
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, a_int_id)
    m_db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
    m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
        If Not p_trn Is Nothing Then
            i_int_filasAfectadas = m_db.ExecuteNonQuery(Cmd_Comando, p_trn)
        Else
            i_int_filasAfectadas = m_db.ExecuteNonQuery(Cmd_Comando)
        End If
    Catch ex As Exception
        f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message
    End Try
End Function
''' <summary>
''' Shared form of f_strActivar that takes string inputs. The id is converted with CInt before the
''' Try, so a non-numeric id throws instead of returning text. The flag is False only for exactly
''' "0", so "1", "true" or "" all activate. p_trn must be passed but may be Nothing.
''' </summary>
Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
    f_strActivarXID = ""
    Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim Cmd_Comando As DbCommand = db.GetSqlStringCommand("act_equ_prestamo_equipo")
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, CInt(p_int_id))
    db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
    db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
    Dim i_int_filasAfectadas As Integer
    Try
        If Not p_trn Is Nothing Then
            i_int_filasAfectadas = db.ExecuteNonQuery(Cmd_Comando, p_trn)
        Else
            i_int_filasAfectadas = db.ExecuteNonQuery(Cmd_Comando)
        End If
    Catch ex As Exception
        f_strActivarXID = " - f_strActivarXID : " + ex.Message
    End Try
End Function
Public Shared Function f_dttequ_prestamo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
    Dim ds_instancia As New DataSet
    Dim dt_tabla As DataTable
    Dim Cmd_Comando As DbCommand
    Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    If p_str_eid = "" Then
        Cmd_Comando = db.GetSqlStringCommand("sel_equ_prestamo_equipos")
    Else
        Cmd_Comando = db.GetSqlStringCommand("sel_equ_prestamo_equipos_m")
        db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, p_str_eid)
    End If
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    If p_str_filtro <> "" Then
        db.AddInParameter(Cmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
    End If
    If p_str_orden <> "" Then
        db.AddInParameter(Cmd_Comando, "@p_orden", DbType.String, p_str_orden)
    End If
    If p_str_campos <> "" Then
        db.AddInParameter(Cmd_Comando, "@p_campos", DbType.String, p_str_campos)
    End If
    Try
        ds_instancia = db.ExecuteDataSet(Cmd_Comando)
        ' Only the first result table is renamed and returned; any further tables are ignored.
        ds_instancia.Tables(0).TableName = "equ_prestamo_equipo"
        dt_tabla = ds_instancia.Tables(0)
        Return dt_tabla
    Catch ex As Exception
        Throw New Exception("f_dttequ_prestamo_equipos : " & ex.Message)
    End Try
End Function
''' <summary>
''' Uses the same eid choice as above, between lis_equ_prestamo_equipos and its _m variant, but with
''' no filter, order or column parameters.
''' </summary>
Public Shared Function f_dttListaequ_prestamo_equipos(ByVal p_str_eid As String) As DataTable
    Dim ds_instancia As New DataSet
    Dim dt_tabla As DataTable
    Dim Cmd_Comando As DbCommand
    Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    If p_str_eid = "" Then
        Cmd_Comando = db.GetSqlStringCommand("lis_equ_prestamo_equipos")
    Else
        Cmd_Comando = db.GetSqlStringCommand("lis_equ_prestamo_equipos_m")
        db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, p_str_eid)
    End If
    Cmd_Comando.CommandType = CommandType.StoredProcedure
    Try
        ds_instancia = db.ExecuteDataSet(Cmd_Comando)
        ds_instancia.Tables(0).TableName = "equ_prestamo_equipo"
        dt_tabla = ds_instancia.Tables(0)
        Return dt_tabla
    Catch ex As Exception
        Throw New Exception(" - f_dttListaequ_prestamo_equipos : " & ex.Message)
    End Try
End Function
 ''' <summary>
 ''' Reads the display text of the linked loan and equipment for a_int_id into the two _aux fields.
 ''' It uses m_db without recreating it, so it needs an instance whose m_db is set. The fields
 ''' change only when exactly one table with exactly one row comes back; otherwise they keep their
 ''' earlier values.
 ''' </summary>
 Public Sub f_str_enlazarAuxiliares()
   Dim ds_aux As New DataSet
   Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("reg_equ_prestamo_equipo_aux")
   Cmd_Comando.CommandType = CommandType.StoredProcedure
   m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, a_int_id)
   Try
     ds_aux = m_db.ExecuteDataSet(Cmd_Comando)
     If ds_aux.Tables.Count = 1 AndAlso ds_aux.Tables(0).Rows.Count = 1 Then
      a_str_prestamo_aux = ds_aux.Tables(0).Rows(0)("prestamo")
      a_str_equipo_aux = ds_aux.Tables(0).Rows(0)("equipo")
     End If
   Catch ex As Exception
     Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
   End Try
 End Sub
''' <summary>
''' Runs the same ins_equ_prestamo_equipo_aux procedure, with the same parameters, as
''' f_strInsertar_equ_prestamo_equipo_aux. The result is the v_count column of the first row of the
''' last returned table. If that table is empty or the call fails, the exception message is returned
''' instead.
''' </summary>
Public  Function f_strActualizar_equ_prestamo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo_equipo_prestamo_prestamo As String, ByVal p_str_prestamo_equipo_prestamo_prestamo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo As String, ByVal p_str_prestamo_equipo_equipo_equipo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo_serial As String) As String
     Dim p_ds_aux As New DataSet
     Dim p_retorno As String = ""
     Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo_aux")
     Cmd_Comando.CommandType = CommandType.StoredProcedure
     m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, p_str_uid)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_prestamo_prestamo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_prestamo_prestamo_codigo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo_codigo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo", DbType.String, p_str_prestamo_equipo_equipo_equipo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo_codigo", DbType.String, p_str_prestamo_equipo_equipo_equipo_codigo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo_serial", DbType.String, p_str_prestamo_equipo_equipo_equipo_serial)
     Try
     p_ds_aux = m_db.ExecuteDataSet(Cmd_Comando)
     p_retorno = p_ds_aux.Tables(p_ds_aux.Tables.Count - 1).Rows(0)("v_count")
     p_ds_aux.Dispose()
   Catch ex As Exception
       p_retorno = ex.Message
   End Try
     Return p_retorno
End Function
    ''' <summary>
    ''' Returns v_count from the first row of the last result table, or the exception message. Like
    ''' the method above, it needs m_db to be set.
    ''' </summary>
    Public  Function f_strInsertar_equ_prestamo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo_equipo_prestamo_prestamo As String, ByVal p_str_prestamo_equipo_prestamo_prestamo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo As String, ByVal p_str_prestamo_equipo_equipo_equipo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo_serial As String) As String
     Dim p_ds_aux As New DataSet
     Dim p_retorno As String = ""
     Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo_aux")
     Cmd_Comando.CommandType = CommandType.StoredProcedure
     m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, p_str_uid)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_prestamo_prestamo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_prestamo_prestamo_codigo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo_codigo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo", DbType.String, p_str_prestamo_equipo_equipo_equipo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo_codigo", DbType.String, p_str_prestamo_equipo_equipo_equipo_codigo)
     m_db.AddInParameter(Cmd_Comando, "@p_prestamo_equipo_equipo_equipo_serial", DbType.String, p_str_prestamo_equipo_equipo_equipo_serial)
     Try
     p_ds_aux = m_db.ExecuteDataSet(Cmd_Comando)
     p_retorno = p_ds_aux.Tables(p_ds_aux.Tables.Count - 1).Rows(0)("v_count")
     p_ds_aux.Dispose()
   Catch ex As Exception
       p_retorno = ex.Message
   End Try
     Return p_retorno
End Function
    ''' <summary>
    ''' Makes the active links of loan p_int_idprestamo match the equipment ids in equipo, all in
    ''' one transaction. Example: the loan has rows for equipment 3 and 5, and equipo is {5, 9}.
    ''' Both rows are deactivated, the row for 5 is reactivated, a row for 9 is inserted, and 3
    ''' stays inactive. The returned text joins every message from the inner calls, so an empty
    ''' string means every call succeeded.
    ''' </summary>
    Public  Function f_str_actualizarXprestamo(ByVal equipo() As Integer, ByVal p_int_idprestamo As Integer, ByVal p_str_eid As String,ByVal p_str_uid As String) As String
     Dim i_str_accion As String = ""
     If m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
     End If
     Dim cn As System.Data.Common.DbConnection = m_db.CreateConnection
     Using cn
      cn.Open()
      Dim trn As System.Data.Common.DbTransaction = cn.BeginTransaction
      Try
       Dim ls_equ_prestamo_equipo As DataTable
       ' The current links are read by the shared method on its own connection, outside the
       ' transaction, so rows inserted below are not in this table. If an id repeats in equipo and
       ' had no existing row, it is inserted again.
       ls_equ_prestamo_equipo = f_dttequ_prestamo_equipos("[id_prestamo]=" & p_int_idprestamo,"","id,[id_equipo],active",p_str_eid)
       ' a_bol_active is both the value sent by f_strActivar and the found flag of the loop below,
       ' so its value at each call matters.
       a_bol_active = False
       For Each activo As DataRow In ls_equ_prestamo_equipo.Rows
       a_int_id = activo("id")
       ' f_strActivar and f_strInsertar return errors as text instead of throwing. Such failures
       ' are appended to the result and the transaction is still committed; only exceptions raised
       ' directly in this block reach the rollback branch.
       i_str_accion = i_str_accion & f_strActivar(trn)
       Next
       For Each bloque As Integer In equipo
         a_bol_active = False
         For Each row As DataRow In ls_equ_prestamo_equipo.Rows
         ' The first matching row is reactivated and the search stops. Setting a_bol_active to
         ' True also marks that no insert is needed for this id.
         If bloque = row("id_equipo") Then
         a_bol_active = True
         a_int_id = row("id")
         i_str_accion = i_str_accion & f_strActivar(trn)
         Exit For
         End If
         Next
         If a_bol_active = False Then
         ' The insert uses the current a_ values, so the loan id and equipment id are set here.
         ' a_dat_fechaDevolucion_ff and a_str_prestamo_equipo carry whatever the instance already
         ' holds into every new row.
         a_int_id_prestamo = p_int_idprestamo
         a_int_id_equipo = bloque
         i_str_accion = i_str_accion & f_strInsertar(p_str_uid, p_str_eid, trn)
         End If
       Next
    trn.Commit()
    Catch ex As Exception
     ' Rollback failures are caught, so the message built so far is kept and the rollback error's
     ' type and message are appended to it.
     Try
      trn.Rollback()
      i_str_accion = i_str_accion + ex.Message
    Catch ex2 As Exception
      i_str_accion = i_str_accion + "Rollback Exception Type: " & ex2.GetType().ToString
      i_str_accion = i_str_accion + " - Message: " & ex2.Message
    End Try
    Finally
      ' This Close and the end of the Using block both release the connection; closing a
      ' connection that is already closed has no effect.
      cn.Close()
    End Try
    End Using
    Return i_str_accion
End Function
 ''' <summary>
 ''' Works like f_str_actualizarXprestamo with the roles swapped. It reconciles the loan links of
 ''' equipment p_int_idequipo against the ids in prestamo: it deactivates all existing rows,
 ''' reactivates matches and inserts the rest, with the same transaction and error-text rules.
 ''' </summary>
 Public Function f_str_actualizarXequipo(ByVal prestamo() As Integer, ByVal p_int_idequipo As Integer, ByVal p_str_eid As String,ByVal p_str_uid As String) As String
     Dim i_str_accion As String = ""
     If m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
     End If
     Dim cn As System.Data.Common.DbConnection = m_db.CreateConnection
     Using cn
      cn.Open()
      Dim trn As System.Data.Common.DbTransaction = cn.BeginTransaction
      Try
       Dim ls_equ_prestamo_equipo As DataTable
       ' As above, this list is read outside the transaction, so later iterations do not see rows
       ' inserted in this call.
       ls_equ_prestamo_equipo = f_dttequ_prestamo_equipos("[id_equipo]=" & p_int_idequipo,"","id,[id_prestamo],active",p_str_eid)
       a_bol_active = False
       For Each activo As DataRow In ls_equ_prestamo_equipo.Rows
       a_int_id = activo("id")
       i_str_accion = i_str_accion & f_strActivar(trn)
       Next
       For Each bloque As Integer In prestamo
         a_bol_active = False
         For Each row As DataRow In ls_equ_prestamo_equipo.Rows
         If bloque = row("id_prestamo") Then
         a_bol_active = True
         a_int_id = row("id")
         i_str_accion = i_str_accion & f_strActivar(trn)
         Exit For
         End If
         Next
         If a_bol_active = False Then
           a_int_id_equipo = p_int_idequipo
           a_int_id_prestamo = bloque
           i_str_accion = i_str_accion & f_strInsertar(p_str_uid, p_str_eid, trn)
         End If
       Next
    trn.Commit()
    Catch ex As Exception
     Try
      trn.Rollback()
      i_str_accion = i_str_accion + ex.Message
    Catch ex2 As Exception
      i_str_accion = i_str_accion + "Rollback Exception Type: " & ex2.GetType().ToString
      i_str_accion = i_str_accion + " - Message: " & ex2.Message
    End Try
    Finally
      cn.Close()
    End Try
    End Using
    Return i_str_accion
End Function
End Class
End Namespace
