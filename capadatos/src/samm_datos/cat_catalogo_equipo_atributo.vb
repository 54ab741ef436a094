' Maps rows that link an equipment catalog entry to an attribute onto an object, and runs the
' stored procedures that load, insert, update, activate and list those rows. Each public a_ field
' has a private m_ twin. The id constructor fills both from the database, and f_strActualizar then
' sends only the a_ values that now differ from their twins. The batch methods read the current
' links through the listing method, then reuse one instance to activate, update or insert many
' rows. Write methods return the exception message instead of throwing, and the batch methods
' treat any non-empty accumulated text as failure.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI.WebControls
Imports System.Data.Sql
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so the object can be copied or stored by serialization. The database handle is
''' excluded, so a deserialized instance has m_db set to Nothing until a constructor or
''' f_strInsertar assigns it.
''' </summary>
<Serializable()> _
Public Class cat_catalogo_equipo_atributo
    ''' <summary>
    ''' The public a_ fields hold the editable values; callers change them before calling
    ''' f_strInsertar, f_strActualizar or f_strActivar.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_catalogo_equipo_atributo As String = ""
    Public a_dbl_valorMinimo As Double = 0
    Public a_dbl_ValorMaximo As Double = 0
    Public a_bol_bloquearCierreOT As Boolean = False
    Public a_int_id_atributo As Int32 = 0
    Public a_str_atributo_aux As String = ""
    Public a_int_id_catalogo_equipo As Int32 = 0
    Public a_str_catalogo_equipo_aux As String = ""
    Public a_int_orden As Int32 = 0
    ''' <summary>
    ''' The private m_ fields keep the values as read by the id constructor; f_strActualizar
    ''' compares each a_ field with its m_ twin to decide which parameters to send, and nothing
    ''' refreshes them after an update.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_catalogo_equipo_atributo As String = ""
    Private m_dbl_valorMinimo As Double = 0
    Private m_dbl_ValorMaximo As Double = 0
    Private m_bol_bloquearCierreOT As Boolean = False
    Private m_int_id_atributo As Int32 = 0
    Private m_str_atributo_aux As String = ""
    Private m_int_id_catalogo_equipo As Int32 = 0
    Private m_str_catalogo_equipo_aux As String = ""
    Private m_int_orden As Int32 = 0
    ''' <summary>
    ''' Filled from the loaded row or from the arguments of f_strInsertar, and read back through
    ''' f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on update and activation, and as both creator and modifier on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    ''' <summary>
    ''' Created by each constructor; f_strInsertar recreates it when it is Nothing, while the other
    ''' instance methods use it as is.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    ''' <summary>
    ''' Each item of atributo is text of the form "equipmentId,order". For each item, the method
    ''' reactivates and updates that equipment's existing link to p_int_idAtributo, or inserts a new
    ''' link when none exists. It returns the first failure text it collects, or an empty string.
    ''' </summary>
    Public Shared Function f_str_actualizarXcatalogo_equipos(ByVal atributo As ArrayList,
                                                        ByVal p_int_idAtributo As Integer,
                                                        ByVal p_int_usuario As Integer,
                                                        ByVal p_str_eid As String,
                                                        ByVal p_str_uid As String) As String
        Dim resultado As String = ""


        For Each str_item As String In atributo
            If str_item <> "" Then
                ' Every comma-separated part is converted with CInt and joined again, so only
                ' integer text reaches the filter string and a non-numeric part throws here.
                ' Example: the items "5,2" and "7,1" give "5,2,7,1," before the trailing comma is
                ' trimmed.
                resultado = resultado & String.Join(",", Array.ConvertAll(str_item.Split(","c), Function(v As String) CInt(v).ToString())) & ","
            Else
                resultado = resultado & str_item
            End If
        Next
        ' Removes the single trailing comma; when there are no non-empty items the string stays
        ' empty and no query runs.
        If resultado <> "" Then
            resultado = resultado.Remove(resultado.LastIndexOf(","), 1)
        End If

        Dim o_cat_catalogo_equipo_atributo As cat_catalogo_equipo_atributo = Nothing
        ' Starts as an empty table, so when no query is made the matching loop sees no rows and
        ' every item goes to the insert branch.
        Dim dttcatalogo_equipo_atributo As DataTable = New DataTable()
        If resultado <> "" Then
            ' Reads only the id, equipment id and active columns, using a filter such as
            ' "[id_catalogo.equipo] in(5,2,7,1 ) and id_atributo=3".
            dttcatalogo_equipo_atributo = f_dttcat_catalogo_equipo_atributos("[id_catalogo.equipo] in(" & resultado & " ) and id_atributo=" & p_int_idAtributo, "", "id,[id_catalogo.equipo],active", p_str_eid)
        End If

        Dim b As Boolean = False
        ' From here on, resultado holds the accumulated failure text; an empty value means every
        ' call so far succeeded.
        resultado = ""

        For Each str_item As String In atributo
            ' Reset for each item; it records whether the item matched an existing link row.
            b = False
            For Each drfcatalogo_equipo_atributo As DataRow In dttcatalogo_equipo_atributo.Rows
                If str_item <> "" Then

                    ' Compares the item's first part, the equipment id, with the row's equipment
                    ' column, which arrives as Object.
                    If CInt(str_item.Split(","c)(0)) = drfcatalogo_equipo_atributo("id_catalogo.equipo") Then
                        ' Reloads the full row by id so that f_strActualizar compares against the
                        ' stored values. The row is then forced active and its order is taken from
                        ' the item's second part.
                        o_cat_catalogo_equipo_atributo = New cat_catalogo_equipo_atributo(CInt(drfcatalogo_equipo_atributo("id")), p_int_usuario)
                        o_cat_catalogo_equipo_atributo.a_bol_active = True
                        o_cat_catalogo_equipo_atributo.a_int_orden = CInt(str_item.Split(","c)(1))
                        b = True

                        ' Work only proceeds while no failure text exists; once a message has been
                        ' collected, a matched item is skipped.
                        If resultado = "" Then
                            ' Activation runs before the update, and both calls return an empty
                            ' string on success.
                            resultado = resultado & o_cat_catalogo_equipo_atributo.f_strActivar
                            resultado = resultado & o_cat_catalogo_equipo_atributo.f_strActualizar
                        Else
                            Exit For
                        End If
                    End If
                End If
            Next

            ' No existing row matched, so a new link is built with the equipment id and order from
            ' the item; every other field keeps its default.
            If b = False Then
                If str_item <> "" Then
                    o_cat_catalogo_equipo_atributo = New cat_catalogo_equipo_atributo(p_int_usuario)
                    o_cat_catalogo_equipo_atributo.a_int_id_catalogo_equipo = CInt(str_item.Split(","c)(0))
                    o_cat_catalogo_equipo_atributo.a_int_id_atributo = p_int_idAtributo
                    o_cat_catalogo_equipo_atributo.a_int_orden = CInt(str_item.Split(","c)(1))
                    ' After a failure message, an unmatched item ends the outer loop, so no
                    ' further items are processed.
                    If resultado = "" Then
                        resultado = resultado & o_cat_catalogo_equipo_atributo.f_strInsertar(p_str_uid, p_str_eid)
                    Else
                        Exit For
                    End If
                End If
            End If
        Next

        Return resultado

    End Function

    ''' <summary>
    ''' Runs the checklist procedure with the checklist id, user, eid and uid and returns the first
    ''' result table. A failure is rethrown with the method name prefixed to the original message.
    ''' </summary>
    Public Shared Function f_dtt_insertarEquipoAtributo(ByVal p_int_idPruebaCheckList As Integer,
                               ByVal p_int_idUsuario As Integer,
                               ByVal p_str_eid As String,
                               ByVal p_str_uid As String) As DataTable

        Dim ds = New DataSet()
        Dim dbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As DbCommand = dbConexion.GetSqlStringCommand("_insertarEquipoAtributo")
        dbCommand.CommandType = CommandType.StoredProcedure
        dbConexion.AddInParameter(dbCommand, "@p_id_pruebaChecklist", DbType.Int32, p_int_idPruebaCheckList)
        dbConexion.AddInParameter(dbCommand, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
        dbConexion.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        dbConexion.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        Try
            ds = dbConexion.ExecuteDataSet(dbCommand)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_insertarEquipoAtributo : " & ex.Message)
        End Try
    End Function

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
    ''' Creates an unloaded instance for inserts; only the connection and the modifying user are
    ''' set, and every other field keeps its default (id 0, active True).
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads one link by id through the reg_ procedure and copies each non-null column into both
    ''' the a_ field and its m_ twin. If no row comes back, the object keeps its defaults and
    ''' a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtbrConsultaCnx As SqlDataReader = Nothing
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_equipo_atributo")

        dbCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)


        Try
            dtbrConsultaCnx = m_db.ExecuteReader(dbCommand)
            If dtbrConsultaCnx.Read Then

                ' A null column is recognised by its runtime type name, so that field keeps its
                ' default instead of failing during conversion.
                If dtbrConsultaCnx.Item("id").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id = CInt(dtbrConsultaCnx.Item("id"))
                    Me.m_int_id = a_int_id
                End If

                If dtbrConsultaCnx.Item("uid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_uid = CStr(dtbrConsultaCnx.Item("uid"))
                End If

                If dtbrConsultaCnx.Item("eid").GetType().ToString <> "System.DBNull" Then
                    Me.m_str_eid = CStr(dtbrConsultaCnx.Item("eid"))
                End If

                If dtbrConsultaCnx.Item("active").GetType().ToString <> "System.DBNull" Then
                    Me.a_bol_active = CBool(dtbrConsultaCnx.Item("active"))
                    Me.m_bol_active = a_bol_active
                End If

                If dtbrConsultaCnx.Item("catalogo.equipo_atributo").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_catalogo_equipo_atributo = CStr(dtbrConsultaCnx.Item("catalogo.equipo_atributo"))
                    Me.m_str_catalogo_equipo_atributo = a_str_catalogo_equipo_atributo
                End If

                If dtbrConsultaCnx.Item("valorMinimo").GetType().ToString <> "System.DBNull" Then
                    Me.a_dbl_valorMinimo = CDbl(dtbrConsultaCnx.Item("valorMinimo"))
                    Me.m_dbl_valorMinimo = a_dbl_valorMinimo
                End If

                If dtbrConsultaCnx.Item("ValorMaximo").GetType().ToString <> "System.DBNull" Then
                    Me.a_dbl_ValorMaximo = CDbl(dtbrConsultaCnx.Item("ValorMaximo"))
                    Me.m_dbl_ValorMaximo = a_dbl_ValorMaximo
                End If

                If dtbrConsultaCnx.Item("bloquearCierreOT").GetType().ToString <> "System.DBNull" Then
                    Me.a_bol_bloquearCierreOT = CBool(dtbrConsultaCnx.Item("bloquearCierreOT"))
                    Me.m_bol_bloquearCierreOT = a_bol_bloquearCierreOT
                End If

                If dtbrConsultaCnx.Item("id_atributo").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_atributo = CInt(dtbrConsultaCnx.Item("id_atributo"))
                    Me.m_int_id_atributo = a_int_id_atributo
                End If

                If dtbrConsultaCnx.Item("id_catalogo.equipo").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id_catalogo_equipo = CInt(dtbrConsultaCnx.Item("id_catalogo.equipo"))
                    Me.m_int_id_catalogo_equipo = a_int_id_catalogo_equipo
                End If

                If dtbrConsultaCnx.Item("orden").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_orden = CInt(dtbrConsultaCnx.Item("orden"))
                    Me.m_int_orden = a_int_orden
                End If

            End If
        Catch ex As Exception
            ' This block and Finally both check IsClosed, so the reader is closed only once on the
            ' failure path.
            If dtbrConsultaCnx IsNot Nothing Then
                If Not dtbrConsultaCnx.IsClosed() Then
                    dtbrConsultaCnx.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
        Finally
            If Not dtbrConsultaCnx Is Nothing Then
                If Not dtbrConsultaCnx.IsClosed() Then
                    dtbrConsultaCnx.Close()
                End If
            End If
        End Try

    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intValorRetorno As Int32
        Dim strMensajeRetorno As String = ""
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("upd_cat_catalogo_equipo_atributo")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        ' On an object built with the user-only constructor, the m_ fields hold defaults, so any
        ' a_ value that is not the default is sent.
        If Me.a_str_catalogo_equipo_atributo <> Me.m_str_catalogo_equipo_atributo Then
            m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo", DbType.String, Me.a_str_catalogo_equipo_atributo)
        End If
        If Me.a_dbl_valorMinimo <> Me.m_dbl_valorMinimo Then
            m_db.AddInParameter(dbCommand, "@p_valorMinimo", DbType.Double, Me.a_dbl_valorMinimo)
        End If
        If Me.a_dbl_ValorMaximo <> Me.m_dbl_ValorMaximo Then
            m_db.AddInParameter(dbCommand, "@p_ValorMaximo", DbType.Double, Me.a_dbl_ValorMaximo)
        End If
        If Me.a_bol_bloquearCierreOT <> Me.m_bol_bloquearCierreOT Then
            m_db.AddInParameter(dbCommand, "@p_bloquearCierreOT", DbType.Boolean, Me.a_bol_bloquearCierreOT)
        End If
        If Me.a_int_id_atributo <> Me.m_int_id_atributo Then
            m_db.AddInParameter(dbCommand, "@p_id_atributo", DbType.Int32, Me.a_int_id_atributo)
        End If
        If Me.a_int_id_catalogo_equipo <> Me.m_int_id_catalogo_equipo Then
            m_db.AddInParameter(dbCommand, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
        End If
        If Me.a_int_orden <> Me.m_int_orden Then
            m_db.AddInParameter(dbCommand, "@p_orden", DbType.Int32, Me.a_int_orden)
        End If
        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection and is
            ' committed or rolled back with the caller's batch; without one, it runs on its own.
            If p_trn IsNot Nothing Then
                intValorRetorno = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                intValorRetorno = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            ' Failures are returned as text instead of thrown; an empty return means the command
            ' ran without an exception.
            strMensajeRetorno = ex.Message
        End Try
        Return strMensajeRetorno

    End Function
    ''' <summary>
    ''' Inserts a new link from the a_ fields and records uid and eid on the object. On success it
    ''' stores the id returned by the procedure in a_int_id, so later f_strActivar or
    ''' f_strActualizar calls address the inserted row.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String,
                                ByVal p_str_eid As String,
                                  Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' m_db is Nothing after deserialization, so it is recreated before the command is built.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dtrResultado As SqlDataReader = Nothing
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo")
        Dim strResultado As String = ""


        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo", DbType.String, Me.a_str_catalogo_equipo_atributo)
        m_db.AddInParameter(dbCommand, "@p_valorMinimo", DbType.Double, Me.a_dbl_valorMinimo)
        m_db.AddInParameter(dbCommand, "@p_ValorMaximo", DbType.Double, Me.a_dbl_ValorMaximo)
        m_db.AddInParameter(dbCommand, "@p_bloquearCierreOT", DbType.Boolean, Me.a_bol_bloquearCierreOT)
        m_db.AddInParameter(dbCommand, "@p_id_atributo", DbType.Int32, Me.a_int_id_atributo)
        m_db.AddInParameter(dbCommand, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
        m_db.AddInParameter(dbCommand, "@p_orden", DbType.Int32, Me.a_int_orden)
        ' The same user is sent as both creator and modifier.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtrResultado = m_db.ExecuteReader(dbCommand, p_trn)
            Else
                dtrResultado = m_db.ExecuteReader(dbCommand)
            End If
            ' The procedure's first row must carry the new id. When no row comes back, a fixed
            ' message is returned, and callers treat it as failure just like exception text.
            If dtrResultado.Read Then
                Me.a_int_id = CInt(dtrResultado.Item("id"))
            Else
                strResultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            strResultado = ex.Message
        Finally
            If dtrResultado Is Nothing = False Then
                If dtrResultado.IsClosed = False Then
                    dtrResultado.Close()
                End If
            End If
        End Try
        Return strResultado
    End Function
    ''' <summary>
    ''' Sets the active flag of the row identified by a_int_id to a_bol_active. The batch methods
    ''' change those two fields between calls so that one instance serves many rows.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intValorRetorno As Int32
        Dim strMensajeRetorno As String = ""
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("act_cat_catalogo_equipo_atributo")

        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                intValorRetorno = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                intValorRetorno = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            strMensajeRetorno = Me.GetType().Name + " - f_strActivar : " & ex.Message
        End Try
        Return strMensajeRetorno
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and the flag as text. The id is converted with
    ''' CInt outside the Try, so non-numeric text throws instead of being returned as a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
        Dim intValorRetorno As Int32
        Dim strMensajeRetorno As String = ""
        Dim dbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As DbCommand = dbConexion.GetSqlStringCommand("act_cat_catalogo_equipo_atributo")

        dbCommand.CommandType = CommandType.StoredProcedure
        dbConexion.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the text "0" deactivates; any other value, such as "1", "" or "false", activates.
        dbConexion.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        dbConexion.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try

            If p_trn IsNot Nothing Then
                intValorRetorno = dbConexion.ExecuteNonQuery(dbCommand, p_trn)
            Else
                intValorRetorno = dbConexion.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            strMensajeRetorno = " - f_strActivarXID : " & ex.Message
        End Try

        Return strMensajeRetorno

    End Function
    Public Shared Function f_dttcat_catalogo_equipo_atributos(ByVal p_str_filtro As String,
                                ByVal p_str_orden As String,
                                ByVal p_str_campos As String,
                                ByVal p_str_eid As String) As DataTable

        Dim ds = New DataSet()
        Dim dbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As DbCommand
        If p_str_eid = "" Then
            dbCommand = dbConexion.GetSqlStringCommand("sel_cat_catalogo_equipo_atributos")
        Else
            dbCommand = dbConexion.GetSqlStringCommand("sel_cat_catalogo_equipo_atributos_m")
            dbConexion.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        dbCommand.CommandType = CommandType.StoredProcedure

        ' The filter is passed as raw text; callers in this class build it from column names and
        ' integers, for example "[id_atributo]=3".
        If p_str_filtro <> "" Then
            dbConexion.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)

        End If
        If p_str_orden <> "" Then
            dbConexion.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            dbConexion.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ds = dbConexion.ExecuteDataSet(dbCommand)
            ' Renames the returned table so callers can find it by that name.
            ds.Tables(0).TableName = "cat_catalogo.equipo_atributo"
            Return ds.Tables(0)
        Catch ex As Exception

            Throw New Exception("f_dttcat_catalogo.equipo_atributos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the procedure from eid in the same way as the selection method, but takes no filter,
    ''' order or column arguments.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_equipo_atributos(p_str_eid As String) As DataTable

        Dim ds = New DataSet()
        Dim dbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As DbCommand
        If p_str_eid = "" Then
            dbCommand = dbConexion.GetSqlStringCommand("lis_cat_catalogo_equipo_atributos")
        Else
            dbCommand = dbConexion.GetSqlStringCommand("lis_cat_catalogo_equipo_atributos_m")
            dbConexion.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        dbCommand.CommandType = CommandType.StoredProcedure

        Try
            ds = dbConexion.ExecuteDataSet(dbCommand)
            ds.Tables(0).TableName = "cat_catalogo_equipo_atributo"
            Return ds.Tables(0)
        Catch ex As Exception

            Throw New Exception(" - f_dttListacat_catalogo.equipo_atributos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two aux display names for a_int_id. They change only when the procedure returns
    ''' exactly one table with exactly one row; otherwise they keep their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As DataSet = New DataSet()

        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_equipo_atributo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)


        Try
            ds = m_db.ExecuteDataSet(dbCommand)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then

                    ' CStr on a null column throws, and that exception is rethrown below with the
                    ' method name.
                    Me.a_str_atributo_aux = CStr(ds.Tables(0).Rows(0).Item("atributo"))
                    Me.a_str_catalogo_equipo_aux = CStr(ds.Tables(0).Rows(0).Item("catalogo_equipo"))

                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Calls the same ins_..._aux procedure as f_strInsertar_cat_catalogo_equipo_atributo_aux with
    ''' the uid and three text values. It returns either the v_count column of the first row of the
    ''' last result table, as text, or the exception message, so callers tell the two apart by
    ''' content.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_equipo_atributo_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_equipo_atributo_atributo_atributo As String, ByVal p_str_catalogo_equipo_atributo_atributo_atributo_codigo As String, ByVal p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo As String) As String

        Dim ds As DataSet = New DataSet()

        Dim v_str_resultado As String = ""

        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_atributo_atributo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_atributo_atributo_codigo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo_codigo)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo)
        Try
            ds = m_db.ExecuteDataSet(dbCommand)
            ' Reading the last table lets the procedure return other result sets first; an empty
            ' last table raises an exception, whose message becomes the return value.
            v_str_resultado = CStr(ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count"))
            ds.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado

    End Function

    ''' <summary>
    ''' Same procedure, parameters and result handling as
    ''' f_strActualizar_cat_catalogo_equipo_atributo_aux.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_equipo_atributo_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_equipo_atributo_atributo_atributo As String, ByVal p_str_catalogo_equipo_atributo_atributo_atributo_codigo As String, ByVal p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo As String) As String

        Dim ds As DataSet = New DataSet()

        Dim v_str_resultado As String = ""

        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_atributo_atributo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_atributo_atributo_codigo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo_codigo)
        m_db.AddInParameter(dbCommand, "@p_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo)
        Try
            ds = m_db.ExecuteDataSet(dbCommand)
            v_str_resultado = CStr(ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count"))
            ds.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado

    End Function

    ''' <summary>
    ''' Makes the active attribute set of one equipment equal to atributo inside one transaction.
    ''' Every existing link of the equipment is deactivated first; then each requested attribute
    ''' either reactivates its link or gets a new one inserted. Example: existing links to
    ''' attributes 1 and 2 with atributo {2,3}: 1 stays inactive, 2 is reactivated and 3 is
    ''' inserted.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo_equipo(ByVal atributo As Integer(),
                                                     ByVal p_int_idcatalogo_equipo As Integer,
ByVal p_str_eid As String,
ByVal p_str_uid As String) As String

        Dim trn As DbTransaction
        Dim strResultado As String = ""
        ' The connection only carries the transaction; each command joins it by receiving trn.
        Using connection As DbConnection = m_db.CreateConnection()
            connection.Open()
            trn = connection.BeginTransaction()

            Try

                ' The current links are read once, before any change, through the listing method's
                ' own connection outside the transaction. Because of this, an attribute id listed
                ' twice that has no row is inserted twice.
                Dim dttcatalogo_equipo_atributo As DataTable = f_dttcat_catalogo_equipo_atributos("[id_catalogo.equipo]=" & p_int_idcatalogo_equipo, "", "id,[id_atributo],active", p_str_eid)
                ' Setting a_bol_active to False once makes every f_strActivar call in the next
                ' loop a deactivation.
                a_bol_active = False
                For Each drfDta As DataRow In dttcatalogo_equipo_atributo.Rows
                    Me.a_int_id = CInt(drfDta.Item("id"))
                    strResultado += Me.f_strActivar(trn)
                Next


                For Each int_idAtributo As Integer In atributo
                    ' a_bol_active also serves as the found flag: it becomes True only when a row
                    ' for this attribute exists.
                    Me.a_bol_active = False

                    For Each drfDta As DataRow In dttcatalogo_equipo_atributo.Rows
                        If int_idAtributo = drfDta.Item("id_atributo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(drfDta.Item("id"))
                            strResultado += Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next

                    If Me.a_bol_active = False Then
                        ' The insert takes every other a_ field (order, limits, lock flag, text)
                        ' from the instance's current state, and f_strInsertar overwrites a_int_id
                        ' with the new row's id.
                        Me.a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                        Me.a_int_id_atributo = int_idAtributo
                        strResultado += Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next


                ' f_strActivar and f_strInsertar return messages instead of throwing, so any
                ' returned message rolls the transaction back instead of committing it.
                If strResultado <> "" Then
                    trn.Rollback()
                Else
                    trn.Commit()
                End If

            Catch ex As Exception
                ' ex.Message is appended only after Rollback succeeds; if Rollback throws, the
                ' rollback exception's type and message are recorded instead.
                Try
                    trn.Rollback()
                    strResultado += ex.Message
                Catch ex2 As Exception
                    strResultado += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strResultado = strResultado + " - Message: " & ex2.Message

                End Try
            Finally
                ' The Using block still disposes the connection after this explicit close.
                connection.Close()
            End Try

        End Using
        Return strResultado

    End Function

    ''' <summary>
    ''' Counterpart of f_str_actualizarXcatalogo_equipo with the roles swapped. For one attribute,
    ''' all existing links are deactivated, then each listed equipment id is reactivated or
    ''' inserted, in one transaction that commits only when no message was collected.
    ''' </summary>
    Public Function f_str_actualizarXatributo(ByVal catalogo_equipo As Integer(),
                                              ByVal p_int_idatributo As Integer,
                                              ByVal p_str_eid As String,
                                               ByVal p_str_uid As String) As String

        Dim trn As DbTransaction
        Dim strResultado As String = ""
        Using connection As DbConnection = m_db.CreateConnection()
            connection.Open()
            trn = connection.BeginTransaction()

            Try

                ' Lookup by attribute, read before any change and outside the transaction, as in
                ' the equipment-based method.
                Dim dttcatalogo_equipo_atributo As DataTable = f_dttcat_catalogo_equipo_atributos("[id_atributo]=" & p_int_idatributo, "", "id,[id_catalogo.equipo],active", p_str_eid)
                a_bol_active = False
                For Each drfDta As DataRow In dttcatalogo_equipo_atributo.Rows
                    Me.a_int_id = CInt(drfDta.Item("id"))
                    strResultado += Me.f_strActivar(trn)
                Next


                For Each int_idcatalogo_equipo As Integer In catalogo_equipo
                    Me.a_bol_active = False

                    For Each drfDta As DataRow In dttcatalogo_equipo_atributo.Rows
                        ' The row's equipment id, which arrives as Object, is compared with the
                        ' listed integer.
                        If int_idcatalogo_equipo = drfDta.Item("id_catalogo.equipo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(drfDta.Item("id"))
                            strResultado += Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next

                    If Me.a_bol_active = False Then
                        Me.a_int_id_atributo = p_int_idatributo
                        ' New link for an equipment that had none for this attribute; its other a_
                        ' fields come from the instance's current state.
                        Me.a_int_id_catalogo_equipo = int_idcatalogo_equipo
                        strResultado += Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next


                If strResultado <> "" Then
                    trn.Rollback()
                Else
                    trn.Commit()
                End If

            Catch ex As Exception
                Try
                    trn.Rollback()
                    strResultado += ex.Message
                Catch ex2 As Exception
                    strResultado += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strResultado = strResultado + " - Message: " & ex2.Message

                End Try
            Finally
                connection.Close()
            End Try

        End Using
        Return strResultado

    End Function

End Class
End Namespace
