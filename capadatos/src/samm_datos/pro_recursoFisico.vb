' Loads, inserts, updates, activates and lists pro_recursoFisico records through stored procedures
' called with the Enterprise Library Database class. A caller either builds an empty instance and
' calls f_strInsertar, or loads one by id, edits the public a_ fields and calls f_strActualizar.
' f_strActualizar compares those fields with the private m_ snapshot and sends only the columns
' that changed. The shared methods need no instance and open their own Database. Insert, update
' and activate return database errors as a message, while the load, the lists and the name lookup
' throw an Exception that carries the original message.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient


Namespace capadatos.samm_datos
  <Serializable()>
Public Class pro_recursoFisico
#Region "Atributos"
    ''' <summary>
    ''' Each public a_ field has a private m_ twin holding the value last read or saved. The loading
    ''' constructor fills the m_ twins, and a successful insert or update refreshes them.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_recursoFisico As String = ""
    Public a_str_recursoFisico_codigo As String = ""
    Public a_dbl_costo As Double = 0
    ''' <summary>
    ''' unidadTiempo is kept as text and starts as "0" in both twins, so an instance that was never
    ''' loaded sends it on update only after it changes from "0".
    ''' </summary>
    Public a_str_unidadTiempo As String = "0"
    Public a_bol_esPropio As Boolean = False
    Public a_int_id_equipo As Integer = 0
    Public a_str_equipo_aux As String = ""
    Public a_int_id_catalogo As Integer = 0
    Public a_str_catalogo_aux As String = ""
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_recursoFisico As String = ""
    Private m_str_recursoFisico_codigo As String = ""
    Private m_dbl_costo As Double = 0
    Private m_str_unidadTiempo As String = "0"
    Private m_bol_esPropio As Boolean = False
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    ''' <summary>
    ''' uid and eid have no public twin. They are set only by the loading constructor, when the
    ''' column is not null, or by f_strInsertar, and are read through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Fixed at construction. It is sent as the modifying user on every write, and also as the
    ''' creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' After deserialization m_db is Nothing. The instance methods recreate it when they need
    ''' it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Empty until the loading constructor reads a non-null uid or f_strInsertar is called.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function


#End Region

#Region "Constructores"
    ''' <summary>
    ''' With no load or insert, the m_ snapshot keeps its defaults. A later f_strActualizar then sends only
    ''' the fields that differ from those defaults, so setting costo to 0 or esPropio to False is
    ''' never sent.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No load happens here, so a_int_id stays 0 until f_strInsertar returns the new id.
        ' Update, activate and the name lookup all send a_int_id as @p_id.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        ' GetSqlStringCommand is given a procedure name, and the command type is switched to
        ' StoredProcedure on the next line. Every other method builds its command the same way.
        Dim dbcCommand As DbCommand = m_db.GetSqlStringCommand("reg_pro_recursoFisico")
        dbcCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcCommand, "@p_id", DbType.Int32, p_id)
        Try
            dr = CType(m_db.ExecuteReader(dbcCommand), SqlDataReader)
            ' If no row matches p_id, nothing is read and no error is raised, so the caller gets
            ' an instance with a_int_id 0 and default values.
            If (dr.Read()) Then
                'estos campos de la tabla no pueden ser nulos
                If (dr.Item("id").GetType.ToString() <> "System.DBNull") Then
                    Me.a_int_id = CInt(dr.Item("id"))
                    Me.m_int_id = a_int_id
                End If
                ' uid and eid go only into private fields, so f_strActualizar never sends them.
                If (dr.Item("uid").GetType.ToString() <> "System.DBNull") Then
                    Me.m_str_uid = CStr(dr.Item("uid"))
                End If
                If (dr.Item("eid").GetType.ToString() <> "System.DBNull") Then
                    Me.m_str_eid = CStr(dr.Item("eid"))
                End If
                'campos qu epueden ser nulos
                If (dr.Item("active").GetType.ToString() <> "System.DBNull") Then
                    Me.a_bol_active = CBool(dr.Item("active"))
                    Me.m_bol_active = a_bol_active
                End If
                If (dr.Item("recursoFisico").GetType.ToString() <> "System.DBNull") Then
                    Me.a_str_recursoFisico = CStr(dr.Item("recursoFisico"))
                    Me.m_str_recursoFisico = a_str_recursoFisico
                End If
                If (dr.Item("recursoFisico_codigo").GetType.ToString() <> "System.DBNull") Then
                    Me.a_str_recursoFisico_codigo = CStr(dr.Item("recursoFisico_codigo"))
                    Me.m_str_recursoFisico_codigo = a_str_recursoFisico_codigo
                End If
                If (dr.Item("costo").GetType.ToString() <> "System.DBNull") Then
                    Me.a_dbl_costo = CDbl(dr.Item("costo"))
                    Me.m_dbl_costo = a_dbl_costo
                End If
                If (dr.Item("unidadTiempo").GetType.ToString() <> "System.DBNull") Then
                    Me.a_str_unidadTiempo = CStr(dr.Item("unidadTiempo"))
                    Me.m_str_unidadTiempo = a_str_unidadTiempo
                End If
                If (dr.Item("esPropio").GetType.ToString() <> "System.DBNull") Then
                    Me.a_bol_esPropio = CBool(dr.Item("esPropio"))
                    Me.m_bol_esPropio = a_bol_esPropio
                End If
                If (dr.Item("id_equipo").GetType.ToString() <> "System.DBNull") Then
                    Me.a_int_id_equipo = CInt(dr.Item("id_equipo"))
                    Me.m_int_id_equipo = a_int_id_equipo
                End If
                If (dr.Item("id_catalogo").GetType.ToString() <> "System.DBNull") Then
                    Me.a_int_id_catalogo = CInt(dr.Item("id_catalogo"))
                    Me.m_int_id_catalogo = a_int_id_catalogo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before the wrapped exception is thrown. The IsClosed check
            ' keeps the Finally block from closing it a second time.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            ' Conversion and database errors are rethrown as a plain Exception prefixed with the
            ' type name, so callers see the message text but not the original exception type.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try
    End Sub
