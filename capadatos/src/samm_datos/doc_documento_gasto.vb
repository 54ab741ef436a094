' Loads, creates, updates, activates and lists expense documents through SQL Server stored
' procedures, using an Enterprise Library Database object and extending doc_documento with
' expense-specific fields. Each expense field exists twice: a public a_ value that callers edit,
' and a private m_ value holding what was last loaded. The loading constructor fills both, and
' f_strActualizar sends only the expense fields whose a_ and m_ values differ. Constructors and
' query functions throw wrapped exceptions. The write methods instead return an empty string on
' success or an error message on failure, and run inside a caller's transaction when one is
' passed.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' The class is serializable, but the m_db connection object is excluded from serialization.
    ''' Instance methods that reach the database after deserialization depend on the lazy
    ''' re-creation described on that field.
    ''' </summary>
    <Serializable()> _
    Public Class doc_documento_gasto
        Inherits doc_documento

#Region "Atributos"
        ''' <summary>
        ''' Public, caller-editable values for the expense fields. They keep these defaults (empty
        ''' text, 0, False, 1900-01-01) when no row is loaded or a column comes back as DBNull.
        ''' </summary>
        Public a_str_documento_gasto As String = ""
        ''' <summary>
        ''' A DateTime cannot be null, so 1900-01-01 midnight is the value held when no date has
        ''' been read.
        ''' </summary>
        Public a_dat_fecha_ff As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
        Public a_int_dias As Integer = 0
        Public a_str_concepto As String = ""
        Public a_bol_consignado As Boolean = False
        Public a_int_id_usuario_solicitante As Integer = 0
        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares, from a separate procedure. It is never sent by
        ''' the insert or update calls.
        ''' </summary>
        Public a_str_usuario_solicitante_aux As String = ""

        ''' <summary>
        ''' Snapshot of the a_ fields as they were loaded. Only the loading constructor writes
        ''' these, so after a successful f_strActualizar they still hold the old values, and a
        ''' repeat call sends the same differences again.
        ''' </summary>
        Private m_str_documento_gasto As String = ""
        Private m_dat_fecha_ff As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
        Private m_int_dias As Integer = 0
        Private m_str_concepto As String = ""
        Private m_bol_consignado As Boolean = False
        Private m_int_id_usuario_solicitante As Integer = 0
        Private m_str_usuario_solicitante_aux As String = ""


        ''' <summary>
        ''' Set by the loading constructor from the row, or by f_strInsertar from its arguments.
        ''' Callers can read them only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id written as the modifier by the update and activate calls, and as both creator
        ''' and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' This field is not serialized, so a deserialized copy holds Nothing here until it is
        ''' reassigned. f_strInsertar, f_strActualizar, f_strActivar and the two detail queries
        ''' reassign it when it is Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ''' <summary>
        ''' Read-only accessors for values the class sets internally.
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
        ''' Builds an unsaved document without touching the database. Only the base constructor and
        ''' the acting user id run here.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            MyBase.New(p_int_idUsuarioModifico)

            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one expense document by id through reg_doc_documento_gasto. In VB, field
        ''' initializers run right after MyBase.New, so m_db already exists when the command is
        ''' built below.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            MyBase.New(p_id, p_int_idUsuarioModifico)

            Dim l_drd_resultado As SqlDataReader = Nothing
            Dim l_dbc_comando As DbCommand

            ' GetSqlStringCommand receives the procedure name as text. Switching CommandType to
            ' StoredProcedure on the next line makes it run as a procedure call rather than as raw
            ' SQL.
            l_dbc_comando = m_db.GetSqlStringCommand("reg_doc_documento_gasto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)
            Try
                l_drd_resultado = m_db.ExecuteReader(l_dbc_comando)
                ' Only the first row is read. If the procedure returns no row, every field keeps
                ' its default and no error is raised.
                If l_drd_resultado.Read Then
                    ' A null column arrives as DBNull, and assigning it directly would fail the
                    ' conversion. Checking the runtime type name skips such columns, so the field
                    ' keeps its default.
                    If Not l_drd_resultado.Item("id").GetType.ToString = "System.DBNull" Then
                        Me.a_int_id = l_drd_resultado.Item("id")
                        ' The value is copied into both a_ and m_. A freshly loaded object
                        ' therefore has no pending changes for f_strActualizar.
                        Me.m_int_id = Me.a_int_id
                    End If
                    If Not l_drd_resultado.Item("uid").GetType.ToString = "System.DBNull" Then
                        Me.m_str_uid = l_drd_resultado.Item("uid")
                    End If
                    If Not l_drd_resultado.Item("eid").GetType.ToString = "System.DBNull" Then
                        Me.m_str_eid = l_drd_resultado.Item("eid")
                    End If
                    If Not l_drd_resultado.Item("active").GetType.ToString = "System.DBNull" Then
                        Me.a_bol_active = l_drd_resultado.Item("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If

                    ' The reader key must match the column name the procedure returns, including
                    ' the dot. The parameter name used on write is @p_documento_gasto.
                    If Not l_drd_resultado.Item("documento.gasto").GetType.ToString = "System.DBNull" Then
                        Me.a_str_documento_gasto = l_drd_resultado.Item("documento.gasto")
                        Me.m_str_documento_gasto = Me.a_str_documento_gasto
                    End If
                    If Not l_drd_resultado.Item("fecha_ff").GetType.ToString = "System.DBNull" Then
                        Me.a_dat_fecha_ff = l_drd_resultado.Item("fecha_ff")
                        Me.m_dat_fecha_ff = Me.a_dat_fecha_ff
                    End If
                    If Not l_drd_resultado.Item("dias").GetType.ToString = "System.DBNull" Then
                        Me.a_int_dias = l_drd_resultado.Item("dias")
                        Me.m_int_dias = Me.a_int_dias
                    End If
                    If Not l_drd_resultado.Item("concepto").GetType.ToString = "System.DBNull" Then
                        Me.a_str_concepto = l_drd_resultado.Item("concepto")
                        Me.m_str_concepto = Me.a_str_concepto
                    End If
                    If Not l_drd_resultado.Item("consignado").GetType.ToString = "System.DBNull" Then
                        Me.a_bol_consignado = l_drd_resultado.Item("consignado")
                        Me.m_bol_consignado = Me.a_bol_consignado
                    End If
                    If Not l_drd_resultado.Item("id_usuario_solicitante").GetType.ToString = "System.DBNull" Then
                        Me.a_int_id_usuario_solicitante = l_drd_resultado.Item("id_usuario_solicitante")
                        Me.m_int_id_usuario_solicitante = Me.a_int_id_usuario_solicitante
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the wrapped exception is thrown. The IsClosed check
                ' in Finally then prevents a second Close on the same reader.
                If Not l_drd_resultado Is Nothing Then
                    If Not l_drd_resultado.IsClosed Then l_drd_resultado.Close()
                End If
                ' The message is prefixed with the runtime class name and "- New". Only the
                ' original message text is carried into the new exception.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not l_drd_resultado Is Nothing Then
                    If Not l_drd_resultado.IsClosed Then l_drd_resultado.Close()
                End If
            End Try
        End Sub
#End Region

#Region "Metodos Generados"
        ''' <summary>
        ''' Saves the current values under a_int_id through upd_doc_documento_gasto. Returns "" when
        ''' the call completes, even if it matched no row, or the exception message otherwise.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim Rows_Affected As Integer
            Dim l_str_resultado As String = ""
            Dim l_dbc_comando As DbCommand
            ' Re-creates the connection when deserialization left m_db as Nothing.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            l_dbc_comando = m_db.GetSqlStringCommand("upd_doc_documento_gasto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' Expense fields are sent only when they changed since loading. For example, if only
            ' a_int_dias went from 3 to 5, the command carries @p_id, @p_dias, the modifier and
            ' every inherited-document parameter, but no @p_active or @p_concepto.
            If Not Me.a_bol_active = Me.m_bol_active Then m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            ' The VB string <> operator treats Nothing and "" as equal. Setting
            ' a_str_documento_gasto to Nothing on a row loaded with an empty value therefore sends
            ' nothing.
            If Me.a_str_documento_gasto <> Me.m_str_documento_gasto Then m_db.AddInParameter(l_dbc_comando, "@p_documento_gasto", DbType.String, Me.a_str_documento_gasto)
            If Me.a_dat_fecha_ff <> Me.m_dat_fecha_ff Then m_db.AddInParameter(l_dbc_comando, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
            If Not Me.a_int_dias = Me.m_int_dias Then m_db.AddInParameter(l_dbc_comando, "@p_dias", DbType.Int32, Me.a_int_dias)
            If Me.a_str_concepto <> Me.m_str_concepto Then m_db.AddInParameter(l_dbc_comando, "@p_concepto", DbType.String, Me.a_str_concepto)
            If Not Me.a_bol_consignado = Me.m_bol_consignado Then m_db.AddInParameter(l_dbc_comando, "@p_consignado", DbType.Boolean, Me.a_bol_consignado)
            If Not Me.a_int_id_usuario_solicitante = Me.m_int_id_usuario_solicitante Then m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_solicitante", DbType.Int32, Me.a_int_id_usuario_solicitante)
            ' The modifier id is always sent, whether or not any field changed.
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            ' The inherited document fields below are sent on every update with their current a_
            ' values, without any comparison against loaded values.
            m_db.AddInParameter(l_dbc_comando, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            m_db.AddInParameter(l_dbc_comando, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            m_db.AddInParameter(l_dbc_comando, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            m_db.AddInParameter(l_dbc_comando, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            m_db.AddInParameter(l_dbc_comando, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            m_db.AddInParameter(l_dbc_comando, "@p_iva", DbType.Double, Me.a_dbl_iva)
            m_db.AddInParameter(l_dbc_comando, "@p_total", DbType.Double, Me.a_dbl_total)
            m_db.AddInParameter(l_dbc_comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(l_dbc_comando, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            m_db.AddInParameter(l_dbc_comando, "@p_trm", DbType.Double, Me.a_dbl_trm)
            m_db.AddInParameter(l_dbc_comando, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            m_db.AddInParameter(l_dbc_comando, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            m_db.AddInParameter(l_dbc_comando, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            m_db.AddInParameter(l_dbc_comando, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            m_db.AddInParameter(l_dbc_comando, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)

            Try
                ' With a transaction, the update joins the caller's unit of work, and committing
                ' or rolling back is left to the caller. Without one, the library runs it on its
                ' own connection.
                If Not p_trn Is Nothing Then
                    Rows_Affected = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
                Else
                    Rows_Affected = m_db.ExecuteNonQuery(l_dbc_comando)
                End If
            Catch ex As Exception
                ' Unlike f_strActivar, the returned message carries no class or method prefix.
                l_str_resultado = ex.Message
            End Try
            Return l_str_resultado
        End Function

        ''' <summary>
        ''' Inserts a new expense document through ins_doc_documento_gasto, sending every expense
        ''' and inherited value regardless of the m_ snapshot. The result string comes from the
        ''' inherited f_str_crearDocumento, which receives the built command and the optional
        ''' transaction.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim l_drd_resultado As SqlDataReader = Nothing
            Dim l_dbc_comando As DbCommand
            l_dbc_comando = m_db.GetSqlStringCommand("ins_doc_documento_gasto")
            Dim l_str_resultado As String = ""
            ' The uid and eid are stored on the object before the parameters are built, because
            ' the parameters read them from these fields. The object also keeps them after the
            ' call.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, Me.m_str_eid)
            m_db.AddInParameter(l_dbc_comando, "@p_documento_gasto", DbType.String, Me.a_str_documento_gasto)
            m_db.AddInParameter(l_dbc_comando, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
            m_db.AddInParameter(l_dbc_comando, "@p_dias", DbType.Int32, Me.a_int_dias)
            m_db.AddInParameter(l_dbc_comando, "@p_concepto", DbType.String, Me.a_str_concepto)
            m_db.AddInParameter(l_dbc_comando, "@p_consignado", DbType.Boolean, Me.a_bol_consignado)

            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_solicitante", DbType.Int32, Me.a_int_id_usuario_solicitante)

            m_db.AddInParameter(l_dbc_comando, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            m_db.AddInParameter(l_dbc_comando, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            m_db.AddInParameter(l_dbc_comando, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            m_db.AddInParameter(l_dbc_comando, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            m_db.AddInParameter(l_dbc_comando, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            m_db.AddInParameter(l_dbc_comando, "@p_iva", DbType.Double, Me.a_dbl_iva)
            m_db.AddInParameter(l_dbc_comando, "@p_total", DbType.Double, Me.a_dbl_total)
            m_db.AddInParameter(l_dbc_comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(l_dbc_comando, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            m_db.AddInParameter(l_dbc_comando, "@p_trm", DbType.Double, Me.a_dbl_trm)
            m_db.AddInParameter(l_dbc_comando, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            m_db.AddInParameter(l_dbc_comando, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            m_db.AddInParameter(l_dbc_comando, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            m_db.AddInParameter(l_dbc_comando, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            m_db.AddInParameter(l_dbc_comando, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            m_db.AddInParameter(l_dbc_comando, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(l_dbc_comando, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            m_db.AddInParameter(l_dbc_comando, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)

            ' The same acting user is recorded as both creator and modifier of the new row.
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Return f_str_crearDocumento(l_dbc_comando, p_trn)
        End Function

        ''' <summary>
        ''' Sets the active flag of this document through act_doc_documento_gasto. The flag is
        ''' always sent, whether or not it differs from the loaded value. Returns "" on success or a
        ''' message prefixed with the class and method name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim Rows_Affected As Integer
            Dim l_str_resultado As New String("")
            Dim l_dbc_comando As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            l_dbc_comando = m_db.GetSqlStringCommand("act_doc_documento_gasto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    Rows_Affected = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
                Else
                    Rows_Affected = m_db.ExecuteNonQuery(l_dbc_comando)
                End If
            Catch ex As Exception
                l_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return l_str_resultado
        End Function

        ''' <summary>
        ''' Shared variant of f_strActivar for callers that hold only an id and a flag as strings,
        ''' typically from a grid or request. It builds its own Database object for each call.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim Rows_Affected As Integer
            Dim l_str_resultado As New String("")
            Dim l_dbc_comando As DbCommand
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            l_dbc_comando = l_db.GetSqlStringCommand("act_doc_documento_gasto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try. A non-numeric id such as "abc" throws to the caller
            ' instead of being returned as a message.
            l_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. "1", "false" and "" all produce True.
            l_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    Rows_Affected = l_db.ExecuteNonQuery(l_dbc_comando, p_trn)
                Else
                    Rows_Affected = l_db.ExecuteNonQuery(l_dbc_comando)
                End If
            Catch ex As Exception
                ' The returned text carries the method name but no class name, because a Shared
                ' method has no instance to ask for its type.
                l_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return l_str_resultado
        End Function

        Public Shared Function f_dttdoc_documento_gastos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim l_dts_resultado As New DataSet
            Dim l_dbc_comando As DbCommand
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbc_comando = l_db.GetSqlStringCommand("sel_doc_documento_gastos")
            Else
                l_dbc_comando = l_db.GetSqlStringCommand("sel_doc_documento_gastos_m")
                l_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            ' Filter, order and field-list parameters are attached only when non-empty, so an
            ' empty argument is not passed to the procedure at all.
            If p_str_filtro <> "" Then l_db.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_db.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                ' Tables(0) is read inside the Try. A procedure that returns no result set
                ' therefore surfaces as the wrapped exception.
                l_dts_resultado = l_db.ExecuteDataSet(l_dbc_comando)
                ' The table is named with a dot here, while the list and detail functions use an
                ' underscore. Code that looks the table up by name must use the matching form.
                l_dts_resultado.Tables(0).TableName = "doc_documento.gasto"
                Return l_dts_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_documento.gastos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the short listing of expense documents, using the same eid rule as
        ''' f_dttdoc_documento_gastos but without filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListadoc_documento_gastos(ByVal p_str_eid As String) As DataTable
            Dim l_dts_resultado As New DataSet
            Dim l_dbc_comando As DbCommand
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbc_comando = l_db.GetSqlStringCommand("lis_doc_documento_gastos")

            Else
                l_dbc_comando = l_db.GetSqlStringCommand("lis_doc_documento_gastos_m")
                l_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            Try
                l_dts_resultado = l_db.ExecuteDataSet(l_dbc_comando)
                l_dts_resultado.Tables(0).TableName = "doc_documento_gasto"
                Return l_dts_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documento.gastos : " + ex.Message)
            End Try
        End Function

#End Region

#Region "Funciones Enlazadas"

        ''' <summary>
        ''' Fills the display-only a_str_usuario_solicitante_aux for the current a_int_id from
        ''' reg_doc_documento_gasto_aux. It uses m_db directly, without the Nothing check the other
        ''' instance methods perform.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_resultado As New DataSet
            Dim l_dbc_comando As DbCommand
            l_dbc_comando = m_db.GetSqlStringCommand("reg_doc_documento_gasto_aux")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)



            Try
                l_dts_resultado = m_db.ExecuteDataSet(l_dbc_comando)
                ' The field is set only when exactly one table with exactly one row comes back.
                ' With zero or several rows it keeps whatever it held before.
                If l_dts_resultado.Tables.Count = 1 Then
                    If l_dts_resultado.Tables(0).Rows.Count = 1 Then
                        ' A DBNull usuario_solicitante fails the conversion to String and is
                        ' reported through the wrapped exception below.
                        Me.a_str_usuario_solicitante_aux = l_dts_resultado.Tables(0).Rows(0).Item("usuario_solicitante")


                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
#End Region

#Region "Funciones Relaciones de Proceso"
        ''' <summary>
        ''' Returns the expense detail lines belonging to this document, keyed by a_int_id. The eid
        ''' chooses between the plain and _m procedure in the same way as the list functions.
        ''' </summary>
        Public Function f_dtt_detalleGastos(ByVal p_str_eid As String) As DataTable
            Dim l_dts_resultado As New DataSet
            Dim l_dbc_comando As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gas_detalleGastosXdocumento_gasto")
            Else
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gas_detalleGastosXdocumento_gasto_m")
                m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            ' a_int_id is read at call time, so an unsaved object with id 0 queries detail lines
            ' for id 0.
            m_db.AddInParameter(l_dbc_comando, "@p_id_documento_gasto", DbType.Int32, Me.a_int_id)
            Try
                l_dts_resultado = m_db.ExecuteDataSet(l_dbc_comando)
                ' The result table is named "doc_documento_gasto", the same name used by the
                ' listing and by the other detail query.
                l_dts_resultado.Tables(0).TableName = "doc_documento_gasto"
                Return l_dts_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdetalleGasto : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns this document's expense details as related to its "ot" documents, using the same
        ''' eid and a_int_id rules as f_dtt_detalleGastos. The only difference is the procedure
        ''' names, which contain a dot.
        ''' </summary>
        Public Function f_dtt_documento_ot_detalleGastos(ByVal p_str_eid As String) As DataTable
            Dim l_dts_resultado As New DataSet
            Dim l_dbc_comando As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gas_documento.ot_detalleGastosXdocumento_gasto")
            Else
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gas_documento.ot_detalleGastosXdocumento_gasto_m")
                m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id_documento_gasto", DbType.Int32, Me.a_int_id)
            Try
                l_dts_resultado = m_db.ExecuteDataSet(l_dbc_comando)
                l_dts_resultado.Tables(0).TableName = "doc_documento_gasto"
                Return l_dts_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdocumento.ot_detalleGasto : " + ex.Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
