' Reads and writes one row of syn_campoIntegracion through stored procedures, using the Enterprise
' Library Database object built from conexion. Callers edit the public a_ fields, while the
' private m_ fields keep the last loaded or saved values, so f_strActualizar can send only the
' columns that changed. An instance is built either empty, for a later f_strInsertar, or loaded by
' id, for f_strActualizar, f_strActivar and f_str_enlazarAuxiliares. Insert, update and both
' activate methods report failure as a returned message and success as an empty string, while
' loading, listing and f_str_enlazarAuxiliares throw a new exception that carries the original
' message. Shared methods list rows or change the active flag by id without an instance, each
' opening its own Database.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common

Namespace capadatos.samm_datos

    <Serializable()> Public Class syn_campoIntegracion


        'atributos 

        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_campoIntegracion As String = ""
        Public a_str_campoIntegracion_codigo As String = ""
        Public a_str_campoLocal As String = ""
        Public a_str_tablaAuxiliar As String = ""
        Public a_str_campoEnlace As String = ""
        Public a_str_valorXDefecto As String = ""
        Public a_int_tipoDato As Integer = 0
        Public a_int_longitud As Integer = 0
        Public a_bol_esLlave As Boolean = False
        Public a_int_orden As Integer = 0
        Public a_int_id_puntoIntegracion As Integer = 0
        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares; the loading constructor does not read it, and
        ''' neither insert nor update sends it.
        ''' </summary>
        Public a_str_puntoIntegracion_aux As String = ""


        ''' <summary>
        ''' Snapshot of the loaded row. Only the loading constructor and a successful update set
        ''' these, so after an insert they still hold their earlier values.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_campoIntegracion As String = ""
        Private m_str_campoIntegracion_codigo As String = ""
        Private m_str_campoLocal As String = ""
        Private m_str_tablaAuxiliar As String = ""
        Private m_str_campoEnlace As String = ""
        Private m_str_valorXDefecto As String = ""
        Private m_int_tipoDato As Integer = 0
        Private m_int_longitud As Integer = 0
        Private m_bol_esLlave As Boolean = False
        Private m_int_orden As Integer = 0
        Private m_int_id_puntoIntegracion As Integer = 0
        Private m_str_puntoIntegracion_aux As String = ""
        ''' <summary>
        ''' uid and eid have no public a_ field: only the loading constructor and f_strInsertar set
        ''' them, f_str_getUid and f_str_getEid read them, and f_strActualizar never sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        ''' <summary>
        ''' Fixed at construction and sent as the modifying user by update and activate, and as both
        ''' creator and modifier by insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so after deserialization this is Nothing. f_strInsertar and f_strActualizar
        ''' recreate it; the other instance methods use it as it stands.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        '' constructor 
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

            ' For a new record every a_ and m_ field keeps its default, so a_int_id is 0 until
            ' f_strInsertar succeeds.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the row whose id is p_id; if the procedure returns no row, nothing is raised and
        ''' every field keeps its default, so a_int_id stays 0, which callers can check.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            Dim dr As SqlDataReader = Nothing

            ' m_db is already set here because VB runs field initializers before the body of the
            ' constructor.
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_syn_campoIntegracion")
            cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

            Try
                'ejecución del objeto command 

                dr = m_db.ExecuteReader(cmd)
                If dr.Read() Then

                    ' Each column is copied only when it is not DBNull, into both the a_ and the
                    ' m_ field, so a fresh instance has no differences and an immediate
                    ' f_strActualizar sends only @p_id and the user. For example, a NULL
                    ' tablaAuxiliar leaves both a_ and m_ at "".
                    If dr("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = CType(dr("id"), Integer)
                        m_int_id = a_int_id
                    End If
                    ' A column missing from the result makes the reader indexer throw, which the
                    ' Catch below turns into a new exception.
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
                    If dr("campoIntegracion").GetType().ToString() <> "System.DBNull" Then
                        a_str_campoIntegracion = CType(dr("campoIntegracion"), String)
                        m_str_campoIntegracion = a_str_campoIntegracion
                    End If
                    If dr("campoIntegracion_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_campoIntegracion_codigo = CType(dr("campoIntegracion_codigo"), String)
                        m_str_campoIntegracion_codigo = a_str_campoIntegracion_codigo
                    End If
                    If dr("campoLocal").GetType().ToString() <> "System.DBNull" Then
                        a_str_campoLocal = CType(dr("campoLocal"), String)
                        m_str_campoLocal = a_str_campoLocal
                    End If
                    If dr("tablaAuxiliar").GetType().ToString() <> "System.DBNull" Then
                        a_str_tablaAuxiliar = CType(dr("tablaAuxiliar"), String)
                        m_str_tablaAuxiliar = a_str_tablaAuxiliar
                    End If
                    If dr("campoEnlace").GetType().ToString() <> "System.DBNull" Then
                        a_str_campoEnlace = CType(dr("campoEnlace"), String)
                        m_str_campoEnlace = a_str_campoEnlace
                    End If
                    If dr("valorXDefecto").GetType().ToString() <> "System.DBNull" Then
                        a_str_valorXDefecto = CType(dr("valorXDefecto"), String)
                        m_str_valorXDefecto = a_str_valorXDefecto
                    End If
                    If dr("tipoDato").GetType().ToString() <> "System.DBNull" Then
                        a_int_tipoDato = CType(dr("tipoDato"), Integer)
                        m_int_tipoDato = a_int_tipoDato
                    End If
                    If dr("longitud").GetType().ToString() <> "System.DBNull" Then
                        a_int_longitud = CType(dr("longitud"), Integer)
                        m_int_longitud = a_int_longitud
                    End If
                    If dr("esLlave").GetType().ToString() <> "System.DBNull" Then
                        a_bol_esLlave = CType(dr("esLlave"), Boolean)
                        m_bol_esLlave = a_bol_esLlave
                    End If
                    If dr("orden").GetType().ToString() <> "System.DBNull" Then
                        a_int_orden = CType(dr("orden"), Integer)
                        m_int_orden = a_int_orden
                    End If
                    If dr("id_puntoIntegracion").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_puntoIntegracion = CType(dr("id_puntoIntegracion"), Integer)
                        m_int_id_puntoIntegracion = a_int_id_puntoIntegracion
                    End If
                End If

            Catch ex As Exception

                ' The reader is closed here and checked again in Finally; the IsClosed test keeps
                ' the second close from repeating the first.
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If

                ' The new exception carries only the text of the original, prefixed with the class
                ' name.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally

                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try

        End Sub

        'metodos 
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intRegistrosAfectados As Integer
            Dim strResultado As String = ""

            ' Rebuilds the connection when the instance was deserialized, since m_db is not
            ' serialized.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_syn_campoIntegracion")
            cmd.CommandType = CommandType.StoredProcedure
            ' The id is always sent because it selects the row; every other column is optional and
            ' depends on the comparison below.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            ' Because m_ values are refreshed after a successful call, calling again sends only the
            ' fields changed since then.
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            ' Example: a row loaded with campoLocal "A" whose a_str_campoLocal is then set to "B"
            ' sends only @p_id, @p_campoLocal and @p_id_usuario_Modifico.
            If a_str_campoIntegracion <> m_str_campoIntegracion Then m_db.AddInParameter(cmd, "@p_campoIntegracion", DbType.String, a_str_campoIntegracion)
            If a_str_campoIntegracion_codigo <> m_str_campoIntegracion_codigo Then m_db.AddInParameter(cmd, "@p_campoIntegracion_codigo", DbType.String, a_str_campoIntegracion_codigo)
            If a_str_campoLocal <> m_str_campoLocal Then m_db.AddInParameter(cmd, "@p_campoLocal", DbType.String, a_str_campoLocal)
            If a_str_tablaAuxiliar <> m_str_tablaAuxiliar Then m_db.AddInParameter(cmd, "@p_tablaAuxiliar", DbType.String, a_str_tablaAuxiliar)
            If a_str_campoEnlace <> m_str_campoEnlace Then m_db.AddInParameter(cmd, "@p_campoEnlace", DbType.String, a_str_campoEnlace)
            If a_str_valorXDefecto <> m_str_valorXDefecto Then m_db.AddInParameter(cmd, "@p_valorXDefecto", DbType.String, a_str_valorXDefecto)
            If a_int_tipoDato <> m_int_tipoDato Then m_db.AddInParameter(cmd, "@p_tipoDato", DbType.Int32, a_int_tipoDato)
            If a_int_longitud <> m_int_longitud Then m_db.AddInParameter(cmd, "@p_longitud", DbType.Int32, a_int_longitud)
            If a_bol_esLlave <> m_bol_esLlave Then m_db.AddInParameter(cmd, "@p_esLlave", DbType.Boolean, a_bol_esLlave)
            If a_int_orden <> m_int_orden Then m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
            If a_int_id_puntoIntegracion <> m_int_id_puntoIntegracion Then m_db.AddInParameter(cmd, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
            ' The modifying user is sent on every call, even when no column differs from the
            ' snapshot.
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try

                ' With a transaction the caller owns commit and rollback; the snapshot below is
                ' refreshed as soon as the command runs, whether or not p_trn is later committed.
                If Not p_trn Is Nothing Then
                    intRegistrosAfectados = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    intRegistrosAfectados = m_db.ExecuteNonQuery(cmd)
                End If
                ' Reached only when the command did not throw, so after a failure the m_ values
                ' stay old and a retry sends the same changed columns again. m_int_id is not
                ' refreshed here.
                m_bol_active = a_bol_active
                m_str_campoIntegracion = a_str_campoIntegracion
                m_str_campoIntegracion_codigo = a_str_campoIntegracion_codigo
                m_str_campoLocal = a_str_campoLocal
                m_str_tablaAuxiliar = a_str_tablaAuxiliar
                m_str_campoEnlace = a_str_campoEnlace
                m_str_valorXDefecto = a_str_valorXDefecto
                m_int_tipoDato = a_int_tipoDato
                m_int_longitud = a_int_longitud
                m_bol_esLlave = a_bol_esLlave
                m_int_orden = a_int_orden
                m_int_id_puntoIntegracion = a_int_id_puntoIntegracion

            Catch ex As Exception
                ' The raw database message is returned without the class prefix that f_strActivar
                ' adds; an empty string means success.
                strResultado = ex.Message
            End Try

            Return strResultado
        End Function

        ''' <summary>
        ''' Sends every a_ column except id and active, with the stored user as both creator and
        ''' modifier, and expects the procedure to return a row holding the new id. uid and eid are
        ''' stored before the call runs, so they keep the new values even if it fails. Because the
        ''' m_ snapshot keeps its old values, a following f_strActualizar on an instance built empty
        ''' sends every field that differs from its default, e.g. a_str_campoLocal "X" against m_
        ''' "".
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dr As SqlDataReader = Nothing

            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_syn_campoIntegracion")
            Dim strResultado As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd, "@p_campoIntegracion", DbType.String, a_str_campoIntegracion)
            m_db.AddInParameter(cmd, "@p_campoIntegracion_codigo", DbType.String, a_str_campoIntegracion_codigo)
            m_db.AddInParameter(cmd, "@p_campoLocal", DbType.String, a_str_campoLocal)
            m_db.AddInParameter(cmd, "@p_tablaAuxiliar", DbType.String, a_str_tablaAuxiliar)
            m_db.AddInParameter(cmd, "@p_campoEnlace", DbType.String, a_str_campoEnlace)
            m_db.AddInParameter(cmd, "@p_valorXDefecto", DbType.String, a_str_valorXDefecto)
            m_db.AddInParameter(cmd, "@p_tipoDato", DbType.Int32, a_int_tipoDato)
            m_db.AddInParameter(cmd, "@p_longitud", DbType.Int32, a_int_longitud)
            m_db.AddInParameter(cmd, "@p_esLlave", DbType.Boolean, a_bol_esLlave)
            m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
            m_db.AddInParameter(cmd, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    dr = m_db.ExecuteReader(cmd, p_trn)
                Else
                    dr = m_db.ExecuteReader(cmd)
                End If

                ' With no row returned, a_int_id keeps its previous value and the fixed message is
                ' returned.
                If dr.Read() Then
                    ' A DBNull id makes CType throw; the Catch returns that message instead.
                    a_int_id = CType(dr("id"), Integer)
                Else
                    strResultado = "No se insertó el registro"
                End If


            Catch ex As Exception
                strResultado = ex.Message
            Finally

                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try

            Return strResultado
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intRegistrosAfectados As Integer
            Dim strResultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_syn_campoIntegracion")
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    intRegistrosAfectados = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    intRegistrosAfectados = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                ' Unlike f_strActualizar, the message is prefixed with the class name and method.
                strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return strResultado
        End Function

        ''''''''''''''''''''''''''''''  SHARED
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String

            Dim intRegistrosAfectados As Integer
            Dim strResultado As String = ""
            ' Each call builds its own Database, so it works without an instance or a loaded row.
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            Dim cmd As DbCommand = db.GetSqlStringCommand("act_syn_campoIntegracion")
            cmd.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try, so a non-numeric id raises an exception to the caller
            ' instead of being returned as a message.
            db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact text "0" gives False; any other value becomes True, e.g. "1" or
            ' "false".
            db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try

                If Not p_trn Is Nothing Then
                    intRegistrosAfectados = db.ExecuteNonQuery(cmd, p_trn)
                Else
                    intRegistrosAfectados = db.ExecuteNonQuery(cmd)
                End If

            Catch ex As Exception
                ' Errors come back as a message prefixed with the method name; an empty string
                ' means success.
                strResultado = " - f_strActivarXID : " + ex.Message
            End Try

            Return strResultado
        End Function


        ' Representa la clase de acceso a datos asociada a la tabla syn_campointegracions
        Public Shared Function f_dttsyn_campoIntegraciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

            Dim dts As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' An empty eid selects the procedure without @p_eid; in VB a Nothing string also
            ' compares equal to "", so Nothing takes this branch too.
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_syn_campoIntegraciones")
            Else
                cmd = db.GetSqlStringCommand("sel_syn_campoIntegraciones_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are sent only when non-empty, so with an empty or
            ' Nothing value the parameter is left out of the call.
            If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

            Try
                dts = db.ExecuteDataSet(cmd)
                ' Only the first result table is renamed and returned; if the procedure returns no
                ' table, Tables(0) throws and the Catch wraps it with the method name.
                dts.Tables(0).TableName = "syn_campoIntegracion"
                Return dts.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_dttsyn_campoIntegraciones : " + ex.Message)
            End Try

        End Function

        ' Representa la clase de acceso a datos asociada a la tabla syn_campoIntegracions
        Public Shared Function f_dttListasyn_campoIntegraciones(ByVal p_str_eid As String) As DataTable

            Dim dts As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' Chooses the procedure the same way as f_dttsyn_campoIntegraciones, but sends no
            ' filter, order or field parameters.
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_syn_campoIntegraciones")
            Else
                cmd = db.GetSqlStringCommand("lis_syn_campoIntegraciones_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            Try
                dts = db.ExecuteDataSet(cmd)
                ' Returns only the first table, renamed to the same name as the filtered listing.
                dts.Tables(0).TableName = "syn_campoIntegracion"
                Return dts.Tables(0)

            Catch ex As Exception
                Throw New Exception(" - f_dttListasyn_campoIntegraciones : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Uses a_int_id, so it needs a loaded or inserted row, and uses m_db as it stands.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts As New DataSet

            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_syn_campoIntegracion_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

            Try
                dts = m_db.ExecuteDataSet(cmd)
                ' The value is taken only when there is exactly one table with exactly one row;
                ' with zero or several rows a_str_puntoIntegracion_aux keeps its previous value.
                If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
                    ' A DBNull puntoIntegracion makes CStr throw, which the Catch rethrows with
                    ' the class and method name.
                    a_str_puntoIntegracion_aux = CStr(dts.Tables(0).Rows(0)("puntoIntegracion"))
                End If

            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub
    End Class

End Namespace
