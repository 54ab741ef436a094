' Reads and writes session records through stored procedures, using the Enterprise Library
' Database wrapper built from a connection string. A seg_sesion instance holds one record: its
' public a_ fields carry the current values, and its private m_ fields keep the values last loaded
' or saved. f_strActualizar compares the two sets, so an instance should come from one of the
' constructors before it is changed and saved. The shared methods each open their own Database and
' work without an instance: closing, purging, listing and counting sessions, and setting the
' active flag by id.
Imports capadatos.fenvovel_datos
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos

    ''' <summary>
    ''' One session record. It is serializable, but m_db is excluded, so a deserialized instance has
    ''' no Database until f_strInsertar recreates it; the other instance methods use m_db directly.
    ''' </summary>
    <Serializable()> _
    Public Class seg_sesion
#Region "--Declaraciones--"
        ' /////////////////////////////////////////////////////////////////////////////////////////
        ' //////////////////// A. CAMPOS DE UNA TABLA: seg_sesion
        ' /////////////////////////////////////////////////////////////////////////////////////////
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' The active flag sent by f_strActivar and, when changed, by f_strActualizar;
        ''' f_strInsertar does not send it.
        ''' </summary>
        Public a_bol_active As Boolean = True
        ''' <summary>
        ''' f_int_obtenerCantidadRegistros counts rows whose value here is 'ok'.
        ''' </summary>
        Public a_str_sesion As String = ""
        Public a_str_sesion_codigo As String = ""

        ' /////////////////////////////////////////////////////////////////////////////////////////
        ' ////////////////////  END. campos a_ seg_sesion /////////////////////////////////////////
        ' /////////////////////////////////////////////////////////////////////////////////////////

        ' /////////////////////////////////////////////////////////////////////////////////////////
        ' //////////////////// B. CAMPOS OPCIONALES PARA DEPENDENCIAS de una tabla: seg_sesion
        ' ////////////////////                   solo operaciones de transacciones     ////////////
        ' /////////////////////////////////////////////////////////////////////////////////////////
        '' campos opcionales para ensamblar dependencias entre tablas
        Private m_int_id As Integer = 0 'cmp opcional usado para depurar
        ''' <summary>
        ''' Snapshot fields: the loading constructor copies each non-null column here as well as
        ''' into the matching a_ field, and f_strActualizar refreshes them after a successful
        ''' update, so an unchanged a_ field is left out of the next update.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_sesion As String = ""
        Private m_str_sesion_codigo As String = ""
        '' campos para usar en movimientos auxiliares
        Private m_str_uid As String = ""
        ''' <summary>
        ''' uid and eid are set only by the loading constructor or by f_strInsertar, and are read
        ''' through the getters below.
        ''' </summary>
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as both creator and modifier on insert, and as modifier on update and activation.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ' /////////////////////////////////////////////////////////////////////////////////////////
        ' //////////////////// END. campos opcionales para dependencias seg_sesion ////////////////
        ' /////////////////////////////////////////////////////////////////////////////////////////

        <NonSerialized()> Dim m_db As Database 'tiene que ser global, usan trans es descativado antes del commit
        ''' <summary>
        ''' Runs a_upd_cerrarSesiones with the given minute limit. When the result has exactly one
        ''' row, its cantidad and minutos columns go into the two ByRef arguments; otherwise they
        ''' keep the caller's values. Returns an empty string on success or the exception message on
        ''' failure, so the caller must check the string before trusting the outputs.
        ''' </summary>
        Public Shared Function f_str_cerrarSesiones(ByVal p_int_minutosSesion As Integer, ByRef p_int_usuariosDesconectados As Integer, ByRef p_int_minutosConsumidos As Integer) As String
            Dim ds As DataSet
            Dim return_value As String = ""
            Dim p_MyDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd1 As DbCommand = p_MyDatabase.GetSqlStringCommand("a_upd_cerrarSesiones")
            cmd1.CommandType = CommandType.StoredProcedure
            p_MyDatabase.AddInParameter(cmd1, "@p_minutos", DbType.Int32, p_int_minutosSesion)

            Try
                ds = p_MyDatabase.ExecuteDataSet(cmd1)
                If ds.Tables(0).Rows.Count = 1 Then
                    p_int_usuariosDesconectados = ds.Tables(0).Rows(0).Item("cantidad")
                    p_int_minutosConsumidos = ds.Tables(0).Rows(0).Item("minutos")
                End If
            Catch ex As Exception
                return_value = ex.Message
            End Try
            Return return_value
        End Function

        ''' <summary>
        ''' Returns the whole minutes between the record's creation and last modification dates. An
        ''' id of 0 falls back to a_int_id. Fix truncates toward zero, so created 10:00:00 and
        ''' modified 10:45:50 gives 45.83 minutes and returns 45. If either date is null, it stays
        ''' DateTime.MinValue and the result is 0.
        ''' </summary>
        Public Function f_int_diferenciaMinutos(Optional p_int_id As Integer = 0) As Integer
            Dim v_dtf_fechaCreacion As DateTime = Nothing
            Dim v_dtf_fechaActualizacion As DateTime = Nothing
            If p_int_id = 0 Then p_int_id = a_int_id
            If p_int_id <> 0 Then
                Dim dr As SqlDataReader = Nothing
                Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_seg_sesion") 'logica almacenada
                cmd.CommandType = CommandType.StoredProcedure
                m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
                Try
                    dr = m_db.ExecuteReader(cmd)
                    If dr.Read() Then
                        ' A null column is left out, so the variable keeps DateTime.MinValue; the
                        ' check below treats that as "no date".
                        If dr("fechaCreacion").GetType().ToString() <> "System.DBNull" Then v_dtf_fechaCreacion = dr("fechaCreacion")
                        If dr("fechaModificacion").GetType().ToString() <> "System.DBNull" Then v_dtf_fechaActualizacion = dr("fechaModificacion")
                    End If
                Catch ex As Exception
                    ' The reader is closed before the error is rethrown with the class and method
                    ' name; the Finally block checks IsClosed, so this second close is skipped.
                    If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
                    Throw New Exception(Me.GetType.Name & "- f_int_diferenciaMinutos   : " & ex.Message())
                Finally
                    If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
                End Try
            End If
            ' A negative id still runs the query above but falls into the empty Else branch, and
            ' the function then returns the Integer default of 0.
            If p_int_id > 0 Then
                If v_dtf_fechaCreacion <> DateTime.MinValue And v_dtf_fechaActualizacion <> DateTime.MinValue Then Return CInt(Fix(v_dtf_fechaActualizacion.Subtract(v_dtf_fechaCreacion).TotalMinutes))
                Return 0
            Else
            End If
        End Function

        ''' <summary>
        ''' Runs _depurarSesiones and discards any returned data; failures go to the caller
        ''' unchanged.
        ''' </summary>
        Public Shared Sub s_depurarSesiones()
            Dim ds As DataSet

            Dim p_MyDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd1 As DbCommand = p_MyDatabase.GetSqlStringCommand("_depurarSesiones")
            cmd1.CommandType = CommandType.StoredProcedure

            Try
                ds = p_MyDatabase.ExecuteDataSet(cmd1)
            Catch ex As Exception
                Throw ex
            End Try

        End Sub
        ''' <summary>
        ''' Counts sessions by asking f_dttseg_sesiones for a single computed column. An empty eid
        ''' selects the sel_seg_sesiones procedure, with no eid filter. Returns 0 when no row comes
        ''' back.
        ''' </summary>
        Public Shared Function f_int_obtenerCantidadRegistros() As Integer
            Dim dt As DataTable
            Dim v_int_ret As Integer = 0
            dt = seg_sesion.f_dttseg_sesiones("sesion='ok' and id>0 ", "1", " count(sesion) as cantidad ", "")
            If dt.Rows.Count > 0 Then
                v_int_ret = dt.Rows(0)("cantidad")
            End If
            Return v_int_ret
        End Function

