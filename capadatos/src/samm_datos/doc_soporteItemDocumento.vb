' Maps one row of doc_soporteItemDocumento to public fields and saves it through stored procedures
' called via the Enterprise Library Database. The id constructor loads a row and copies each
' non-null column into both a public a_ field and a private m_ field. f_strActualizar then sends
' only the columns whose a_ value differs from that m_ copy, so it relies on the constructor
' having filled the copy. Insert, update and activate report failure as a returned message instead
' of throwing, while the query methods throw a wrapped exception. Shared methods build their own
' Database on each call; instance methods reuse m_db.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so instances can be stored or transferred. The Database handle is excluded and is
''' rebuilt by the instance methods that need it when it is missing.
''' </summary>
<Serializable()>
Public Class doc_soporteItemDocumento

    ''' <summary>
    ''' The public a_ fields are the values callers read and edit. The private m_ fields below hold
    ''' the values as last loaded, and f_strActualizar compares against them.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_soporteItemDocumento As String = ""
    Public a_str_soporteItemDocumento_codigo As String = ""
    Public a_dbl_duracionPlaneada As Double = -1
    Public a_dbl_Valor As Double = 0
    Public a_dbl_Costo As Double = 0
    Public a_int_id_itemDocumento As Int32 = 0
    ''' <summary>
    ''' This field and a_str_usuario_aux are not read from the main row and no save method sends
    ''' them. Only f_str_enlazarAuxiliares fills them.
    ''' </summary>
    Public a_str_itemDocumento_aux As String = ""
    Public a_int_id_usuario As Int32 = 0
    Public a_str_usuario_aux As String = ""
    Public a_dbl_duracionEjecutada As Double = 0
    Public a_dbl_horasOrdinales As Double = 0
    Public a_dbl_horasFestivas As Double = 0
    Public a_dbl_horasNocturnas As Double = 0
    Public a_str_periodo As String = ""

    ''' <summary>
    ''' Only the id constructor writes the m_ values. Insert and update do not refresh them. So two
    ''' f_strActualizar calls on the same instance send the same changed columns again, because the
    ''' snapshot still holds the loaded values.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_soporteItemDocumento As String = ""
    Private m_str_soporteItemDocumento_codigo As String = ""
    Private m_dbl_duracionPlaneada As Double = -1
    Private m_dbl_Valor As Double = 0
    Private m_dbl_Costo As Double = 0
    Private m_int_id_itemDocumento As Int32 = 0
    Private m_str_itemDocumento_aux As String = ""
    Private m_int_id_usuario As Int32 = 0
    Private m_str_usuario_aux As String = ""
    Private m_dbl_duracionEjecutada As Double = 0
    Private m_dbl_horasOrdinales As Double = 0
    Private m_dbl_horasFestivas As Double = 0
    Private m_dbl_horasNocturnas As Double = 0
    Private m_str_periodo As String = ""

    ''' <summary>
    ''' Set from the loaded row or from the f_strInsertar arguments. Callers read them only through
    ''' the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set only by the constructors. It is sent as the modifying user by update and activate, and
    ''' as both creator and modifier by insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0

    'la definimos NonSerialized para que no se serialice
    <NonSerialized()>
    Private m_db As Database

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
    ''' Use this constructor for a new record. Fields keep their defaults until the caller sets
    ''' them, and f_strInsertar then sends them all.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Int32)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_doc_soporteItemDocumento. If no row comes back there is no
    ''' error: every field keeps its default and a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, p_int_idUsuarioModifico As Int32)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim lv_rdr As SqlClient.SqlDataReader = Nothing
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_soporteItemDocumento")
        lv_cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(lv_cmd, "@p_id", DbType.Int32, p_id)
        Try
            lv_rdr = m_db.ExecuteReader(lv_cmd)

            ' Only the first row is read; any further rows are ignored.
            If lv_rdr.Read() Then
                ' A NULL column is detected by its type name and skipped, so both the a_ and m_
                ' fields keep their defaults. A later update therefore treats that column as
                ' unchanged unless the caller edits the a_ field.
                If lv_rdr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    ' The Object from the reader is converted implicitly. A value that cannot
                    ' convert to the field's type throws, and the Catch below reports it.
                    a_int_id = lv_rdr.Item("id")
                    m_int_id = a_int_id
                End If
                If lv_rdr.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = lv_rdr.Item("uid")
                End If
                If lv_rdr.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = lv_rdr.Item("eid")
                End If

                If lv_rdr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = lv_rdr.Item("active")
                    m_bol_active = a_bol_active
                End If
                If lv_rdr.Item("soporteItemDocumento").GetType().ToString() <> "System.DBNull" Then
                    a_str_soporteItemDocumento = lv_rdr.Item("soporteItemDocumento")
                    m_str_soporteItemDocumento = a_str_soporteItemDocumento
                End If
                If lv_rdr.Item("soporteItemDocumento_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_soporteItemDocumento_codigo = lv_rdr.Item("soporteItemDocumento_codigo")
                    m_str_soporteItemDocumento_codigo = a_str_soporteItemDocumento_codigo
                End If
                If lv_rdr.Item("duracionPlaneada").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracionPlaneada = lv_rdr.Item("duracionPlaneada")
                    m_dbl_duracionPlaneada = a_dbl_duracionPlaneada
                End If
                If lv_rdr.Item("Valor").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_Valor = lv_rdr.Item("Valor")
                    m_dbl_Valor = a_dbl_Valor
                End If
                If lv_rdr.Item("Costo").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_Costo = lv_rdr.Item("Costo")
                    m_dbl_Costo = a_dbl_Costo
                End If
                If lv_rdr.Item("id_itemDocumento").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_itemDocumento = lv_rdr.Item("id_itemDocumento")
                    m_int_id_itemDocumento = a_int_id_itemDocumento
                End If
                If lv_rdr.Item("id_usuario").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_usuario = lv_rdr.Item("id_usuario")
                    m_int_id_usuario = a_int_id_usuario
                End If
                If lv_rdr.Item("duracionEjecutada").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracionEjecutada = lv_rdr.Item("duracionEjecutada")
                    m_dbl_duracionEjecutada = a_dbl_duracionEjecutada
                End If
                If lv_rdr.Item("horasOrdinales").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_horasOrdinales = lv_rdr.Item("horasOrdinales")
                    m_dbl_horasOrdinales = a_dbl_horasOrdinales
                End If
                If lv_rdr.Item("horasFestivas").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_horasFestivas = lv_rdr.Item("horasFestivas")
                    m_dbl_horasFestivas = a_dbl_horasFestivas
                End If
                If lv_rdr.Item("horasNocturnas").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_horasNocturnas = lv_rdr.Item("horasNocturnas")
                    m_dbl_horasNocturnas = a_dbl_horasNocturnas
                End If
                If lv_rdr.Item("periodo").GetType().ToString() <> "System.DBNull" Then
                    a_str_periodo = lv_rdr.Item("periodo")
                    m_str_periodo = a_str_periodo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and checked again in Finally. The IsClosed test stops the
            ' second close from running on a reader that is already closed.
            If Not lv_rdr Is Nothing Then
                If Not lv_rdr.IsClosed Then
                    lv_rdr.Close()
                End If
            End If
            ' The error is rethrown with the class name and the original message. Only the message
            ' text is carried into the new exception.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not lv_rdr Is Nothing Then
                If Not lv_rdr.IsClosed Then
                    lv_rdr.Close()
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Updates the row identified by a_int_id. Returns an empty string on success or the exception
    ''' message on failure, so callers must test for a non-empty result. Zero affected rows still
    ''' returns an empty string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lv_int_regsAfec As Int32
        Dim lv_str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_soporteItemDocumento")
        lv_cmd.CommandType = CommandType.StoredProcedure
        ' The id and, at the end, the modifying user are always sent. Every other column is sent
        ' only if changed.
        m_db.AddInParameter(lv_cmd, "@p_id", DbType.Int32, a_int_id)

        ' Each test sends a parameter only when the a_ value differs from its snapshot, so the
        ' procedure receives just the changed columns. Example: Valor loads as 100 and the caller
        ' sets a_dbl_Valor to 150, so @p_Valor = 150 is sent. Costo was not touched, so it is
        ' omitted. After the one-argument constructor the snapshot holds defaults, so only fields
        ' moved away from a default are sent. Doubles are compared exactly.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(lv_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If Not a_str_soporteItemDocumento = m_str_soporteItemDocumento Then
            m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento", DbType.String, a_str_soporteItemDocumento)
        End If
        If Not a_str_soporteItemDocumento_codigo = m_str_soporteItemDocumento_codigo Then
            m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_codigo", DbType.String, a_str_soporteItemDocumento_codigo)
        End If
        If Not a_dbl_duracionPlaneada = m_dbl_duracionPlaneada Then
            m_db.AddInParameter(lv_cmd, "@p_duracionPlaneada", DbType.Double, a_dbl_duracionPlaneada)
        End If
        If Not a_dbl_Valor = m_dbl_Valor Then
            m_db.AddInParameter(lv_cmd, "@p_Valor", DbType.Double, a_dbl_Valor)
        End If
        If Not a_dbl_Costo = m_dbl_Costo Then
            m_db.AddInParameter(lv_cmd, "@p_Costo", DbType.Double, a_dbl_Costo)
        End If
        If Not a_int_id_itemDocumento = m_int_id_itemDocumento Then
            m_db.AddInParameter(lv_cmd, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        End If
        If Not a_int_id_usuario = m_int_id_usuario Then
            m_db.AddInParameter(lv_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        End If
        If Not a_dbl_duracionEjecutada = m_dbl_duracionEjecutada Then
            m_db.AddInParameter(lv_cmd, "@p_duracionEjecutada", DbType.Double, a_dbl_duracionEjecutada)
        End If
        If Not a_dbl_horasOrdinales = m_dbl_horasOrdinales Then
            m_db.AddInParameter(lv_cmd, "@p_horasOrdinales", DbType.Double, a_dbl_horasOrdinales)
        End If
        If Not a_dbl_horasFestivas = m_dbl_horasFestivas Then
            m_db.AddInParameter(lv_cmd, "@p_horasFestivas", DbType.Double, a_dbl_horasFestivas)
        End If
        If Not a_dbl_horasNocturnas = m_dbl_horasNocturnas Then
            m_db.AddInParameter(lv_cmd, "@p_horasNocturnas", DbType.Double, a_dbl_horasNocturnas)
        End If
        If Not a_str_periodo = m_str_periodo Then
            m_db.AddInParameter(lv_cmd, "@p_periodo", DbType.String, a_str_periodo)
        End If
        m_db.AddInParameter(lv_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs inside it, and the caller controls commit or
            ' rollback. Without one it runs on its own connection.
            If Not p_trn Is Nothing Then
                lv_int_regsAfec = m_db.ExecuteNonQuery(lv_cmd, p_trn)
            Else
                lv_int_regsAfec = m_db.ExecuteNonQuery(lv_cmd)
            End If
        Catch ex As Exception
            lv_str_resultado = ex.Message
        End Try
        Return lv_str_resultado
    End Function
    ''' <summary>
    ''' Insert sends every field, whatever the snapshot holds. Returns an empty string on success, a
    ''' fixed message if the procedure returns no row, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' m_db is marked NonSerialized, so it is Nothing after deserialization. It is rebuilt here
        ' before use, as in f_strActualizar, f_strActivar and f_dtt_programaciones.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim lv_rdr As SqlClient.SqlDataReader = Nothing
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_soporteItemDocumento")
        Dim lv_str_resultado As String = ""

        ' uid and eid are stored on the instance before the call, so they remain set even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid


        lv_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lv_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lv_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento", DbType.String, a_str_soporteItemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_codigo", DbType.String, a_str_soporteItemDocumento_codigo)
        m_db.AddInParameter(lv_cmd, "@p_duracionPlaneada", DbType.Double, a_dbl_duracionPlaneada)
        m_db.AddInParameter(lv_cmd, "@p_Valor", DbType.Double, a_dbl_Valor)
        m_db.AddInParameter(lv_cmd, "@p_Costo", DbType.Double, a_dbl_Costo)
        m_db.AddInParameter(lv_cmd, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        m_db.AddInParameter(lv_cmd, "@p_duracionEjecutada", DbType.Double, a_dbl_duracionEjecutada)
        m_db.AddInParameter(lv_cmd, "@p_horasOrdinales", DbType.Double, a_dbl_horasOrdinales)
        m_db.AddInParameter(lv_cmd, "@p_horasFestivas", DbType.Double, a_dbl_horasFestivas)
        m_db.AddInParameter(lv_cmd, "@p_horasNocturnas", DbType.Double, a_dbl_horasNocturnas)
        m_db.AddInParameter(lv_cmd, "@p_periodo", DbType.String, a_str_periodo)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(lv_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lv_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                ' A reader is used instead of ExecuteNonQuery because the procedure returns the
                ' new id as a result row.
                lv_rdr = m_db.ExecuteReader(lv_cmd, p_trn)
            Else
                lv_rdr = m_db.ExecuteReader(lv_cmd)
            End If
            ' If no row comes back, a_int_id keeps its previous value, which is 0 for an object
            ' from the one-argument constructor.
            If lv_rdr.Read Then
                ' Only the id is taken from the result. The m_ snapshot is not updated, so a later
                ' f_strActualizar still compares against the values from construction.
                a_int_id = lv_rdr("id")
            Else
                lv_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            lv_str_resultado = ex.Message
        Finally
            If Not lv_rdr Is Nothing Then
                If Not lv_rdr.IsClosed Then
                    lv_rdr.Close()
                End If
            End If
        End Try
        Return lv_str_resultado
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active for a_int_id, whatever the snapshot holds. On failure the
    ''' returned message is prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lv_int_regsAfec As Int32
        Dim lv_str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_soporteItemDocumento")
        lv_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lv_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(lv_cmd, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(lv_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                lv_int_regsAfec = m_db.ExecuteNonQuery(lv_cmd, p_trn)
            Else
                lv_int_regsAfec = m_db.ExecuteNonQuery(lv_cmd)
            End If
        Catch ex As Exception

            lv_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return lv_str_resultado
    End Function



    ''' <summary>
    ''' A shared form that takes id and active as strings. CInt runs before the Try, so a
    ''' non-numeric id throws to the caller instead of returning a message. Only "0" gives False;
    ''' any other text, including "" or "false", gives True.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
        Dim lv_int_regsAfec As Int32
        Dim lv_str_resultado As String = ""
        ' Builds a new Database for this call. The transaction argument is required but may be
        ' Nothing, in which case the command runs on its own.
        Dim lv_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim lv_cmd As DbCommand = lv_db.GetSqlStringCommand("act_doc_soporteItemDocumento")
        lv_cmd.CommandType = CommandType.StoredProcedure
        lv_db.AddInParameter(lv_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        lv_db.AddInParameter(lv_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        lv_db.AddInParameter(lv_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                lv_int_regsAfec = lv_db.ExecuteNonQuery(lv_cmd, p_trn)
            Else
                lv_int_regsAfec = lv_db.ExecuteNonQuery(lv_cmd)
            End If
        Catch ex As Exception

            lv_str_resultado = " - f_strActivarXID : " & ex.Message
        End Try
        Return lv_str_resultado
    End Function


    Public Shared Function f_dttdoc_soporteItemDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim lv_dts_resultado As New DataSet
        Dim lv_cmd As DbCommand
        Dim lv_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            lv_cmd = lv_db.GetSqlStringCommand("sel_doc_soporteItemDocumentos")
        Else
            lv_cmd = lv_db.GetSqlStringCommand("sel_doc_soporteItemDocumentos_m")
            lv_db.AddInParameter(lv_cmd, "@p_eid", DbType.String, p_str_eid)
        End If


        lv_cmd.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are added only when non-empty. Leaving a parameter out lets
        ' the procedure use its own default.
        If p_str_filtro <> "" Then
            lv_db.AddInParameter(lv_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            lv_db.AddInParameter(lv_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            lv_db.AddInParameter(lv_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            lv_dts_resultado = lv_db.ExecuteDataSet(lv_cmd)
            ' The first table is renamed to the class name, so callers always see a fixed table
            ' name whatever the procedure returns.
            lv_dts_resultado.Tables(0).TableName = "doc_soporteItemDocumento"
            Return lv_dts_resultado.Tables(0)
        Catch ex As Exception
            ' Unlike the save methods, query errors are thrown, with the method name prepended to
            ' the message.
            Throw New Exception("f_dttdoc_soporteItemDocumentos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A list query with no filter parameters. The empty-eid choice between the lis_ and _m
    ''' procedures works as in f_dttdoc_soporteItemDocumentos.
    ''' </summary>
    Public Shared Function f_dttListadoc_soporteItemDocumentos(ByVal p_str_eid As String) As DataTable

        Dim lv_dts_resultado As New DataSet
        Dim lv_cmd As DbCommand
        Dim lv_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            lv_cmd = lv_db.GetSqlStringCommand("lis_doc_soporteItemDocumentos")
        Else
            lv_cmd = lv_db.GetSqlStringCommand("lis_doc_soporteItemDocumentos_m")
            lv_db.AddInParameter(lv_cmd, "@p_eid", DbType.String, p_str_eid)
        End If


        lv_cmd.CommandType = CommandType.StoredProcedure
        Try
            lv_dts_resultado = lv_db.ExecuteDataSet(lv_cmd)
            lv_dts_resultado.Tables(0).TableName = "doc_soporteItemDocumento"
            Return lv_dts_resultado.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_soporteItemDocumentos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the two _aux name fields for a_int_id. m_db is used without being rebuilt, so it must
    ''' already be set. It is Nothing after deserialization until a method that rebuilds it has run.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim lv_dts_resultado As New DataSet
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_soporteItemDocumento_aux")
        lv_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lv_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            lv_dts_resultado = m_db.ExecuteDataSet(lv_cmd)

            ' The fields change only when exactly one table with exactly one row comes back;
            ' otherwise they keep their values. A NULL in either column cannot convert to String,
            ' and the error is rethrown wrapped.
            If lv_dts_resultado.Tables.Count = 1 Then
                If lv_dts_resultado.Tables(0).Rows.Count = 1 Then
                    a_str_itemDocumento_aux = lv_dts_resultado.Tables(0).Rows(0).Item("itemDocumento")
                    a_str_usuario_aux = lv_dts_resultado.Tables(0).Rows(0).Item("usuario")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the programaciones rows tied to this record's a_int_id. An empty eid selects the
    ''' plain procedure and a non-empty one selects the _m variant. The table is renamed to the same
    ''' name used by the other queries.
    ''' </summary>
    Public Function f_dtt_programaciones(ByVal p_str_eid As String) As DataTable
        Dim lv_dts_resultado As New DataSet
        Dim lv_cmd As DbCommand

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            lv_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXsoporteItemDocumento")
        Else
            lv_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXsoporteItemDocumento_m")
            m_db.AddInParameter(lv_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        lv_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lv_cmd, "@p_id_soporteItemDocumento", DbType.Int32, a_int_id)
        Try
            lv_dts_resultado = m_db.ExecuteDataSet(lv_cmd)
            lv_dts_resultado.Tables(0).TableName = "doc_soporteItemDocumento"
            Return lv_dts_resultado.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttprogramacion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sends the seven strings to ins_doc_soporteItemDocumento_aux. That is the same procedure,
    ''' with the same parameters, as f_strInsertar_doc_soporteItemDocumento_aux. Returns v_count as
    ''' text, or an exception message, so callers can tell the two apart only by content. Requires
    ''' m_db to be set.
    ''' </summary>
    Public Function f_strActualizar_doc_soporteItemDocumento_aux(ByVal p_str_uid As String, ByVal p_str_soporteItemDocumento As String, ByVal p_str_soporteItemDocumento_codigo As String, ByVal p_str_soporteItemDocumento_itemDocumento_itemDocumento As String, ByVal p_str_soporteItemDocumento_itemDocumento_itemDocumento_codigo As String, ByVal p_str_soporteItemDocumento_usuario_usuario As String, ByVal p_str_soporteItemDocumento_usuario_usuario_codigo As String) As String

        Dim lv_dts_resultado As New DataSet
        Dim lv_str_resultado As String = ""
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_soporteItemDocumento_aux")
        lv_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lv_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento", DbType.String, p_str_soporteItemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_codigo", DbType.String, p_str_soporteItemDocumento_codigo)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_itemDocumento_itemDocumento", DbType.String, p_str_soporteItemDocumento_itemDocumento_itemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_itemDocumento_itemDocumento_codigo", DbType.String, p_str_soporteItemDocumento_itemDocumento_itemDocumento_codigo)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_usuario_usuario", DbType.String, p_str_soporteItemDocumento_usuario_usuario)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_usuario_usuario_codigo", DbType.String, p_str_soporteItemDocumento_usuario_usuario_codigo)

        Try
            lv_dts_resultado = m_db.ExecuteDataSet(lv_cmd)
            ' Reads the last table, so the procedure may return earlier result sets first. If that
            ' table has no rows, Rows(0) throws and the message is returned. Dispose runs only on
            ' the success path.
            lv_str_resultado = lv_dts_resultado.Tables(lv_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count")
            lv_dts_resultado.Dispose()
        Catch ex As Exception
            lv_str_resultado = ex.Message
        End Try
        Return lv_str_resultado
    End Function
    ''' <summary>
    ''' Identical to f_strActualizar_doc_soporteItemDocumento_aux: the same procedure and
    ''' parameters, and v_count or an error message as the result. It also requires m_db to be set.
    ''' </summary>
    Public Function f_strInsertar_doc_soporteItemDocumento_aux(ByVal p_str_uid As String, ByVal p_str_soporteItemDocumento As String, ByVal p_str_soporteItemDocumento_codigo As String, ByVal p_str_soporteItemDocumento_itemDocumento_itemDocumento As String, ByVal p_str_soporteItemDocumento_itemDocumento_itemDocumento_codigo As String, ByVal p_str_soporteItemDocumento_usuario_usuario As String, ByVal p_str_soporteItemDocumento_usuario_usuario_codigo As String) As String

        Dim lv_dts_resultado As New DataSet
        Dim lv_str_resultado As String = ""
        Dim lv_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_soporteItemDocumento_aux")
        lv_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lv_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento", DbType.String, p_str_soporteItemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_codigo", DbType.String, p_str_soporteItemDocumento_codigo)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_itemDocumento_itemDocumento", DbType.String, p_str_soporteItemDocumento_itemDocumento_itemDocumento)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_itemDocumento_itemDocumento_codigo", DbType.String, p_str_soporteItemDocumento_itemDocumento_itemDocumento_codigo)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_usuario_usuario", DbType.String, p_str_soporteItemDocumento_usuario_usuario)
        m_db.AddInParameter(lv_cmd, "@p_soporteItemDocumento_usuario_usuario_codigo", DbType.String, p_str_soporteItemDocumento_usuario_usuario_codigo)

        Try
            lv_dts_resultado = m_db.ExecuteDataSet(lv_cmd)
            ' v_count is taken from the first row of the last result table and converted to a
            ' string. An empty table makes Rows(0) fail, and the message is returned instead.
            lv_str_resultado = lv_dts_resultado.Tables(lv_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count")
            lv_dts_resultado.Dispose()
        Catch ex As Exception
            lv_str_resultado = ex.Message
        End Try
        Return lv_str_resultado
    End Function

End Class
End Namespace
