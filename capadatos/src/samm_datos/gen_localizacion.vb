' Loads, edits and saves one location record through stored procedures, keeping each column twice:
' a public field the caller edits and a private copy of the value last read from the database. The
' loading constructor fills both copies, and f_strActualizar sends only the columns whose two
' copies differ, so an edited instance should come from that constructor. f_strInsertar and
' f_strActivar write the whole record or its active flag. Shared functions list records without an
' instance. The instance functions for item documents use the record's id or caller-supplied
' values. Write methods report failure as a returned message, while reads throw a wrapped
' exception.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
  <Serializable()> _
  Public Class gen_localizacion

     ''' <summary>
     ''' Public fields are the editable values; their defaults (0, True, empty) stay in place when a
     ''' column comes back null or no row is found.
     ''' </summary>
     Public a_int_id As Integer = 0
     Public a_bol_active As Boolean = True
     Public a_str_localizacion As String = ""
     Public a_str_localizacion_codigo As String = ""
     Public a_int_id_catalogo_bodega As Integer = 0
     Public a_str_catalogo_bodega_aux As String = ""
     Public a_int_existencia As Integer = 0
     Public a_int_existenciaMaxima As Integer = 0

     ''' <summary>
     ''' Snapshot of the values as loaded; f_strActualizar compares each public field with its
     ''' snapshot to decide which parameters to send. Nothing in the class writes these back after
     ''' an update or insert, so the comparison is always against the load-time values.
     ''' </summary>
     Private m_int_id As Integer = 0
     Private m_bol_active As Boolean = true
     Private m_str_localizacion As String = ""
     Private m_str_localizacion_codigo As String = ""
     Private m_int_id_catalogo_bodega As Integer = 0
     Private m_str_catalogo_bodega_aux As String = ""
     Private m_int_existencia As Integer = 0
     Private m_int_existenciaMaxima As Integer = 0
     
    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar; sent again only by the
    ''' insert.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Supplied by every constructor and sent as the modifying user (and as the creating user on
    ''' insert) by each instance write.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance has Nothing here until something
    ''' rebuilds it; f_strInsertar is the one member that does.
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
    ''' Constructor de la clase
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(p_int_idUsuarioModifico As Integer)
      ' Builds the database object from the connection string; no row is read, so a_int_id stays 0
      ' until an insert or assignment sets it.
      Dim objConexion As New conexion()
      m_db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
     


    ''' <summary>
    ''' Constructor de la clase que llena sus propiedades desde 
    ''' la base de datos.
    ''' </summary>
    ''' <param name="p_id">identificador</param>    ''' <remarks></remarks>
    Public Sub New(p_id As Int32, p_int_idUsuarioModifico As Integer)
      Dim objConexion As New conexion()
      m_db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())
      Dim dr As SqlClient.SqlDataReader = Nothing

      ' The command text is the procedure name; switching CommandType to StoredProcedure makes it
      ' run as a procedure call, not as SQL text.
      Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("reg_gen_localizacion")
      cmdTmp.CommandType = CommandType.StoredProcedure

      m_int_id_usuario_modifico = p_int_idUsuarioModifico

      m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_id)

      Try
        ' DirectCast requires the reader to be a SqlDataReader; any other reader type throws here,
        ' and the Catch below wraps it.
        dr = DirectCast(m_db.ExecuteReader(cmdTmp), SqlClient.SqlDataReader)
        ' Only the first row is read; with no row every field keeps its default, so a missing id
        ' leaves a_int_id at 0 without an error.
        If dr.Read() Then
          ' Each column is checked for DBNull by its type name before conversion, because
          ' converting DBNull to Int32, String or Boolean would throw. Each non-null value is
          ' copied into both the public field and its snapshot, so a fresh instance has no pending
          ' changes.
          If dr("id").GetType().ToString() <> "System.DBNull" Then
            a_int_id = CType(dr("id"), Int32)
            m_int_id = a_int_id
          End If
          If dr("uid").GetType().ToString() <> "System.DBNull" Then
            m_str_uid = CType(dr("uid"), String)
          End If
          If dr("eid").GetType().ToString() <> "System.DBNull" Then
            m_str_eid = CType(dr("eid"), String)
          End If
          If dr("active").GetType().ToString() <> "System.DBNull" Then
            a_bol_active = CType(dr("active"), Boolean)
            m_bol_active = a_bol_active
                    End If
                    If dr("localizacion").GetType().ToString() <> "System.DBNull" Then
                      a_str_localizacion = CType(dr("localizacion"), String)
                      m_str_localizacion = a_str_localizacion
                    End If
                    If dr("localizacion_codigo").GetType().ToString() <> "System.DBNull" Then
                      a_str_localizacion_codigo = CType(dr("localizacion_codigo"), String)
                      m_str_localizacion_codigo = a_str_localizacion_codigo
                    End If
                    If dr("id_catalogo_bodega").GetType().ToString() <> "System.DBNull" Then
                      a_int_id_catalogo_bodega = CType(dr("id_catalogo_bodega"), Int32)
                      m_int_id_catalogo_bodega = a_int_id_catalogo_bodega
                    End If
                    If dr("existencia").GetType().ToString() <> "System.DBNull" Then
                      a_int_existencia = CType(dr("existencia"), Int32)
                      m_int_existencia = a_int_existencia
                    End If
                    If dr("existenciaMaxima").GetType().ToString() <> "System.DBNull" Then
                      a_int_existenciaMaxima = CType(dr("existenciaMaxima"), Int32)
                      m_int_existenciaMaxima = a_int_existenciaMaxima
                    End If
        End If
      Catch ex As Exception
        ' The reader is closed before rethrowing, and the IsClosed checks here and in Finally keep
        ' it from being closed twice.
        If dr IsNot Nothing Then
          If dr.IsClosed = False Then
            dr.Close()
          End If
        End If

        ' Errors leave as a new Exception whose message starts with the class name; the inner
        ' exception and stack trace are not carried.
        Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
      Finally
        If dr IsNot Nothing Then
          If dr.IsClosed = False Then
            dr.Close()
          End If
        End If

      End Try
    End Sub




    ''' <summary>
    ''' funcion que actualiza el objeto en la base de datos
    ''' </summary>
    ''' <returns>cadena de caracteres</returns>
    Public Overloads Function f_strActualizar(Optional p_trn as DbTransaction = Nothing) As String
            ' An empty return means success; on failure the exception message is returned, not
            ' thrown. The affected row count is ignored.
            Dim retorno As String = ""
            Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("upd_gen_localizacion")
            cmdTmp.CommandType = Data.CommandType.StoredProcedure

            Dim intNumRegs As Integer
            ' The id and the modifying user are always sent; every other column only when changed.
            ' Example: loaded localizacion "A1", caller sets "A2" and touches nothing else, so the
            ' command carries just @p_id, @p_localizacion and @p_id_usuario_Modifico, and the
            ' procedure decides how to treat the absent ones.
            m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, a_int_id)
               If a_bol_active <> m_bol_active Then
                 m_db.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
               End If
               If a_str_localizacion <> m_str_localizacion then
                 m_db.AddInParameter(cmdTmp, "@p_localizacion", DbType.string, a_str_localizacion)
               End If
               If a_str_localizacion_codigo <> m_str_localizacion_codigo then
                 m_db.AddInParameter(cmdTmp, "@p_localizacion_codigo", DbType.string, a_str_localizacion_codigo)
               End If
               If a_int_id_catalogo_bodega <> m_int_id_catalogo_bodega Then
                 m_db.AddInParameter(cmdTmp, "@p_id_catalogo_bodega", DbType.Int32, a_int_id_catalogo_bodega)
               End If
                If a_int_existencia <> m_int_existencia Then
                 m_db.AddInParameter(cmdTmp, "@p_existencia", DbType.Int32, a_int_existencia)
                End If
                If a_int_existenciaMaxima <> m_int_existenciaMaxima Then
                 m_db.AddInParameter(cmdTmp, "@p_existenciaMaxima", DbType.Int32, a_int_existenciaMaxima)
                End If
                m_db.AddInParameter(cmdTmp, "@p_id_usuario_Modifico", DbType.int32, m_int_id_usuario_modifico)

      Try
         ' With a transaction the command joins it and the caller owns commit or rollback; without
         ' one it runs on its own connection.
         if p_trn IsNot nothing Then
           intNumRegs = m_db.ExecuteNonQuery(cmdTmp,p_trn)
         Else
           intNumRegs = m_db.ExecuteNonQuery(cmdTmp)
         End if
      Catch ex As Exception
        retorno = ex.Message
      End Try

      Return retorno
    End Function

    ''' <summary>
    ''' funcion que inserta el objeto en la base de datos
    ''' </summary>
    ''' <returns>cadena de caracteres</returns>
    Public Overloads Function f_strInsertar(p_str_uid as String, p_str_eid as string, Optional p_trn as DbTransaction = Nothing) As String
        ' Rebuilds the database object when it is Nothing, as after deserialization, so insert
        ' works on such an instance.
        If m_db Is Nothing Then
          Dim objConexion As New conexion()
          m_db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())
        End If
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("ins_gen_localizacion")
        Dim v_str_retorno As String = ""
        ' The given uid and eid are stored on the instance before the call, so they remain set
        ' even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid 
        cmdTmp.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, m_str_eid)
            ' All data columns are sent regardless of the snapshot; a_bol_active is not among
            ' them. The same user id goes to both creator and modifier.
            m_db.addInParameter(cmdTmp, "@p_localizacion", DbType.String, a_str_localizacion)

             m_db.addInParameter(cmdTmp, "@p_localizacion_codigo", DbType.String, a_str_localizacion_codigo)

             m_db.addInParameter(cmdTmp, "@p_id_catalogo_bodega", DbType.Int32, a_int_id_catalogo_bodega)

             m_db.addInParameter(cmdTmp, "@p_existencia", DbType.Int32, a_int_existencia)

             m_db.addInParameter(cmdTmp, "@p_existenciaMaxima", DbType.Int32, a_int_existenciaMaxima)

             m_db.addInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
          If p_trn IsNot Nothing Then
            dr = DirectCast(m_db.ExecuteReader(cmdTmp,p_trn), SqlClient.SqlDataReader)
          Else
            dr = DirectCast(m_db.ExecuteReader(cmdTmp), SqlClient.SqlDataReader)
          End If
          ' The procedure is expected to return the new id in the first row; reading it into
          ' a_int_id is what lets the update, activate and item-document methods target the new
          ' record. The snapshot fields are not updated.
          If dr.Read() Then
            a_int_id = CType(dr("id"), Int32)
          Else
            ' A procedure that returns no row yields this fixed message, distinct from the empty
            ' success result and from exception text.
            v_str_retorno = "No se insertó el registro"
          End If
        Catch ex As Exception
            v_str_retorno = ex.Message
        Finally
          If dr IsNot Nothing Then
            If dr.IsClosed = False Then
              dr.Close()
            End If
          End If

        End Try
        Return v_str_retorno
    End Function


     ''' <summary>
    ''' funcion que actualiza el campo activo del objeto en la base de datos
    ''' </summary>
    ''' <returns>cadena de caracteres</returns>
    Public Function f_strActivar(Optional p_trn as DbTransaction = nothing) As String
      Dim retorno As String = ""
      ' Sends the current a_bol_active unconditionally, unlike f_strActualizar, and leaves
      ' m_bol_active unchanged.
      Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("act_gen_localizacion")
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      Dim intNumRegs As Integer
      m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, a_int_id)
      m_db.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
      m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

      Try
        if p_trn isnot nothing then
          intNumRegs = m_db.ExecuteNonQuery(cmdTmp,p_trn)
        Else
          intNumRegs = m_db.ExecuteNonQuery(cmdTmp)
        End if
      Catch ex As Exception
        ' Failures come back as the class name, method name and exception message; an empty string
        ' means success.
        retorno = Me.GetType().Name + " - f_strActivar : " & ex.Message
      End Try

      Return retorno
    End Function


    ''' <summary>
    ''' Shared version of f_strActivar that takes the id and flag as strings and opens its own
    ''' database object.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn as DbTransaction) As String
      Dim retorno As String = ""
      Dim objConexion As New conexion()
      Dim db As Database
      db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())
       

      Dim cmdTmp As DbCommand
      cmdTmp = db.GetSqlStringCommand("act_gen_localizacion")
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      Dim intNumRegs As Integer
      ' The id conversion sits before the Try, so a non-numeric id throws InvalidCastException to
      ' the caller instead of being returned as text.
      db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, CType(p_int_id, Integer))
      ' Only the exact string "0" means inactive; "1", "false" or an empty string all set the flag
      ' to True.
      db.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

      Try

        if p_trn IsNot nothing Then
          intNumRegs = db.ExecuteNonQuery(cmdTmp, p_trn)
        Else
          intNumRegs = db.ExecuteNonQuery(cmdTmp)
        End if
      Catch ex As Exception
        ' Errors from the call are returned, prefixed only with the method name.
        retorno = " - f_strActivarXID : " & ex.Message
      End Try

      Return retorno
    End Function

    ''' <summary>
    ''' funcion que recupera una lista de objetos de la base de datos
    ''' </summary>
    ''' <returns>cadena de caracteres</returns>
    Public Shared Function f_dttgen_localizaciones(p_str_filtro As String, _
                                                   p_str_orden As String, _
                                                   p_str_campos As String, _
                                                  p_str_eid As String) As DataTable
      Dim ds As New DataSet
      Dim objConexion As New conexion()
      Dim db As Database
      db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())

      Dim cmdTmp As DbCommand
      ' In Visual Basic a Nothing string equals "", so both an empty and a Nothing eid choose the
      ' unscoped procedure; any other value selects the _m variant and is passed as @p_eid.
      If p_str_eid = "" Then
        cmdTmp = db.GetSqlStringCommand("sel_gen_localizaciones")
      Else
        cmdTmp = db.GetSqlStringCommand("sel_gen_localizaciones_m")
        db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
      End If
      cmdTmp.CommandType = Data.CommandType.StoredProcedure
      ' Filter, order and column list are added only when non-empty, so an empty argument leaves
      ' the procedure's own default for that parameter in effect.
      if (p_str_filtro <> "") then
        db.AddInParameter(cmdTmp, "@p_filtro", DbType.String, p_str_filtro)
      End if 
      if (p_str_orden <> "") then
        db.AddInParameter(cmdTmp, "@p_orden", DbType.String, p_str_orden)
      End if 
      if (p_str_campos <> "") then
        db.AddInParameter(cmdTmp, "@p_campos", DbType.String, p_str_campos)
      End if 


      Try
        ds = db.ExecuteDataSet(cmdTmp)
        ' Only the first result table is returned, renamed "gen_localizacion"; a call that returns
        ' no table throws here and is wrapped.
        ds.Tables(0).TableName = "gen_localizacion"
        Return ds.Tables(0)

      Catch ex As Exception
        Throw New Exception("f_dttgen_localizaciones : " & ex.Message)
      End Try
    End Function

    Public Shared Function f_dttListagen_localizaciones(p_str_eid As String) As DataTable
      Dim ds As New DataSet
      Dim objConexion As New conexion()
      Dim db As Database
      db = conexion.CrearBaseDatos(objConexion.f_str_cadenaConexion())

      Dim cmdTmp As DbCommand
      ' Same eid rule as f_dttgen_localizaciones, but with no filter, order or column parameters.
      If p_str_eid = ""
        cmdTmp = db.GetSqlStringCommand("lis_gen_localizaciones")
      Else
        cmdTmp = db.GetSqlStringCommand("lis_gen_localizaciones_m")
        db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
      End If
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      Try
        ds = db.ExecuteDataSet(cmdTmp)
        ' The first table is returned under the same name as the filtered list.
        ds.Tables(0).TableName = "gen_localizacion"
        Return ds.Tables(0)

      Catch ex As Exception
        Throw New Exception(" - f_dttListagen_localizaciones : " & ex.Message)
      End Try
    End Function
    ''' <summary>
    ''' funcion Busca las descripciones de las tablas relacionadas por llaves foraneas
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
      Dim ds As New DataSet

      ' Looks up related descriptions for the current a_int_id, so it is meaningful only after a
      ' load or insert has set the id.
      Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("reg_gen_localizacion_aux")
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, a_int_id)
      Try
        ds = m_db.ExecuteDataSet(cmdTmp)
        ' The description is assigned only when the result is exactly one table with exactly one
        ' row; otherwise a_str_catalogo_bodega_aux keeps its previous value.
        If ds.Tables.Count = 1 Then
          If ds.Tables(0).Rows.Count = 1 Then
            a_str_catalogo_bodega_aux = ds.Tables(0).Rows(0)("catalogo_bodega")
          End If
        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
      End Try
    End Sub
    Public Function f_dtt_localizacion_itemDocumentos(p_str_eid As String) As DataTable
      Dim ds As New DataSet

      Dim cmdTmp As DbCommand
      If p_str_eid = "" Then
        cmdTmp = m_db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentosXlocalizacion")
      Else
        cmdTmp = m_db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentosXlocalizacion_m")
        m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
      End If
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      m_db.AddInParameter(cmdTmp, "@p_id_localizacion", DbType.Int32, a_int_id)
      Try
        ds = m_db.ExecuteDataSet(cmdTmp)
        ' The table is renamed "gen_localizacion" although its rows come from the item-document
        ' procedure.
        ds.Tables(0).TableName = "gen_localizacion"
        Return ds.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttlocalizacion_itemDocumento : " & ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Calls the same insert procedure with the same parameters as
    ''' f_strInsertar_gen_localizacion_itemDocumento; all values come from the arguments, not from
    ''' this instance's fields.
    ''' </summary>
    Public Function f_strActualizar_gen_localizacion_itemDocumento(p_int_id As Integer,
                                                                  p_str_uid As string,
                                                                  p_str_eid As string,
                                                                p_int_id_usuario_modifico As integer,
                                                                  p_int_id_usuario_creo As integer,
                                                                  p_str_fechaCreacion As string,
                                                                  p_str_localizacion_itemDocumento As String,
                                                                  p_int_id_localizacion As Integer,
                                                                  p_int_id_itemDocumento As Integer,
                                                                  p_int_cantidad As Integer
                                                      ) As String
      Dim ds As New DataSet
      Dim retorno As string = ""
      Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("ins_gen_localizacion_itemDocumento")
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(cmdTmp, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(cmdTmp, "@p_localizacion_itemDocumento", DbType.String, p_str_localizacion_itemDocumento)
      m_db.AddInParameter(cmdTmp, "@p_id_localizacion", DbType.Int32, p_int_id_localizacion)
      m_db.AddInParameter(cmdTmp, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
      m_db.AddInParameter(cmdTmp, "@p_cantidad", DbType.Int32, p_int_cantidad)

      Try
        ds = m_db.ExecuteDataSet(cmdTmp)
        ' The result is the v_count column of the first row of the last result table, converted to
        ' text. If that table has no rows, Rows(0) throws and the exception message is returned
        ' instead, so both outcomes arrive as strings.
        retorno = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
        ds.Dispose()
      Catch ex As Exception
        retorno = ex.Message
      End Try

      Return retorno
    End Function
    ''' <summary>
    ''' Sends every argument to the item-document insert procedure; apart from the database object,
    ''' nothing on the instance is read or changed.
    ''' </summary>
    Public Function f_strInsertar_gen_localizacion_itemDocumento(p_int_id As Integer,
    p_str_uid As string,
    p_str_eid As string,
    p_int_id_usuario_modifico As integer,
    p_int_id_usuario_creo As integer,
    p_str_fechaCreacion As string,
    p_str_localizacion_itemDocumento As String,
    p_int_id_localizacion As Integer,
    p_int_id_itemDocumento As Integer,
    p_int_cantidad As Integer
    ) As String
      Dim ds As New DataSet
      Dim retorno As string = ""
      Dim cmdTmp As DbCommand = m_db.GetSqlStringCommand("ins_gen_localizacion_itemDocumento")
      cmdTmp.CommandType = Data.CommandType.StoredProcedure

      m_db.AddInParameter(cmdTmp, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(cmdTmp, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(cmdTmp, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(cmdTmp, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(cmdTmp, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(cmdTmp, "@p_localizacion_itemDocumento", DbType.String, p_str_localizacion_itemDocumento)
      m_db.AddInParameter(cmdTmp, "@p_id_localizacion", DbType.Int32, p_int_id_localizacion)
      m_db.AddInParameter(cmdTmp, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
      m_db.AddInParameter(cmdTmp, "@p_cantidad", DbType.Int32, p_int_cantidad)

      Try
        ds = m_db.ExecuteDataSet(cmdTmp)
        ' Returns v_count from the last result table as text, or the exception message if the call
        ' or the row lookup fails.
        retorno = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
        ds.Dispose()
      Catch ex As Exception
        retorno = ex.Message
      End Try

      Return retorno
    End Function
  End Class
End Namespace