#Region "--operaciones get set--"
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

#End Region

#Region "--Constructor--"
#Region "--constructor--"
        ''' <summary>
        ''' Builds an empty instance for a new record: only the Database and the acting user are
        ''' set, and a_int_id stays 0 until f_strInsertar fills it.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the record with the given id. Each non-null column is copied into both the a_
        ''' field and its m_ snapshot, so a following f_strActualizar sees nothing as changed. If no
        ''' row matches, all fields keep their defaults, including a_int_id = 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dr As SqlDataReader = Nothing
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_seg_sesion") 'logica almacenada
            cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
            Try
                dr = m_db.ExecuteReader(cmd)
                If dr.Read Then
                    If dr("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = dr("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    ' uid and eid have no a_ counterpart and are exposed only through f_str_getUid
                    ' and f_str_getEid.
                    If dr("uid").GetType().ToString() <> "System.DBNull" Then Me.m_str_uid = dr("uid")
                    If dr("eid").GetType().ToString() <> "System.DBNull" Then Me.m_str_eid = dr("eid")
                    If dr("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = dr("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If dr("sesion").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_sesion = dr("sesion")
                        Me.m_str_sesion = Me.a_str_sesion
                    End If
                    If dr("sesion_codigo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_sesion_codigo = dr("sesion_codigo")
                        Me.m_str_sesion_codigo = Me.a_str_sesion_codigo
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed before the error is rethrown as a new exception tagged with
                ' the class name and "New"; the Finally close is then skipped by its IsClosed
                ' check.
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message())
            Finally
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
        End Sub

#End Region

#End Region

#Region "--metodos--"
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim return_value As String = ""
            Dim RowCount As Integer
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_seg_sesion") 'logica almacenada
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            If Me.a_bol_active <> Me.m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            If Me.a_str_sesion <> Me.m_str_sesion Then m_db.AddInParameter(cmd, "@p_sesion", DbType.String, Me.a_str_sesion)
            If Me.a_str_sesion_codigo <> Me.m_str_sesion_codigo Then m_db.AddInParameter(cmd, "@p_sesion_codigo", DbType.String, Me.a_str_sesion_codigo)
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction the command joins it; without one it runs on its own
                ' connection.
                If p_trn IsNot Nothing Then
                    RowCount = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    RowCount = m_db.ExecuteNonQuery(cmd)
                End If
                ' The snapshots are refreshed only after a successful execute, so a failed update
                ' leaves them unchanged and a retry sends the same changed fields again.
                Me.m_bol_active = Me.a_bol_active
                Me.m_str_sesion = Me.a_str_sesion
                Me.m_str_sesion_codigo = Me.a_str_sesion_codigo
            Catch ex As Exception
                ' Errors are returned as text rather than thrown; an empty string means success.
                return_value = ex.Message
            End Try
            Return return_value
        End Function

        ''' <summary>
        ''' Inserts a new record with the given uid and eid plus the current sesion values, and
        ''' stores the generated id in a_int_id. The m_ snapshots for sesion and sesion_codigo are
        ''' not refreshed here, so a later f_strActualizar on the same instance sends any non-empty
        ''' values of them as changed.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' This is the only method that rebuilds a missing Database, such as after
            ' deserialization.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim dr As SqlDataReader = Nothing
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_seg_sesion") 'logica almacenada
            Dim return_value As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
            m_db.AddInParameter(cmd, "@p_sesion", DbType.String, Me.a_str_sesion)
            m_db.AddInParameter(cmd, "@p_sesion_codigo", DbType.String, Me.a_str_sesion_codigo)
            ' The same user id is recorded as both creator and last modifier.
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    dr = m_db.ExecuteReader(cmd, p_trn)
                Else

                    dr = m_db.ExecuteReader(cmd)
                End If

                ' The procedure must return the new id in its first result row; an empty result
                ' yields the "not inserted" message instead of an exception.
                If dr.Read Then
                    a_int_id = dr("id")
                Else
                    return_value = "No se insert" & "ó" & " el registro"
                End If
            Catch ex As Exception
                return_value = ex.Message
            Finally
                If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
            Return return_value
        End Function

        ''' <summary>
        ''' Sends the current a_bol_active for a_int_id whether or not it changed, and does not
        ''' refresh m_bol_active. Errors are returned as text prefixed with the class and method
        ''' name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim return_value As String = ""
            Dim RowCount As Integer

            Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_seg_sesion") 'logica almacenada
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    RowCount = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    RowCount = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                return_value = Me.GetType.Name & " - f_strActivar : " & ex.Message()
            End Try
            Return return_value
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar that takes the id and flag as strings. The id conversion
        ''' runs before the Try, so a non-numeric id throws to the caller instead of being returned
        ''' as text. The flag is false only for exactly "0"; "1", "false" or "" all activate.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim return_value As String = ""
            Dim RowCount As Integer
            Dim p_MyDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim cmd As DbCommand = p_MyDatabase.GetSqlStringCommand("act_seg_sesion") 'logica almacenada
            cmd.CommandType = CommandType.StoredProcedure

            p_MyDatabase.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            p_MyDatabase.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            p_MyDatabase.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    RowCount = p_MyDatabase.ExecuteNonQuery(cmd, p_trn)
                Else
                    RowCount = p_MyDatabase.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                return_value = " - f_strActivarXID : " & ex.Message()
            End Try
            Return return_value
        End Function

        Public Shared Function f_dttseg_sesiones(p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim cmd As DbCommand
            Dim p_MyDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmd = p_MyDatabase.GetSqlStringCommand("sel_seg_sesiones") 'logica almacenada
            Else
                cmd = p_MyDatabase.GetSqlStringCommand("sel_seg_sesiones_m") 'logica almacenada
                p_MyDatabase.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid) '@p_eid
            End If

            cmd.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then p_MyDatabase.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro) '@p_filtro
            If p_str_orden <> "" Then p_MyDatabase.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden) '@p_orden
            If p_str_campos <> "" Then p_MyDatabase.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos) '@p_campos
            Try
                ds = p_MyDatabase.ExecuteDataSet(cmd)
                ' The first result table is renamed so that callers binding or merging by name get
                ' a fixed name.
                ds.Tables(0).TableName = "seg_sesion"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttseg_sesiones : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid-based choice between the plain and _m procedures as f_dttseg_sesiones, but with
        ''' no filter, order or column parameters. The result table is named "seg_sesion".
        ''' </summary>
        Public Shared Function f_dttListaseg_sesiones(ByVal p_str_eid As String) As DataTable
            Dim ds As New DataSet
            Dim cmd As DbCommand 'logica almacenada
            Dim p_MyDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmd = p_MyDatabase.GetSqlStringCommand("lis_seg_sesiones") 'logica almacenada
            Else
                cmd = p_MyDatabase.GetSqlStringCommand("lis_seg_sesiones_m") 'logica almacenada
                p_MyDatabase.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid) '@p_eid
            End If
            cmd.CommandType = CommandType.StoredProcedure
            Try
                ds = p_MyDatabase.ExecuteDataSet(cmd)
                ds.Tables(0).TableName = "seg_sesion"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaseg_sesiones : " & ex.Message)
            End Try
        End Function

        Public Sub f_str_enlazarAuxiliares()
            Dim ds As New DataSet
            ' Reads auxiliary data for a_int_id through reg_seg_sesion_aux; failures are rethrown
            ' tagged with the class and method name.
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_seg_sesion_aux") 'logica almacenada
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                ds = m_db.ExecuteDataSet(cmd)
                If ds.Tables.Count = 1 Then
                    If ds.Tables(0).Rows.Count = 1 Then
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub
#Region "---auxiliares---"
        ''' <summary>
        ''' Runs ins_seg_sesion_aux with the given uid and session values and returns the v_count
        ''' column from the first row of the last result table, converted to text. A failure,
        ''' including a last table with no rows, returns the exception message instead, so callers
        ''' have to tell a count from an error by its content.
        ''' </summary>
        Public Function f_strActualizar_seg_sesion_aux(ByVal p_str_uid As String, ByVal p_str_sesion As String, ByVal p_str_sesion_codigo As String) As String
            Dim v_ds As New DataSet

            Dim return_value As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_seg_sesion_aux")  'actualizar
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_sesion", DbType.String, p_str_sesion)
            m_db.AddInParameter(cmd, "@p_sesion_codigo", DbType.String, p_str_sesion_codigo)
            Try

                v_ds = m_db.ExecuteDataSet(cmd)
                return_value = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path.
                v_ds.Dispose()
            Catch ex As Exception
                return_value = ex.Message
            End Try
            Return return_value
        End Function

        ''' <summary>
        ''' Calls the same procedure with the same parameters as f_strActualizar_seg_sesion_aux, and
        ''' reads the result the same way: v_count comes from the first row of the last table, or
        ''' the exception message is returned on failure.
        ''' </summary>
        Public Function f_strInsertar_seg_sesion_aux(ByVal p_str_uid As String, ByVal p_str_sesion As String, ByVal p_str_sesion_codigo As String) As String
            Dim v_ds As New DataSet
            Dim return_value As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_seg_sesion_aux")  'inserta
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_sesion", DbType.String, p_str_sesion)
            m_db.AddInParameter(cmd, "@p_sesion_codigo", DbType.String, p_str_sesion_codigo)
            Try

                v_ds = m_db.ExecuteDataSet(cmd)
                return_value = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
                v_ds.Dispose()
            Catch ex As Exception
                return_value = ex.Message
            End Try
            Return return_value
        End Function

#End Region
#End Region

#Region "--based events--"
#End Region
    End Class
End Namespace