#End Region

#Region "Metodos Generador"
  Public Function f_strActualizar(Optional p_trn As DbTransaction=Nothing) As String
        f_strActualizar = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcCommand As DbCommand = m_db.GetSqlStringCommand("upd_pro_recursoFisico")
        dbcCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcCommand, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbcCommand, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_recursoFisico <> m_str_recursoFisico Then
            m_db.AddInParameter(dbcCommand, "@p_recursoFisico", DbType.String, a_str_recursoFisico)
        End If
        If a_str_recursoFisico_codigo <> m_str_recursoFisico_codigo Then
            m_db.AddInParameter(dbcCommand, "@p_recursoFisico_codigo", DbType.String, a_str_recursoFisico_codigo)
        End If
        If a_dbl_costo <> m_dbl_costo Then
            m_db.AddInParameter(dbcCommand, "@p_costo", DbType.Double, a_dbl_costo)
        End If
        If a_str_unidadTiempo <> m_str_unidadTiempo Then
            m_db.AddInParameter(dbcCommand, "@p_unidadTiempo", DbType.String, a_str_unidadTiempo)
        End If
        If a_bol_esPropio <> m_bol_esPropio Then
            m_db.AddInParameter(dbcCommand, "@p_esPropio", DbType.Boolean, a_bol_esPropio)
        End If
        If a_int_id_equipo <> m_int_id_equipo Then
            m_db.AddInParameter(dbcCommand, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        End If
        If a_int_id_catalogo <> m_int_id_catalogo Then
            m_db.AddInParameter(dbcCommand, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If
        m_db.AddInParameter(dbcCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            Dim intResultado As Integer
            ' With a transaction, the command runs on that transaction's connection and the caller
            ' decides commit or rollback. Without one, the command runs on its own.
            If (Not p_trn Is Nothing) Then
                intResultado = m_db.ExecuteNonQuery(dbcCommand, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcCommand)
            End If
            ' The snapshot is refreshed only when the command did not throw, so a failed update
            ' leaves the same differences to be sent on retry. active is copied here because
            ' p_copiarValores does not copy it.
            m_bol_active = a_bol_active
            p_copiarValores()
        Catch ex As Exception
            f_strActualizar = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Failures come back as text rather than exceptions. An empty string means the insert returned
    ''' an id, and then the m_ snapshot is refreshed.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim dbcCommand As DbCommand = m_db.GetSqlStringCommand("ins_pro_recursoFisico")
        Dim strResultado As String = ""
        ' uid and eid are stored before the command runs, so they keep the passed values even when
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcCommand, "@p_eid", DbType.String, m_str_eid)
        ' Unlike the update, every data column is sent whatever its value. a_bol_active is not
        ' sent, and both the creating and the modifying user are the constructor's user id.
        m_db.AddInParameter(dbcCommand, "@p_recursoFisico", DbType.String, a_str_recursoFisico)
        m_db.AddInParameter(dbcCommand, "@p_recursoFisico_codigo", DbType.String, a_str_recursoFisico_codigo)
        m_db.AddInParameter(dbcCommand, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(dbcCommand, "@p_unidadTiempo", DbType.String, a_str_unidadTiempo)
        m_db.AddInParameter(dbcCommand, "@p_esPropio", DbType.Boolean, a_bol_esPropio)
        m_db.AddInParameter(dbcCommand, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(dbcCommand, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        m_db.AddInParameter(dbcCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If (Not p_trn Is Nothing) Then
                dr = CType(m_db.ExecuteReader(dbcCommand, p_trn), SqlDataReader)
            Else
                dr = CType(m_db.ExecuteReader(dbcCommand), SqlDataReader)
            End If
            ' The new id is read from the id column of the first returned row. A null there fails
            ' CInt and comes back as the exception message, with a_int_id unchanged. On success
            ' p_copiarValores makes the snapshot match, so a following update sends no data
            ' columns until fields change.
            If (dr.Read()) Then
                Me.a_int_id = CInt(dr.Item("id"))
                p_copiarValores()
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
        f_strInsertar = strResultado
    End Function

    ''' <summary>
    ''' Copies every public value into its m_ twin except active. After an insert m_bol_active keeps
    ''' its previous value, while an update sets it before calling here.
    ''' </summary>
    Private Sub p_copiarValores()
        m_int_id = a_int_id
        m_str_recursoFisico = a_str_recursoFisico
        m_str_recursoFisico_codigo = a_str_recursoFisico_codigo
        m_dbl_costo = a_dbl_costo
        m_str_unidadTiempo = a_str_unidadTiempo
        m_bol_esPropio = a_bol_esPropio
        m_int_id_equipo = a_int_id_equipo
        m_int_id_catalogo = a_int_id_catalogo
    End Sub

    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        f_strActivar = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcCommand As DbCommand = m_db.GetSqlStringCommand("act_pro_recursoFisico")
        dbcCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            Dim intResultado As Integer
            If (Not p_trn Is Nothing) Then
                intResultado = m_db.ExecuteNonQuery(dbcCommand, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcCommand)
            End If
        Catch ex As Exception
            f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Shared form that takes the id and the flag as text. CInt(p_int_id) runs before the Try, so a
    ''' non-numeric id throws instead of returning a message. Only the string "0" maps to False; any
    ''' other text, such as "false" or "", maps to True. p_trn may be Nothing, and the command then
    ''' runs on its own.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        f_strActivarXID = ""
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcCommand As DbCommand = db.GetSqlStringCommand("act_pro_recursoFisico")
        dbcCommand.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(dbcCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbcCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            Dim intResultado As Integer
            If (Not p_trn Is Nothing) Then
                intResultado = db.ExecuteNonQuery(dbcCommand, p_trn)
            Else
                intResultado = db.ExecuteNonQuery(dbcCommand)
            End If
        Catch ex As Exception
            f_strActivarXID = " - f_strActivarXID : " + ex.Message
        End Try
    End Function


    Public Shared Function f_dttpro_recursoFisicos(ByVal p_str_filtro As String, _
                                            ByVal p_str_orden As String, _
                                            ByVal p_str_campos As String, _
                                            ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim dbcCommand As DbCommand = Nothing
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If (p_str_eid = "") Then
            dbcCommand = db.GetSqlStringCommand("sel_pro_recursoFisicos")
        Else
            dbcCommand = db.GetSqlStringCommand("sel_pro_recursoFisicos_m")
            db.AddInParameter(dbcCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcCommand.CommandType = CommandType.StoredProcedure
        If (p_str_filtro <> "") Then
            db.AddInParameter(dbcCommand, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If (p_str_orden <> "") Then
            db.AddInParameter(dbcCommand, "@p_orden", DbType.String, p_str_orden)
        End If
        If (p_str_campos <> "") Then
            db.AddInParameter(dbcCommand, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ds = db.ExecuteDataSet(dbcCommand)
            ds.Tables(0).TableName = "pro_recursoFisico"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_recursoFisicos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Makes the same eid-based choice between procedures as the filtered query, but sends no
    ''' filter, order or field parameters. The first table is returned under the same name.
    ''' </summary>
    Public Shared Function f_dttListapro_recursoFisicos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcCommand As DbCommand = Nothing
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If (p_str_eid = "") Then
            dbcCommand = db.GetSqlStringCommand("lis_pro_recursoFisicos")
        Else
            dbcCommand = db.GetSqlStringCommand("lis_pro_recursoFisicos_m")
            db.AddInParameter(dbcCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcCommand.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(dbcCommand)
            ds.Tables(0).TableName = "pro_recursoFisico"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_recursoFisicos : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Metodos Generador Complemento"
    ''' <summary>
    ''' Fills the two name fields for the current a_int_id. They change only when the result has
    ''' exactly one table with exactly one row; otherwise they keep their previous values. Before a
    ''' load or insert, a_int_id is 0 and the procedure is queried for id 0.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcCommand As DbCommand = m_db.GetSqlStringCommand("reg_pro_recursoFisico_aux")
        dbcCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcCommand, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(dbcCommand)
            If (ds.Tables.Count = 1) Then
                If (ds.Tables(0).Rows.Count = 1) Then
                    ' A null equipo or catalogo leaves the matching name empty.
                    a_str_equipo_aux = ds.Tables(0).Rows(0).Item("equipo").ToString()
                    a_str_catalogo_aux = ds.Tables(0).Rows(0).Item("catalogo").ToString()
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown as a plain Exception with the type and method name, as in the
            ' loading constructor.
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
