' Keeps one location row per instance in two copies: public a_ fields that callers edit, and
' private m_ fields that the id constructor fills with the loaded values. f_strActualizar compares
' each pair and sends only the columns whose a_ value differs. An instance is either built empty
' and then inserted, or loaded by id and then updated or re-activated, optionally inside a
' caller's transaction. Insert, update and activation report failure as a returned message, with
' an empty string meaning success. Shared methods query lists and latest positions without an
' instance, and each builds its own database handle; these reads throw wrapped exceptions instead.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Serializable, but the database handle is excluded, so a deserialized instance has no connection
''' until f_strInsertar, f_strActualizar or f_strActivar recreates it.
''' </summary>
<Serializable()> _
Public Class geo_ubicacion
    ''' <summary>
    ''' Runs the stored procedure with the user id and eid and returns its first result table. On
    ''' failure the new exception carries only the function name joined to the original message
    ''' text, with no separator and no inner exception.
    ''' </summary>
    Public Shared Function f_dtt_obtenerUltimaUbicacionTecnicos(ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
        Dim _ds As DataSet
        Dim _dbCommand As Common.DbCommand
        Dim _db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        _dbCommand = _db.GetSqlStringCommand("_obtenerUltimaUbicacionTecnicos")
        _dbCommand.CommandType = CommandType.StoredProcedure

        _db.AddInParameter(_dbCommand, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
        _db.AddInParameter(_dbCommand, "@p_eid", DbType.String, p_str_eid)
        Try
            _ds = _db.ExecuteDataSet(_dbCommand)
            Return _ds.Tables(0)
        Catch _ex As Exception
            Throw New Exception("f_dtt_obtenerUltimaUbicacionTecnicos" & _ex.Message)
        End Try
    End Function

#Region "Propiedades Tabla: geo_ubicacion"
    ''' <summary>
    ''' Public values the caller edits. f_strInsertar sends these defaults (0, True, empty strings,
    ''' 1/1/1900) for any field the caller leaves unset.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_ubicacion As String = ""
    Public a_str_ubicacion_codigo As String = ""
    Public a_str_tabla As String = ""
    Public a_int_idObjeto As Integer = 0
    Public a_dbl_longitud As Double = 0
    Public a_dbl_latitud As Double = 0
    Public a_dat_fecha_fh As DateTime = #1/1/1900#
    ''' <summary>
    ''' Baseline copies, set only by the constructor that loads by id; f_strActualizar sends a
    ''' column only when its a_ field differs from the matching m_ field. On an instance from the
    ''' user-only constructor both copies hold the same defaults, so an update with no edits sends
    ''' just the id and the user.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_ubicacion As String = ""
    Private m_str_ubicacion_codigo As String = ""
    Private m_str_tabla As String = ""
    Private m_int_idObjeto As Integer = 0
    Private m_dbl_longitud As Double = 0
    Private m_dbl_latitud As Double = 0
    Private m_dat_fecha_fh As DateTime = #1/1/1900#
    ''' <summary>
    ''' uid and eid have no setters; only the loading constructor and f_strInsertar fill them, and
    ''' the getters below expose them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as both creator and modifier on insert, and as modifier on update and activation.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()> _
    Private m_db As Database

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function
#End Region

    ''' <summary>
    ''' Opens a database handle and records the acting user without reading anything, so a_int_id
    ''' stays 0 until f_strInsertar assigns it.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Reads one row by id through reg_geo_ubicacion. If no row comes back, every field keeps its
    ''' default and no error is raised, so a_int_id = 0 is how a caller detects a missing id. Each
    ''' non-null column is copied into both its a_ and its m_ field, so a freshly loaded instance
    ''' has no pending change.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim _dr As SqlDataReader = Nothing
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("reg_geo_ubicacion")
        _dbCommand.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(_dbCommand, _
            "@p_id", _
            DbType.Int32, _
            p_id)
        Try
            _dr = m_db.ExecuteReader(_dbCommand)
            If _dr.Read Then
                'primera condición *,pk
                If _dr("id").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id = _dr("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If _dr("uid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_uid = _dr("uid")
                End If
                If _dr("eid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_eid = _dr("eid")
                End If
                If _dr("active").GetType().ToString <> "System.DBNull" Then
                    Me.a_bol_active = _dr("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                If _dr("ubicacion").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_ubicacion = _dr("ubicacion")
                    Me.m_str_ubicacion = Me.a_str_ubicacion
                End If
                If _dr("ubicacion_codigo").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_ubicacion_codigo = _dr("ubicacion_codigo")
                    Me.m_str_ubicacion_codigo = Me.a_str_ubicacion_codigo
                End If
                If _dr("tabla").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_tabla = _dr("tabla")
                    Me.m_str_tabla = Me.a_str_tabla
                End If
                If _dr("idObjeto").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_idObjeto = _dr("idObjeto")
                    Me.m_int_idObjeto = Me.a_int_idObjeto
                End If
                If _dr("longitud").GetType().ToString <> "System.DBNull" Then
                    Me.a_dbl_longitud = _dr("longitud")
                    Me.m_dbl_longitud = Me.a_dbl_longitud
                End If
                If _dr("latitud").GetType().ToString <> "System.DBNull" Then
                    Me.a_dbl_latitud = _dr("latitud")
                    Me.m_dbl_latitud = Me.a_dbl_latitud
                End If
                If _dr("fecha_fh").GetType().ToString <> "System.DBNull" Then
                    Me.a_dat_fecha_fh = _dr("fecha_fh")
                    Me.m_dat_fecha_fh = Me.a_dat_fecha_fh
                End If
            End If
        Catch _ex As Exception
            ' The reader is closed both here, before the rethrow, and in Finally; each close is
            ' guarded by IsClosed, so the reader is closed exactly once.
            If _dr IsNot Nothing Then
                If _dr.IsClosed = False Then _dr.Close()
            End If
            ' The caller sees the class name plus the original message, not the original exception
            ' object.
            Throw New Exception(Me.GetType().Name & "- New   : " & _ex.Message)
        Finally
            If _dr IsNot Nothing Then
                If _dr.IsClosed = False Then _dr.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim _int_rows_afected As Integer
        Dim _str_msg_error As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("upd_geo_ubicacion")
        _dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_dbCommand, _
                "@p_id", _
                DbType.Int32, _
                Me.a_int_id)
        If Me.a_bol_active <> Me.m_bol_active Then
            m_db.AddInParameter(_dbCommand, _
                "@p_active", _
                DbType.Boolean, _
                Me.a_bol_active)

        End If
        If Me.a_str_ubicacion <> Me.m_str_ubicacion Then
            m_db.AddInParameter(_dbCommand, _
                "@p_ubicacion", _
                DbType.String, _
                Me.a_str_ubicacion)

        End If
        If Me.a_str_ubicacion_codigo <> Me.m_str_ubicacion_codigo Then
            m_db.AddInParameter(_dbCommand, _
                "@p_ubicacion_codigo", _
                DbType.String, _
                Me.a_str_ubicacion_codigo)

        End If
        If Me.a_str_tabla <> Me.m_str_tabla Then
            m_db.AddInParameter(_dbCommand, _
                "@p_tabla", _
                DbType.String, _
                Me.a_str_tabla)

        End If
        If Me.a_int_idObjeto <> Me.m_int_idObjeto Then
            m_db.AddInParameter(_dbCommand, _
                "@p_idObjeto", _
                DbType.Int32, _
                Me.a_int_idObjeto)

        End If
        ' Doubles are compared exactly, so even a change in the last digit counts as an edit and
        ' is sent.
        If Me.a_dbl_longitud <> Me.m_dbl_longitud Then
            m_db.AddInParameter(_dbCommand, _
                "@p_longitud", _
                DbType.Double, _
                Me.a_dbl_longitud)

        End If
        If Me.a_dbl_latitud <> Me.m_dbl_latitud Then
            m_db.AddInParameter(_dbCommand, _
                "@p_latitud", _
                DbType.Double, _
                Me.a_dbl_latitud)

        End If
        ' A change of only the time part also counts, since the whole DateTime value is compared.
        If Me.a_dat_fecha_fh <> Me.m_dat_fecha_fh Then
            m_db.AddInParameter(_dbCommand, _
                "@p_fecha_fh", _
                DbType.DateTime, _
                Me.a_dat_fecha_fh)

        End If
        m_db.AddInParameter(_dbCommand, _
            "@p_id_usuario_Modifico", _
            DbType.Int32, _
            Me.m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection and commits or
            ' rolls back with it; without one, it runs on its own connection.
            If p_trn IsNot Nothing Then
                _int_rows_afected = m_db.ExecuteNonQuery(_dbCommand, p_trn)
            Else
                _int_rows_afected = m_db.ExecuteNonQuery(_dbCommand)
            End If
        Catch _ex As Exception
            _str_msg_error = _ex.Message
        End Try
        Return _str_msg_error
    End Function

    ''' <summary>
    ''' Stores the given uid and eid on the instance before anything runs, so they stay set even if
    ''' the insert fails. Every a_ field is sent regardless of the m_ copies. The new key is read
    ''' from the "id" column of the first returned row. Returns an empty string on success, "No se
    ''' insertó el registro" when no row comes back, or the exception message. The m_ copies keep
    ''' their defaults, so a later f_strActualizar sends every field that differs from those
    ''' defaults.
    ''' </summary>
    Public Function f_strInsertar _
    (ByVal p_str_uid As String, _
     ByVal p_str_eid As String, _
     Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim dr As SqlDataReader = Nothing
        Dim _dbCommand As Common.DbCommand = _
        m_db.GetSqlStringCommand("ins_geo_ubicacion")
        Dim _str_return As String = ""
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        ' Se actualiza manualmente por restricciones en la facilidad con que se porta el Objeto Serializable
        _dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_dbCommand, _
            "@p_uid", _
            DbType.String, _
            Me.m_str_uid)
        m_db.AddInParameter(_dbCommand, _
            "@p_eid", _
            DbType.String, _
            Me.m_str_eid)
        m_db.AddInParameter(_dbCommand, "@p_ubicacion", DbType.String, Me.a_str_ubicacion)
        m_db.AddInParameter(_dbCommand, "@p_ubicacion_codigo", DbType.String, Me.a_str_ubicacion_codigo)
        m_db.AddInParameter(_dbCommand, "@p_tabla", DbType.String, Me.a_str_tabla)
        m_db.AddInParameter(_dbCommand, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
        m_db.AddInParameter(_dbCommand, "@p_longitud", DbType.Double, Me.a_dbl_longitud)
        m_db.AddInParameter(_dbCommand, "@p_latitud", DbType.Double, Me.a_dbl_latitud)
        m_db.AddInParameter(_dbCommand, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
        ' The same user id fills both creator and modifier for a new row.
        m_db.AddInParameter(_dbCommand, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(_dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If (p_trn IsNot Nothing) Then
                dr = m_db.ExecuteReader(_dbCommand, p_trn)
            Else
                dr = m_db.ExecuteReader(_dbCommand)
            End If
            ' If no row is read, a_int_id keeps its previous value, which is 0 for a new instance.
            If dr.Read Then
                Me.a_int_id = dr("id")
            Else
                _str_return = "No se insertó el registro"
            End If

        Catch _ex As Exception
            _str_return = _ex.Message
        Finally
            If dr IsNot Nothing Then
                If dr.IsClosed = False Then dr.Close()
            End If
        End Try
        Return _str_return
    End Function

    ''' <summary>
    ''' Sends a_bol_active together with the id and the user, whether or not the flag changed, and
    ''' ignores every other field. m_bol_active is left as it was. Error messages are prefixed with
    ''' the class name and the method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim _int_rows_afected As Integer
        Dim _str_msg_error As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("act_geo_ubicacion")
        _dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_dbCommand, _
                "@p_id", _
                DbType.Int32, _
                Me.a_int_id)
        m_db.AddInParameter(_dbCommand, _
                "@p_active", _
                DbType.Boolean, _
                Me.a_bol_active)
        m_db.AddInParameter(_dbCommand, _
            "@p_id_usuario_modifico", _
            DbType.Int32, _
            Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                _int_rows_afected = m_db.ExecuteNonQuery(_dbCommand, p_trn)
            Else
                _int_rows_afected = m_db.ExecuteNonQuery(_dbCommand)
            End If
        Catch _ex As Exception
            _str_msg_error = Me.GetType().Name & " - f_strActivar : " & _ex.Message
        End Try
        Return _str_msg_error
    End Function
    ''' <summary>
    ''' Shared form of activation that needs no loaded instance. Because CInt on the id runs before
    ''' the Try, a non-numeric id throws instead of returning a message. Passing Nothing for the
    ''' transaction runs the command on its own connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim _int_rows_afected As Integer
        Dim _str_msg_error As String = ""
        Dim _db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim _dbCommand As Common.DbCommand = _db.GetSqlStringCommand("act_geo_ubicacion")
        _dbCommand.CommandType = CommandType.StoredProcedure
        _db.AddInParameter(_dbCommand, _
            "@p_id", _
            DbType.Int32, _
            CInt(p_int_id))
        ' Only the exact string "0" means inactive; "false", "", "1" or any other text activates
        ' the row.
        _db.AddInParameter(_dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        _db.AddInParameter(_dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                _int_rows_afected = _db.ExecuteNonQuery(_dbCommand, p_trn)
            Else
                _int_rows_afected = _db.ExecuteNonQuery(_dbCommand)
            End If
        Catch _ex As Exception
            _str_msg_error = " - f_strActivarXID : " & _ex.Message
        End Try
        Return _str_msg_error
    End Function

    ''' <summary>
    ''' Returns the first result table, renamed "geo_ubicacion". Empty filter, order and field
    ''' strings are left out of the call, and a non-empty eid switches to the _m procedure, which
    ''' also receives that eid.
    ''' </summary>
    Public Shared Function f_dttgeo_ubicaciones _
    (ByVal p_str_filtro As String, _
     ByVal p_str_orden As String, _
     ByVal p_str_campos As String, _
     ByVal p_str_eid As String) _
     As DataTable
        Dim _ds As New DataSet
        Dim _dbCommand As Common.DbCommand
        Dim _db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        ' In Visual Basic, a string that is Nothing compares equal to "", so a Nothing eid also
        ' picks the procedure without eid.
        If p_str_eid = "" Then
            _dbCommand = _db.GetSqlStringCommand("sel_geo_ubicaciones")
        Else
            _dbCommand = _db.GetSqlStringCommand("sel_geo_ubicaciones_m")
            _db.AddInParameter(_dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        _dbCommand.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            _db.AddInParameter(_dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            _db.AddInParameter(_dbCommand, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            _db.AddInParameter(_dbCommand, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            _ds = _db.ExecuteDataSet(_dbCommand)
            _ds.Tables(0).TableName = "geo_ubicacion"
            Return _ds.Tables(0)
        Catch _ex As Exception
            Throw New Exception("f_dttgeo_ubicaciones : " & _ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid rule as f_dttgeo_ubicaciones but passes no filter, order or field list,
    ''' and names the table the same way.
    ''' </summary>
    Public Shared Function f_dttListageo_ubicaciones _
    (ByVal p_str_eid As String) _
     As DataTable
        Dim _ds As New DataSet
        Dim _dbCommand As Common.DbCommand
        Dim _db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        If p_str_eid = "" Then
            _dbCommand = _db.GetSqlStringCommand("lis_geo_ubicaciones")
        Else
            _dbCommand = _db.GetSqlStringCommand("lis_geo_ubicaciones_m")
            _db.AddInParameter(_dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        _dbCommand.CommandType = CommandType.StoredProcedure
        Try
            _ds = _db.ExecuteDataSet(_dbCommand)
            _ds.Tables(0).TableName = "geo_ubicacion"
            Return _ds.Tables(0)
        Catch _ex As Exception
            Throw New Exception(" - f_dttListageo_ubicaciones : " & _ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_geo_ubicacion_aux for the current a_int_id, using the instance's existing handle.
    ''' It returns nothing, and failures are rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim _ds As New DataSet
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("reg_geo_ubicacion_aux")
        _dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_dbCommand, _
            "@p_id", _
            DbType.Int32, _
            Me.a_int_id)
        Try
            _ds = m_db.ExecuteDataSet(_dbCommand)
            If _ds.Tables.Count = 1 AndAlso _ds.Tables(0).Rows.Count = 1 Then
            End If
        Catch _ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & _ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the three given values, not the instance fields, to ins_geo_ubicacion_aux. Returns the
    ''' v_count value from the first row of the last result table, converted to text, or the
    ''' exception message on failure. A caller can tell the two apart only by the content of the
    ''' string.
    ''' </summary>
    Public Function f_strActualizar_geo_ubicacion_aux _
    (ByVal p_str_uid As String, _
     ByVal p_str_ubicacion As String, _
     ByVal p_str_ubicacion_codigo As String) _
     As String
        Dim _ds As New DataSet
        Dim _str_msg_error As String = ""
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("ins_geo_ubicacion_aux")
        _dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter( _
            _dbCommand, _
            "@p_uid", _
            DbType.String, _
            p_str_uid)
        m_db.AddInParameter( _
            _dbCommand, _
            "@p_ubicacion", _
            DbType.String, _
            p_str_ubicacion)
        m_db.AddInParameter( _
            _dbCommand, _
            "@p_ubicacion_codigo", _
            DbType.String, _
            p_str_ubicacion_codigo)

        Try
            _ds = m_db.ExecuteDataSet(_dbCommand)
            ' Tables.Count - 1 picks the final result set; with three tables this reads Tables(2),
            ' and any earlier sets are ignored. An empty last table makes Rows(0) throw, which
            ' ends in the Catch.
            _str_msg_error = _
                _ds.Tables(_ds.Tables.Count - 1).Rows(0)("v_count")
            _ds.Dispose()
        Catch _ex As Exception
            _str_msg_error = _ex.Message
        End Try
        Return _str_msg_error
    End Function

    ''' <summary>
    ''' Builds the same procedure call, with the same three parameters, as
    ''' f_strActualizar_geo_ubicacion_aux, and reads its result the same way, so both return the
    ''' same string for the same arguments.
    ''' </summary>
    Public Function f_strInsertar_geo_ubicacion_aux _
    (ByVal p_str_uid As String, _
     ByVal p_str_ubicacion As String, _
     ByVal p_str_ubicacion_codigo As String) _
     As String
        Dim _ds As New DataSet
        Dim _str_msg_error As String = ""
        Dim _dbCommand As Common.DbCommand = _
            m_db.GetSqlStringCommand("ins_geo_ubicacion_aux")
        _dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter( _
            _dbCommand, _
            "@p_uid", _
            DbType.String, _
            p_str_uid)
        m_db.AddInParameter( _
            _dbCommand, _
            "@p_ubicacion", _
            DbType.String, _
            p_str_ubicacion)
        m_db.AddInParameter( _
            _dbCommand, _
            "@p_ubicacion_codigo", _
            DbType.String, _
            p_str_ubicacion_codigo)

        Try
            _ds = m_db.ExecuteDataSet(_dbCommand)
            _str_msg_error = _
                _ds.Tables(_ds.Tables.Count - 1).Rows(0)("v_count")
            _ds.Dispose()
        Catch _ex As Exception
            _str_msg_error = _ex.Message
        End Try
        Return _str_msg_error
    End Function

End Class
End Namespace
