' Reads one equ_detallePagoAlquiler record into the public a_ fields and keeps a private m_ copy
' of the values last loaded or saved. It writes back through stored procedures called on an
' Enterprise Library Database built from the conexion class. The loading constructor fills both
' copies, f_strActualizar compares them to send only changed columns, and f_strInsertar sends
' every column and keeps the returned id in a_int_id. Shared functions return filtered or list
' tables and switch activation by id without an instance. Write methods accept an optional
' transaction and report failures as a returned message, whereas the reads throw.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.Encoding
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Marked serializable so an instance can be serialized whole; every field except m_db goes with
''' it, including the m_ copies, so change detection in f_strActualizar still works after a round
''' trip.
''' </summary>
<Serializable> _
Public Class equ_detallePagoAlquiler  
   
   #Region "Variables Privadas"
      ''' <summary>
      ''' The public a_ fields hold the current, editable values, and they are what insert, update
      ''' and activation send. a_int_id is filled by the loading constructor or by f_strInsertar,
      ''' and it identifies the row for every later instance call.
      ''' </summary>
      Public a_int_id As Int32 = 0
      Public a_bol_active As Boolean = True
      Public a_str_detallePagoAlquiler As String = ""
      Public a_str_detallePagoAlquiler_codigo As String = ""
      Public a_dbl_valor As Double = 0.0
      Public a_dbl_horometro As Double = 0.0
      Public a_int_id_pagoAlquiler As Int32 = 0
      ''' <summary>
      ''' The _aux fields hold display text, filled only by f_str_enlazarAuxiliares; no write method
      ''' sends them.
      ''' </summary>
      Public a_str_pagoAlquiler_aux As String = ""
      Public a_int_id_equipo As Int32 = 0
      Public a_str_equipo_aux As String = ""
      Public a_dbl_valorMulta As Double = 0.0
      Public a_bol_facturado As Boolean = False
      ''' <summary>
      ''' A NULL date column on load leaves this 1 Jan 1900 default in place, so that value marks a
      ''' missing date in this object.
      ''' </summary>
      Public a_dat_fechaInicial_ff As DateTime = #1/1/1900#
      Public a_dat_fechaFin_ff As DateTime = #1/1/1900#
      Public a_int_id_documento As Int32 = 0
      Public a_str_documento_aux As String = ""
      Public a_int_id_itemDocumento As Int32 = 0
      Public a_str_itemDocumento_aux As String = ""
                  
      ''' <summary>
      ''' Values as last read by the loading constructor or sent by a successful f_strActualizar.
      ''' Insert does not touch them, so on a new
      ''' object they keep their defaults.
      ''' </summary>
      Private m_int_id As Int32 = 0
      Private m_bol_active As Boolean = True
      Private m_str_detallePagoAlquiler As String = ""
      Private m_str_detallePagoAlquiler_codigo As String = ""
      Private m_dbl_valor As Double = 0.0
      Private m_dbl_horometro As Double = 0.0
      Private m_int_id_pagoAlquiler As Int32 = 0
      Private m_str_pagoAlquiler_aux As String = ""
      Private m_int_id_equipo As Int32 = 0
      Private m_str_equipo_aux As String = ""
      Private m_dbl_valorMulta As Double = 0.0
      Private m_bol_facturado As Boolean = False
      Private m_dat_fechaInicial_ff As DateTime = #1/1/1900#
      Private m_dat_fechaFin_ff As DateTime = #1/1/1900#
      Private m_int_id_documento As Int32 = 0
      Private m_str_documento_aux As String = ""
      Private m_int_id_itemDocumento As Int32 = 0
      Private m_str_itemDocumento_aux As String = ""
            
      ''' <summary>
      ''' Set by the loading constructor from the uid and eid columns, or by f_strInsertar from its
      ''' arguments; callers can only read them through f_str_getUid and f_str_getEid.
      ''' </summary>
      Private m_str_uid As String = "" 
      Private m_str_eid As String = ""   
      
      ''' <summary>
      ''' User id given to either constructor. It is sent as the modifying user on update and
      ''' activation, and as both creator and modifier on insert.
      ''' </summary>
      Private m_int_id_usuario_modifico As Int32 = 0      
      ''' <summary>
      ''' The connection is not serialized, so it is Nothing after deserialization. The instance
      ''' methods recreate it when it is missing.
      ''' </summary>
      <NonSerialized()>
      Private m_db As Database 
   #End Region
   
   #Region "subs y funciones"
      Public Function f_str_getUid() As String
         Return m_str_uid
      End Function
      Public Function f_str_getEid() As String
         Return m_str_eid
      End Function
      Public Function f_int_getIdUsuarioModifico() As Int32
         Return m_int_id_usuario_modifico
      End Function
      ''' <summary>
      ''' Creates an object with default values and a ready connection without reading the database;
      ''' a_int_id stays 0 until f_strInsertar succeeds.
      ''' </summary>
      Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
         m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())         
         
         m_int_id_usuario_modifico = p_int_idUsuarioModifico
      End Sub
      ''' <summary>
      ''' Loads the record with id p_id, copying each non-NULL column into both its a_ field and its
      ''' m_ mirror so that a fresh object has nothing pending for f_strActualizar. Only the first
      ''' row is read. If no row comes back, no error is raised and every field keeps its default,
      ''' so a_int_id = 0 shows that the id was not found.
      ''' </summary>
      Public Sub New(ByVal p_id As Int32,ByVal p_int_idUsuarioModifico As Int32)
         m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
         Dim dr0 As SqlDataReader = Nothing
         ' The procedure name is given as command text and then marked StoredProcedure, so the
         ' string is run as a procedure name.
         Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_detallePagoAlquiler")
         comando.CommandType = CommandType.StoredProcedure
         
         m_int_id_usuario_modifico = p_int_idUsuarioModifico
            
         m_db.AddInParameter(comando,"@p_id", DbType.Int32, p_id)
         Try
            dr0 = m_db.ExecuteReader(comando)
            If dr0.Read() Then
               ' NULL is detected by the runtime type name, which is System.DBNull for a database
               ' NULL; a NULL column skips both assignments and keeps the declared default.
               If dr0("id").getType().ToString() <> "System.DBNull" Then
                  a_int_id = CType(dr0("id"),Int32)
                  m_int_id = a_int_id
               End If
               ' uid and eid have no public a_ field, only these private ones.
               If dr0("uid").getType().ToString() <> "System.DBNull" Then
                  m_str_uid = CType(dr0("uid"),String)
               End If
               If dr0("eid").getType().ToString() <> "System.DBNull" Then
                  m_str_eid = CType(dr0("eid"),String)
               End If
               If dr0("active").getType().ToString() <> "System.DBNull" Then
                  a_bol_active = CType(dr0("active"),Boolean)
                  m_bol_active = a_bol_active
               End If
               If dr0("detallePagoAlquiler").getType().ToString() <> "System.DBNull" Then
                  a_str_detallePagoAlquiler = CType(dr0("detallePagoAlquiler"),String)
                  m_str_detallePagoAlquiler = a_str_detallePagoAlquiler
               End If
               If dr0("detallePagoAlquiler_codigo").getType().ToString() <> "System.DBNull" Then
                  a_str_detallePagoAlquiler_codigo = CType(dr0("detallePagoAlquiler_codigo"),String)
                  m_str_detallePagoAlquiler_codigo = a_str_detallePagoAlquiler_codigo
               End If
               If dr0("valor").getType().ToString() <> "System.DBNull" Then
                  a_dbl_valor = CType(dr0("valor"),Double)
                  m_dbl_valor = a_dbl_valor
               End If
               If dr0("horometro").getType().ToString() <> "System.DBNull" Then
                  a_dbl_horometro = CType(dr0("horometro"),Double)
                  m_dbl_horometro = a_dbl_horometro
               End If
               If dr0("id_pagoAlquiler").getType().ToString() <> "System.DBNull" Then
                  a_int_id_pagoAlquiler = CType(dr0("id_pagoAlquiler"),Int32)
                  m_int_id_pagoAlquiler = a_int_id_pagoAlquiler
               End If
               If dr0("id_equipo").getType().ToString() <> "System.DBNull" Then
                  a_int_id_equipo = CType(dr0("id_equipo"),Int32)
                  m_int_id_equipo = a_int_id_equipo
               End If
               If dr0("valorMulta").getType().ToString() <> "System.DBNull" Then
                  a_dbl_valorMulta = CType(dr0("valorMulta"),Double)
                  m_dbl_valorMulta = a_dbl_valorMulta
               End If
               If dr0("facturado").getType().ToString() <> "System.DBNull" Then
                  a_bol_facturado = CType(dr0("facturado"),Boolean)
                  m_bol_facturado = a_bol_facturado
               End If
               If dr0("fechaInicial_ff").getType().ToString() <> "System.DBNull" Then
                  a_dat_fechaInicial_ff = CType(dr0("fechaInicial_ff"),DateTime)
                  m_dat_fechaInicial_ff = a_dat_fechaInicial_ff
               End If
               If dr0("fechaFin_ff").getType().ToString() <> "System.DBNull" Then
                  a_dat_fechaFin_ff = CType(dr0("fechaFin_ff"),DateTime)
                  m_dat_fechaFin_ff = a_dat_fechaFin_ff
               End If
               If dr0("id_documento").getType().ToString() <> "System.DBNull" Then
                  a_int_id_documento = CType(dr0("id_documento"),Int32)
                  m_int_id_documento = a_int_id_documento
               End If
               If dr0("id_itemDocumento").getType().ToString() <> "System.DBNull" Then
                  a_int_id_itemDocumento = CType(dr0("id_itemDocumento"),Int32)
                  m_int_id_itemDocumento = a_int_id_itemDocumento
               End If
               
            End If
         Catch ex As Exception
            ' The reader is closed here and again in Finally; the IsClosed check makes the second
            ' close do nothing. The new exception carries the class name and the original message
            ' only.
            If dr0 IsNot Nothing Then
               If Not dr0.IsClosed Then
                  dr0.Close()
               End If
            End If
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
         Finally
            If dr0 IsNot Nothing Then
               If Not dr0.IsClosed Then
                  dr0.Close()
               End If
            End If
         End Try
      End Sub
      Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
         Dim intResultado As Integer
         Dim strMsg As String = "" 
         
         If m_db Is Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
         End If
         Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_detallePagoAlquiler")
         comando.CommandType = CommandType.StoredProcedure         
         ' The id and the modifying user are always sent, even when no column changed.
         m_db.AddInParameter(comando,"@p_id", DbType.Int32, a_int_id)
         If a_bol_active <> m_bol_active Then
               m_db.AddInParameter(comando,"@p_active", DbType.Boolean, a_bol_active)
         End If
         ' VB string comparison treats Nothing and an empty string as equal, so switching between
         ' them is not seen as a change.
         If a_str_detallePagoAlquiler <> m_str_detallePagoAlquiler Then
               m_db.AddInParameter(comando,"@p_detallePagoAlquiler", DbType.String, a_str_detallePagoAlquiler)
         End If
         If a_str_detallePagoAlquiler_codigo <> m_str_detallePagoAlquiler_codigo Then
               m_db.AddInParameter(comando,"@p_detallePagoAlquiler_codigo", DbType.String, a_str_detallePagoAlquiler_codigo)
         End If
         ' Doubles are compared exactly, so any difference at all, however small, counts as a
         ' change.
         If a_dbl_valor <> m_dbl_valor Then
               m_db.AddInParameter(comando,"@p_valor", DbType.Double, a_dbl_valor)
         End If
         If a_dbl_horometro <> m_dbl_horometro Then
               m_db.AddInParameter(comando,"@p_horometro", DbType.Double, a_dbl_horometro)
         End If
         If a_int_id_pagoAlquiler <> m_int_id_pagoAlquiler Then
               m_db.AddInParameter(comando,"@p_id_pagoAlquiler", DbType.Int32, a_int_id_pagoAlquiler)
         End If
         If a_int_id_equipo <> m_int_id_equipo Then
               m_db.AddInParameter(comando,"@p_id_equipo", DbType.Int32, a_int_id_equipo)
         End If
         If a_dbl_valorMulta <> m_dbl_valorMulta Then
               m_db.AddInParameter(comando,"@p_valorMulta", DbType.Double, a_dbl_valorMulta)
         End If
         If a_bol_facturado <> m_bol_facturado Then
               m_db.AddInParameter(comando,"@p_facturado", DbType.Boolean, a_bol_facturado)
         End If
         If a_dat_fechaInicial_ff <> m_dat_fechaInicial_ff Then
               m_db.AddInParameter(comando,"@p_fechaInicial_ff", DbType.DateTime, a_dat_fechaInicial_ff)
         End If
         If a_dat_fechaFin_ff <> m_dat_fechaFin_ff Then
               m_db.AddInParameter(comando,"@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
         End If
         If a_int_id_documento <> m_int_id_documento Then
               m_db.AddInParameter(comando,"@p_id_documento", DbType.Int32, a_int_id_documento)
         End If
         If a_int_id_itemDocumento <> m_int_id_itemDocumento Then
               m_db.AddInParameter(comando,"@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
         End If
                  
         m_db.AddInParameter(comando,"@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
         
         
         Try
            ' With a transaction the command joins it and the caller decides commit or rollback;
            ' without one the command runs outside any transaction.
            If p_trn IsNot Nothing Then
               intResultado = m_db.ExecuteNonQuery(comando, p_trn)
            Else
               intResultado = m_db.ExecuteNonQuery(comando)
            End If            
            ' Mirrors are refreshed as soon as ExecuteNonQuery returns, whatever intResultado is,
            ' so a call that affected zero rows still clears the pending changes. a_int_id is not
            ' copied into m_int_id here.
            m_bol_active = a_bol_active
            m_str_detallePagoAlquiler = a_str_detallePagoAlquiler
            m_str_detallePagoAlquiler_codigo = a_str_detallePagoAlquiler_codigo
            m_dbl_valor = a_dbl_valor
            m_dbl_horometro = a_dbl_horometro
            m_int_id_pagoAlquiler = a_int_id_pagoAlquiler
            m_int_id_equipo = a_int_id_equipo
            m_dbl_valorMulta = a_dbl_valorMulta
            m_bol_facturado = a_bol_facturado
            m_dat_fechaInicial_ff = a_dat_fechaInicial_ff
            m_dat_fechaFin_ff = a_dat_fechaFin_ff
            m_int_id_documento = a_int_id_documento
            m_int_id_itemDocumento = a_int_id_itemDocumento
         Catch ex As Exception
               strMsg = ex.Message
         End Try         
         Return strMsg
      End Function
      ''' <summary>
      ''' Inserts a new record with every column value, stores uid and eid as given, and writes the
      ''' id from the first returned row into a_int_id. Returns an empty string on success, a fixed
      ''' message when the procedure returns no row, or the exception message. a_bol_active is not
      ''' among the parameters sent.
      ''' </summary>
      Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String,Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String         
         ' Rebuilds the connection when it is missing, for example after deserialization.
         If m_db Is Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
         End If
         Dim dr0 As SqlDataReader = Nothing
         Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_detallePagoAlquiler")
         Dim strMsg As String = ""
         
         ' uid and eid are stored before the call runs, so they keep the new values even when the
         ' insert fails.
         m_str_eid = p_str_eid
         m_str_uid = p_str_uid
            
         comando.CommandType = CommandType.StoredProcedure         
         m_db.AddInParameter(comando,"@p_uid", DbType.String, m_str_uid)
         m_db.AddInParameter(comando,"@p_eid", DbType.String, m_str_eid)               
         m_db.AddInParameter(comando,"@p_detallePagoAlquiler", DbType.String, a_str_detallePagoAlquiler) 
         m_db.AddInParameter(comando,"@p_detallePagoAlquiler_codigo", DbType.String, a_str_detallePagoAlquiler_codigo) 
         m_db.AddInParameter(comando,"@p_valor", DbType.Double, a_dbl_valor) 
         m_db.AddInParameter(comando,"@p_horometro", DbType.Double, a_dbl_horometro) 
         m_db.AddInParameter(comando,"@p_id_pagoAlquiler", DbType.Int32, a_int_id_pagoAlquiler) 
         m_db.AddInParameter(comando,"@p_id_equipo", DbType.Int32, a_int_id_equipo) 
         m_db.AddInParameter(comando,"@p_valorMulta", DbType.Double, a_dbl_valorMulta) 
         m_db.AddInParameter(comando,"@p_facturado", DbType.Boolean, a_bol_facturado) 
         m_db.AddInParameter(comando,"@p_fechaInicial_ff", DbType.DateTime, a_dat_fechaInicial_ff) 
         m_db.AddInParameter(comando,"@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff) 
         m_db.AddInParameter(comando,"@p_id_documento", DbType.Int32, a_int_id_documento) 
         m_db.AddInParameter(comando,"@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento) 
         
         ' The same user id is passed as creator and as modifier.
         m_db.AddInParameter(comando,"@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
         m_db.AddInParameter(comando,"@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
         
         Try
            If p_trn IsNot Nothing Then
               dr0 = m_db.ExecuteReader(comando, p_trn)
            Else
               dr0 = m_db.ExecuteReader(comando)
            End If
               
            ' Because the mirrors keep their declared defaults after an insert, a later
            ' f_strActualizar on this object sends every field that differs from its default, not
            ' only the ones changed after the insert.
            If dr0.Read() Then
               a_int_id = CType(dr0("id"), Int32)
            else
               strMsg = "No se insertó el registro"
            End If
         Catch ex As Exception
            strMsg = ex.Message
         Finally
            If dr0 IsNot Nothing Then
               If Not dr0.IsClosed Then
                  dr0.Close()
               End If
            End If
         End Try
         Return strMsg
      End Function
      Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
         Dim intResultado As Integer
         Dim strMsg As String = "" 
         
         If m_db Is Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
         End If
         Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_detallePagoAlquiler")
         comando.CommandType = CommandType.StoredProcedure         
         m_db.AddInParameter(comando,"@p_id", DbType.Int32, a_int_id)
         m_db.AddInParameter(comando,"@p_active", DbType.Boolean, a_bol_active)         
      
         m_db.AddInParameter(comando,"@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
         
         
         Try
            If p_trn IsNot Nothing Then
               intResultado = m_db.ExecuteNonQuery(comando, p_trn)
            Else
               intResultado = m_db.ExecuteNonQuery(comando)
            End If            
         Catch ex As Exception
               strMsg = Me.GetType().Name & " - f_strActivar : " & ex.Message
         End Try
         Return strMsg         
      End Function 
      ''' <summary>
      ''' Shared form that needs no loaded object: it builds its own Database and takes id and state
      ''' as strings. A p_bol_active of "0" means inactive; any other text, including an empty
      ''' string, means active. p_trn may be Nothing to run without a transaction.
      ''' </summary>
      Public Shared Function f_strActivarXID(ByVal p_int_id As String,ByVal p_bol_active As String,ByVal p_int_idUsuario As Integer,ByVal p_trn As System.Data.Common.DbTransaction) As String
         Dim intResultado As Integer
         Dim strMsg As String = "" 
         Dim Db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())         
         Dim comando As System.Data.Common.DbCommand = Db.GetSqlStringCommand("act_equ_detallePagoAlquiler")
         comando.CommandType = CommandType.StoredProcedure
         ' The id is converted before the Try block, so non-numeric text throws an
         ' InvalidCastException to the caller instead of returning a message.
         Db.AddInParameter(comando,"@p_id", DbType.Int32, CType(p_int_id,Integer))
         Db.AddInParameter(comando,"@p_active", DbType.Boolean, IIf(p_bol_active="0",False,True))         
      
         Db.AddInParameter(comando,"@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
         
         
         Try
            If p_trn IsNot Nothing Then
               intResultado = Db.ExecuteNonQuery(comando, p_trn)
            Else
               intResultado = Db.ExecuteNonQuery(comando)
            End If
         Catch ex As Exception
               ' Unlike the instance methods, this message has no class name prefix.
               strMsg = " - f_strActivarXID : " & ex.Message
         End Try
         Return strMsg         
      End Function 
      ''' <summary>
      ''' Returns the first result table, renamed equ_detallePagoAlquiler. An empty p_str_eid, or
      ''' Nothing, which VB compares equal to "", calls the procedure without eid; any other value
      ''' calls the _m variant filtered by that eid. Filter, order and field list are each sent only
      ''' when non-empty. Errors are rethrown with the method name prefixed.
      ''' </summary>
      Public Shared Function f_dttequ_detallePagoAlquileres(ByVal p_str_filtro As String, ByVal p_str_orden As String,  ByVal p_str_campos As String,ByVal p_str_eid As String) As DataTable
      Dim objDt As New DataSet()
      Dim comando As System.Data.Common.DbCommand

      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion()) 
       If p_str_eid = ""
        comando = db.GetSqlStringCommand("sel_equ_detallePagoAlquileres")
       Else 
        comando = db.GetSqlStringCommand("sel_equ_detallePagoAlquileres_m")  
        db.AddInParameter(comando,"@p_eid", DbType.String, p_str_eid)       
       End If       
       comando.CommandType = CommandType.StoredProcedure      
      if p_str_filtro <> ""
         db.AddInParameter(comando,"@p_filtro" , DbType.String, p_str_filtro)
      End If
      if p_str_orden <> ""
         db.AddInParameter(comando,"@p_orden", DbType.String, p_str_orden)
      End If
      if p_str_campos <> ""
         db.AddInParameter(comando,"@p_campos", DbType.String, p_str_campos)
      End If
         
      Try
         objDt = db.ExecuteDataSet(comando)
         objDt.Tables(0).TableName="equ_detallePagoAlquiler" 
         Return objDt.Tables(0)
      Catch ex As Exception
            Throw New Exception("f_dttequ_detallePagoAlquileres : " & ex.Message)
      End Try
   End Function   
   ''' <summary>
   ''' Uses the same eid switch as f_dttequ_detallePagoAlquileres, but calls the lis_ procedures and
   ''' has no filter, order or field options.
   ''' </summary>
   Public Shared Function f_dttListaequ_detallePagoAlquileres(ByVal p_str_eid As String) As DataTable
      Dim objDt As New DataSet()
      Dim comando As System.Data.Common.DbCommand

      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion()) 
       If p_str_eid = ""
        comando = db.GetSqlStringCommand("lis_equ_detallePagoAlquileres")
       Else 
        comando = db.GetSqlStringCommand("lis_equ_detallePagoAlquileres_m")  
        db.AddInParameter(comando,"@p_eid", DbType.String, p_str_eid)       
       End If       
       comando.CommandType = CommandType.StoredProcedure      
      
         
      Try
         objDt = db.ExecuteDataSet(comando)
         objDt.Tables(0).TableName="equ_detallePagoAlquiler" 
         Return objDt.Tables(0)
      Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_detallePagoAlquileres : " & ex.Message)
      End Try
   End Function   
   ''' <summary>
   ''' Fills the four _aux display fields for a_int_id, so it has to run after a_int_id is set by
   ''' loading or inserting. The fields are written only when exactly one table with exactly one row
   ''' comes back. Any other result leaves them as they were, without an error.
   ''' </summary>
   Public Sub f_str_enlazarAuxiliares()
      Dim objDt As New DataSet()
            
      If m_db Is Nothing
         m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      End If
      Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_detallePagoAlquiler_aux")
      comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(comando,"@p_id", DbType.Int32, a_int_id)
      Try
         objDt = m_db.ExecuteDataSet(comando)
         If objDt.Tables.Count = 1 AndAlso objDt.Tables(0).Rows.Count = 1 Then
            a_str_pagoAlquiler_aux = CType(objDt.Tables(0).Rows(0)("pagoAlquiler"),String)
            a_str_equipo_aux = CType(objDt.Tables(0).Rows(0)("equipo"),String)
            a_str_documento_aux = CType(objDt.Tables(0).Rows(0)("documento"),String)
            a_str_itemDocumento_aux = CType(objDt.Tables(0).Rows(0)("itemDocumento"),String)
            
         End If
      Catch ex As Exception
         Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
      End Try
   End Sub
   ''' <summary>
   ''' Runs ins_equ_detallePagoAlquiler_aux with the given text values and uid, and returns the
   ''' v_count column of the first row of the last result table as a string. An exception returns
   ''' its message in the same string, so success and failure differ only by content. No instance
   ''' field is read or changed apart from m_db.
   ''' </summary>
   Public Function f_strActualizar_equ_detallePagoAlquiler_aux(ByVal p_str_uid As String,ByVal p_str_detallePagoAlquiler As String, ByVal p_str_detallePagoAlquiler_codigo As String, ByVal p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler As String, ByVal p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo_codigo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo_serial As String) As String
      If m_db Is Nothing
         m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      End If
      Dim objDt As New DataSet()
      Dim strError As String = ""
            
      Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_detallePagoAlquiler_aux")
      comando.CommandType = CommandType.StoredProcedure      
      m_db.AddInParameter(comando,"@p_uid", DbType.String, p_str_uid)      
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler", DbType.String, p_str_detallePagoAlquiler)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_codigo", DbType.String, p_str_detallePagoAlquiler_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_pagoAlquiler_pagoAlquiler", DbType.String, p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo", DbType.String, p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo", DbType.String, p_str_detallePagoAlquiler_equipo_equipo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo_codigo", DbType.String, p_str_detallePagoAlquiler_equipo_equipo_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo_serial", DbType.String, p_str_detallePagoAlquiler_equipo_equipo_serial)
      Try
         objDt = m_db.ExecuteDataSet(comando)
         ' Tables.Count - 1 selects the last result set, so any earlier result sets from the
         ' procedure are ignored.
         strError = CType(objDt.Tables(objDt.Tables.Count -1).Rows(0)("v_count"),String)
         objDt.Dispose()
      Catch ex As Exception
         strError = ex.Message
      End Try
      Return strError
   End Function
   ''' <summary>
   ''' Takes the same parameters, calls the same procedure and follows the same return convention as
   ''' f_strActualizar_equ_detallePagoAlquiler_aux.
   ''' </summary>
   Public Function f_strInsertar_equ_detallePagoAlquiler_aux(ByVal p_str_uid As String,ByVal p_str_detallePagoAlquiler As String, ByVal p_str_detallePagoAlquiler_codigo As String, ByVal p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler As String, ByVal p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo_codigo As String, ByVal p_str_detallePagoAlquiler_equipo_equipo_serial As String) As String
      If m_db Is Nothing
         m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      End If
      Dim objDt As New DataSet()
      Dim strError As String = ""
            
      Dim comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_detallePagoAlquiler_aux")
      comando.CommandType = CommandType.StoredProcedure      
      m_db.AddInParameter(comando,"@p_uid", DbType.String, p_str_uid)      
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler", DbType.String, p_str_detallePagoAlquiler)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_codigo", DbType.String, p_str_detallePagoAlquiler_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_pagoAlquiler_pagoAlquiler", DbType.String, p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo", DbType.String, p_str_detallePagoAlquiler_pagoAlquiler_pagoAlquiler_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo", DbType.String, p_str_detallePagoAlquiler_equipo_equipo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo_codigo", DbType.String, p_str_detallePagoAlquiler_equipo_equipo_codigo)
      m_db.AddInParameter(comando,"@p_detallePagoAlquiler_equipo_equipo_serial", DbType.String, p_str_detallePagoAlquiler_equipo_equipo_serial)
      Try
         objDt = m_db.ExecuteDataSet(comando)
         strError = CType(objDt.Tables(objDt.Tables.Count -1).Rows(0)("v_count"),String)
         objDt.Dispose()
      Catch ex As Exception
         strError = ex.Message
      End Try
      Return strError
   End Function
   #End Region
End Class
End Namespace
