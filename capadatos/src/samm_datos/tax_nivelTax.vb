' Reads and writes one tax_nivelTax record through stored procedures on an Enterprise Library
' Database, and returns related lists as DataTables. Public a_ fields hold the values a form
' edits, and private m_ fields keep the values as loaded, so f_strActualizar sends only the
' columns that differ. Loading by id in the constructor, or inserting with f_strInsertar, sets
' a_int_id; the update, activate and child-list methods then key on it. Insert, update and
' activate report failure as returned text, empty on success. The constructor and the read methods
' throw an exception whose message is prefixed with the method name.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos


    ''' <summary>
    ''' Each instance carries one user id, set by either constructor, which insert, update and
    ''' activate send as the user making the change.
    ''' </summary>
    <Serializable()> Public Class tax_nivelTax
        '---------------------------todas las variables de información del registro del formulario
        Public a_int_id As Int32 = 0
        ''' <summary>
        ''' Callers set the a_ fields directly. The constructor that takes an id fills them from the
        ''' database.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_nivelTax As String = ""
        Public a_str_nivelTax_codigo As String = ""
        Public a_int_id_nivelTax As Int32 = 0
        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares from the nivelTax column of reg_tax_nivelTax_aux.
        ''' Neither insert nor update sends it.
        ''' </summary>
        Public a_str_nivelTax_aux As String = ""
        Public a_str_tabla As String = ""
        Public a_str_filtro As String = ""
        Public a_str_columnaPrincipal As String = ""
        Public a_bol_esEquipo As Boolean = False

        'para el control de los campos modificados
        Private m_int_id As Int32 = 0
        ''' <summary>
        ''' The m_ fields mirror the a_ fields and start with the same defaults (VB turns 1 into
        ''' True here and 0 into False at m_bol_esEquipo), so a fresh instance shows no pending
        ''' change. f_strActualizar does not copy a_ into m_ after a write, so repeated calls resend
        ''' every field changed since loading.
        ''' </summary>
        Private m_bol_active As Boolean = 1
        Private m_str_nivelTax As String = ""
        Private m_str_nivelTax_codigo As String = ""
        Private m_int_id_nivelTax As Int32 = 0
        Private m_str_nivelTax_aux As String = ""
        Private m_str_tabla As String = ""
        Private m_str_filtro As String = ""
        Private m_str_columnaPrincipal As String = ""
        Private m_bol_esEquipo As Boolean = 0

        ''' <summary>
        ''' Set only from the loaded record or by f_strInsertar, and read through f_str_getUid and
        ''' f_str_getEid. f_strActualizar never sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        '---------------------------------------------------------------------------------------------------------
        'para los pantallas maestro detalle
        Private m_int_id_usuario_modifico As Int32 = 0
        ''' <summary>
        ''' Marked NonSerialized, so a deserialized instance has this field as Nothing. f_strInsertar,
        ''' f_strActualizar, f_strActivar, f_dtt_nivelTaxes and f_dtt_objetoTaxes rebuild it before use.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        '----------------------------------------------------------------------------------------------
        Public Shared Function f_dtt_datosNivel(ByVal p_str_vista As String, _
                                                ByVal p_str_filtro As String, _
                                                ByVal p_str_orden As String, _
                                                ByVal p_str_campos As String, _
                                                ByVal p_str_eid As String) As DataTable
            ' Runs a select procedure whose name comes from the view name, adding only the filter,
            ' order and field-list arguments that are not empty. The procedure then receives no
            ' value for any argument left empty.
            Dim sp_dtsDatos As New DataSet
            Dim sp_dbc As DbCommand
            Dim sp_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            ' Every "view" is replaced by "sel" (case-sensitive, from position 1, no limit) and
            ' the result is pluralised. For example, "view_tax_nivelTax" becomes
            ' "sel_tax_nivelTax", which ends in "x", so it becomes "sel_tax_nivelTaxes".
            sp_dbc = sp_db.GetSqlStringCommand(f_str_plural(Replace(p_str_vista, "view", "sel", 1, -1, CompareMethod.Binary)))
            sp_dbc.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then sp_db.AddInParameter(sp_dbc, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then sp_db.AddInParameter(sp_dbc, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then sp_db.AddInParameter(sp_dbc, "@p_campos", DbType.String, p_str_campos)

            Try
                sp_dtsDatos = sp_db.ExecuteDataSet(sp_dbc)
                ' Only the first result set is returned. Any failure is rethrown as a plain
                ' Exception whose message is prefixed with the method name.
                Return sp_dtsDatos.Tables(0)
            Catch ex As Exception
                Throw (New Exception("f_dtt_datosNivel : " + ex.Message))
            End Try
        End Function
        '------------------------------------------------------------------------------------------------------------------------
        Public Shared Function f_str_plural(ByVal p_str As String) As String
            ' The last character, lower-cased, decides the suffix: a, e, i, o or u adds "s", and
            ' anything else adds "es". So "objeto" becomes "objetos" and "nivelTax" becomes
            ' "nivelTaxes". Accented vowels take "es". An empty string makes Substring throw
            ' ArgumentOutOfRangeException.
            If p_str.Substring(p_str.Length - 1, 1).ToLower = "a" Or _
                p_str.Substring(p_str.Length - 1, 1).ToLower = "e" Or _
                p_str.Substring(p_str.Length - 1, 1).ToLower = "i" Or _
                p_str.Substring(p_str.Length - 1, 1).ToLower = "o" Or _
                p_str.Substring(p_str.Length - 1, 1).ToLower = "u" Then
                Return p_str + "s"
            Else
                Return p_str + "es"
            End If
        End Function
        '------------------------------------------------------------------------------------------------------------------------
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_int_getIdUsuarioModifico() As Int32
            Return m_int_id_usuario_modifico
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
            ' Use this constructor for a new record. Nothing is read, all fields keep their
            ' defaults, and a_int_id stays 0 until f_strInsertar stores the new id.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        '--------------------------------------------------------------------------------------------------------------
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
            Dim sp_drd_reader As SqlClient.SqlDataReader = Nothing
            ' m_db is already built by its field initializer, which runs before this constructor
            ' body.
            Dim sp_dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_tax_nivelTax")

            sp_dbc_comando.CommandType = CommandType.StoredProcedure

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(sp_dbc_comando, "@p_id", DbType.Int32, p_id)
            Try
                sp_drd_reader = m_db.ExecuteReader(sp_dbc_comando)
                ' If no row matches, no error is raised. Every field keeps its default and
                ' a_int_id stays 0.
                If sp_drd_reader.Read Then
                    ' Each column is copied only when its runtime type is not DBNull, and it goes
                    ' into both the a_ and m_ field, so a freshly loaded record reports no changes
                    ' to f_strActualizar. uid and eid go only into their m_ fields.
                    If sp_drd_reader("id").GetType.ToString() <> "System.DBNull" Then a_int_id = CType(sp_drd_reader("id"), Int32) : m_int_id = a_int_id
                    If sp_drd_reader("uid").GetType.ToString() <> "System.DBNull" Then m_str_uid = CType(sp_drd_reader("uid"), String)
                    If sp_drd_reader("eid").GetType.ToString() <> "System.DBNull" Then m_str_eid = CType(sp_drd_reader("eid"), String)
                    If sp_drd_reader("active").GetType.ToString() <> "System.DBNull" Then a_bol_active = CType(sp_drd_reader("active"), Boolean) : m_bol_active = a_bol_active
                    If sp_drd_reader("nivelTax").GetType.ToString() <> "System.DBNull" Then a_str_nivelTax = CType(sp_drd_reader("nivelTax"), String) : m_str_nivelTax = a_str_nivelTax
                    If sp_drd_reader("nivelTax_codigo").GetType.ToString() <> "System.DBNull" Then a_str_nivelTax_codigo = CType(sp_drd_reader("nivelTax_codigo"), String) : m_str_nivelTax_codigo = a_str_nivelTax_codigo
                    If sp_drd_reader("id_nivelTax").GetType.ToString() <> "System.DBNull" Then a_int_id_nivelTax = CType(sp_drd_reader("id_nivelTax"), Int32) : m_int_id_nivelTax = a_int_id_nivelTax
                    If sp_drd_reader("tabla").GetType.ToString() <> "System.DBNull" Then a_str_tabla = CType(sp_drd_reader("tabla"), String) : m_str_tabla = a_str_tabla
                    If sp_drd_reader("filtro").GetType.ToString() <> "System.DBNull" Then a_str_filtro = CType(sp_drd_reader("filtro"), String) : m_str_filtro = a_str_filtro
                    If sp_drd_reader("columnaPrincipal").GetType.ToString() <> "System.DBNull" Then a_str_columnaPrincipal = CType(sp_drd_reader("columnaPrincipal"), String) : m_str_columnaPrincipal = a_str_columnaPrincipal
                    If sp_drd_reader("esEquipo").GetType.ToString() <> "System.DBNull" Then a_bol_esEquipo = CType(sp_drd_reader("esEquipo"), Boolean) : m_bol_esEquipo = a_bol_esEquipo
                End If
            Catch ex As Exception
                ' The Finally block runs after this Catch as well. The IsClosed test keeps the
                ' reader from being closed a second time there.
                If sp_drd_reader Is Nothing = False Then If sp_drd_reader.IsClosed = False Then sp_drd_reader.Close()
                Throw (New Exception(Me.GetType().Name + "- New   : " + ex.Message))
            Finally
                If sp_drd_reader Is Nothing = False Then If sp_drd_reader.IsClosed = False Then sp_drd_reader.Close()
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim sp_int_filas_afectadas As Int32
            Dim dbcComando As DbCommand
            Dim sp_str_error As String = ""

            dbcComando = m_db.GetSqlStringCommand("upd_tax_nivelTax")
            dbcComando.CommandType = CommandType.StoredProcedure

            ' @p_id and the user id are always sent. Each other column is sent only when its a_
            ' value differs from its m_ value. For example, after loading a record with nivelTax
            ' "A" and setting a_str_nivelTax to "B", the call carries only @p_id, @p_nivelTax and
            ' @p_id_usuario_Modifico.
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)


            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If Me.a_str_nivelTax <> Me.m_str_nivelTax Then
                m_db.AddInParameter(dbcComando, "@p_nivelTax", DbType.String, a_str_nivelTax)
            End If
            If Me.a_str_nivelTax_codigo <> Me.m_str_nivelTax_codigo Then
                m_db.AddInParameter(dbcComando, "@p_nivelTax_codigo", DbType.String, a_str_nivelTax_codigo)
            End If
            If Me.a_int_id_nivelTax <> Me.m_int_id_nivelTax Then
                m_db.AddInParameter(dbcComando, "@p_id_nivelTax", DbType.Int32, a_int_id_nivelTax)
            End If
            If Me.a_str_tabla <> Me.m_str_tabla Then
                m_db.AddInParameter(dbcComando, "@p_tabla", DbType.String, a_str_tabla)
            End If
            If Me.a_str_filtro <> Me.m_str_filtro Then
                m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, a_str_filtro)
            End If
            If Me.a_str_columnaPrincipal <> Me.m_str_columnaPrincipal Then
                m_db.AddInParameter(dbcComando, "@p_columnaPrincipal", DbType.String, a_str_columnaPrincipal)
            End If
            If Me.a_bol_esEquipo <> Me.m_bol_esEquipo Then
                m_db.AddInParameter(dbcComando, "@p_esEquipo", DbType.Boolean, a_bol_esEquipo)
            End If

            m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With no transaction the command runs on its own connection. With one, it joins
                ' the caller's transaction, and the caller commits or rolls back.
                If p_trn Is Nothing Then
                    sp_int_filas_afectadas = m_db.ExecuteNonQuery(dbcComando)
                Else
                    sp_int_filas_afectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
                End If

            Catch ex As Exception
                ' The affected row count is not inspected, so an empty result means only that the
                ' call did not throw, even when no row matched a_int_id.
                sp_str_error = ex.Message

            End Try
            Return sp_str_error
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim sp_drd_reader As SqlClient.SqlDataReader = Nothing
            Dim sp_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_tax_nivelTax")
            Dim sp_str_error As String = ""
            ' uid and eid are stored before the call, so the getters return them even when the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            sp_dbc_comando.CommandType = CommandType.StoredProcedure

            ' Unlike the update, every column is sent regardless of change tracking, and active is
            ' not sent at all. The same user id goes in as both creator and modifier.
            m_db.AddInParameter(sp_dbc_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(sp_dbc_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(sp_dbc_comando, "@p_nivelTax", DbType.String, a_str_nivelTax)
            m_db.AddInParameter(sp_dbc_comando, "@p_nivelTax_codigo", DbType.String, a_str_nivelTax_codigo)
            m_db.AddInParameter(sp_dbc_comando, "@p_id_nivelTax", DbType.Int32, a_int_id_nivelTax)
            m_db.AddInParameter(sp_dbc_comando, "@p_tabla", DbType.String, a_str_tabla)
            m_db.AddInParameter(sp_dbc_comando, "@p_filtro", DbType.String, a_str_filtro)
            m_db.AddInParameter(sp_dbc_comando, "@p_columnaPrincipal", DbType.String, a_str_columnaPrincipal)
            m_db.AddInParameter(sp_dbc_comando, "@p_esEquipo", DbType.Boolean, a_bol_esEquipo)
            m_db.AddInParameter(sp_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(sp_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn Is Nothing Then
                    sp_drd_reader = m_db.ExecuteReader(sp_dbc_comando)
                Else
                    sp_drd_reader = m_db.ExecuteReader(sp_dbc_comando, p_trn)
                End If
                ' The procedure must return a row with an id column, which becomes a_int_id for
                ' later update, activate and child-list calls. The m_ fields are not refreshed, so
                ' a following f_strActualizar compares against the defaults.
                If sp_drd_reader.Read Then
                    ' A DBNull id makes the CType throw, and the Catch turns that into the
                    ' returned message.
                    a_int_id = CType(sp_drd_reader("id"), Int32)
                Else
                    sp_str_error = "No se insertó el registro"
                End If
            Catch ex As Exception
                sp_str_error = ex.Message
            Finally
                If sp_drd_reader Is Nothing = False Then If sp_drd_reader.IsClosed = False Then sp_drd_reader.Close()
            End Try
            Return sp_str_error

        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim sp_int_filas_afectadas As Int32
            Dim dbcComando As DbCommand
            Dim sp_str_error As String = ""
            ' Sends the current a_bol_active whether or not it differs from m_bol_active, so this
            ' writes the flag unconditionally for a_int_id.
            dbcComando = m_db.GetSqlStringCommand("act_tax_nivelTax")
            dbcComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn Is Nothing Then
                    sp_int_filas_afectadas = m_db.ExecuteNonQuery(dbcComando)
                Else
                    sp_int_filas_afectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
                End If
            Catch ex As Exception
                ' The returned error text is prefixed with the type name and method, unlike the
                ' unprefixed text f_strActualizar returns.
                sp_str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return sp_str_error
        End Function
        '------------------------------------------------------------------------------------------------------
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
            ' Works without an instance, taking the id and flag as strings. p_trn must be passed
            ' but may be Nothing, which runs without a transaction.
            Dim sp_int_filas_afectadas As Integer
            Dim sp_dbc_comando As DbCommand
            Dim sp_str_error As String = ""
            Dim sp_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            sp_dbc_comando = sp_db.GetSqlStringCommand("act_tax_nivelTax")
            sp_dbc_comando.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try, so a non-numeric id throws InvalidCastException straight
            ' to the caller instead of coming back as text.
            sp_db.AddInParameter(sp_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. "1", "", "false" and any other text all
            ' send True.
            sp_db.AddInParameter(sp_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            sp_db.AddInParameter(sp_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn Is Nothing Then
                    sp_int_filas_afectadas = sp_db.ExecuteNonQuery(sp_dbc_comando)
                Else
                    sp_int_filas_afectadas = sp_db.ExecuteNonQuery(sp_dbc_comando, p_trn)
                End If
            Catch ex As Exception
                sp_str_error = " - f_strActivarXID : " + ex.Message
            End Try
            Return sp_str_error
        End Function
        '------------------------------------------------------------------------------------------------------
        Public Shared Function f_dtttax_nivelTaxes(ByVal p_str_filtro As String, _
                                                    ByVal p_str_orden As String, _
                                                    ByVal p_str_campos As String, _
                                                    ByVal p_str_eid As String) As DataTable
            Dim sp_dtsDatos As New DataSet
            Dim sp_dbc As DbCommand
            Dim sp_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            ' An empty eid selects the unfiltered procedure with no @p_eid. Otherwise the _m
            ' variant runs with @p_eid.
            If p_str_eid = "" Then
                sp_dbc = sp_db.GetSqlStringCommand("sel_tax_nivelTaxes")
            Else
                sp_dbc = sp_db.GetSqlStringCommand("sel_tax_nivelTaxes_m")
                sp_db.AddInParameter(sp_dbc, "@p_eid", DbType.String, p_str_eid)
            End If
            sp_dbc.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then sp_db.AddInParameter(sp_dbc, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then sp_db.AddInParameter(sp_dbc, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then sp_db.AddInParameter(sp_dbc, "@p_campos", DbType.String, p_str_campos)
            Try
                sp_dtsDatos = sp_db.ExecuteDataSet(sp_dbc)
                ' The table is renamed so callers can find it by the name tax_nivelTax, whatever
                ' name the procedure gave it.
                sp_dtsDatos.Tables(0).TableName = "tax_nivelTax"
                Return sp_dtsDatos.Tables(0)
            Catch ex As Exception
                Throw (New Exception("f_dtttax_nivelTaxes : " + ex.Message))
            End Try
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Shared Function f_dttListatax_nivelTaxes(ByVal p_str_eid As String) As DataTable
            Dim sp_dtsDatos As New DataSet
            Dim sp_dbc As DbCommand
            Dim sp_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            ' Same eid rule as f_dtttax_nivelTaxes, but for the list procedures, which take no
            ' filter, order or field arguments.
            If p_str_eid = "" Then
                sp_dbc = sp_db.GetSqlStringCommand("lis_tax_nivelTaxes")
            Else
                sp_dbc = sp_db.GetSqlStringCommand("lis_tax_nivelTaxes_m")
                sp_db.AddInParameter(sp_dbc, "@p_eid", DbType.String, p_str_eid)
            End If
            sp_dbc.CommandType = CommandType.StoredProcedure

            Try
                sp_dtsDatos = sp_db.ExecuteDataSet(sp_dbc)
                sp_dtsDatos.Tables(0).TableName = "tax_nivelTax"
                Return sp_dtsDatos.Tables(0)
            Catch ex As Exception
                Throw (New Exception(" - f_dttListatax_nivelTaxes : " + ex.Message))
            End Try
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Sub f_str_enlazarAuxiliares()
            Dim sp_dts_datos As New DataSet
            Dim dbcComando As DbCommand

            dbcComando = m_db.GetSqlStringCommand("reg_tax_nivelTax_aux")
            dbcComando.CommandType = CommandType.StoredProcedure

            ' Looks up the auxiliary record by a_int_id, so it must run after loading or
            ' inserting.
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

            Try
                sp_dts_datos = m_db.ExecuteDataSet(dbcComando)
                ' a_str_nivelTax_aux is set only when exactly one table with exactly one row comes
                ' back. Otherwise it keeps its previous value. A DBNull nivelTax fails the
                ' implicit string conversion, and the Catch rethrows it wrapped.
                If sp_dts_datos.Tables.Count = 1 Then
                    If sp_dts_datos.Tables(0).Rows.Count = 1 Then
                        a_str_nivelTax_aux = sp_dts_datos.Tables(0).Rows(0).Item("nivelTax")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
        Public Function f_dtt_nivelTaxes(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim sp_dtsDatos As New DataSet
            Dim sp_dbc As DbCommand
            ' Lists the nivelTax rows linked to this record: a_int_id is passed as @p_id_nivelTax.
            ' The eid rule matches the shared list methods.
            If p_str_eid = "" Then
                sp_dbc = m_db.GetSqlStringCommand("sel_tax_nivelTaxesXnivelTax")
            Else
                sp_dbc = m_db.GetSqlStringCommand("sel_tax_nivelTaxesXnivelTax_m")
                m_db.AddInParameter(sp_dbc, "@p_eid", DbType.String, p_str_eid)
            End If
            sp_dbc.CommandType = CommandType.StoredProcedure

            ' a_int_id is 0 on an instance that was neither loaded nor inserted, so the query then
            ' asks for children of id 0.
            m_db.AddInParameter(sp_dbc, "@p_id_nivelTax", DbType.Int32, a_int_id)


            Try
                sp_dtsDatos = m_db.ExecuteDataSet(sp_dbc)
                sp_dtsDatos.Tables(0).TableName = "tax_nivelTax"
                Return sp_dtsDatos.Tables(0)
            Catch ex As Exception
                Throw (New Exception(Me.GetType().Name + " - f_dttnivelTax : " + ex.Message))
            End Try
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_dtt_objetoTaxes(ByVal p_str_eid As String) As DataTable
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim sp_dtsDatos As New DataSet
            Dim sp_dbc As DbCommand

            ' Same pattern as f_dtt_nivelTaxes, but for objetoTax rows linked to this record
            ' through a_int_id. The result table is also renamed tax_nivelTax.
            If p_str_eid = "" Then
                sp_dbc = m_db.GetSqlStringCommand("sel_tax_objetoTaxesXnivelTax")
            Else
                sp_dbc = m_db.GetSqlStringCommand("sel_tax_objetoTaxesXnivelTax_m")
                m_db.AddInParameter(sp_dbc, "@p_eid", DbType.String, p_str_eid)
            End If
            sp_dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(sp_dbc, "@p_id_nivelTax", DbType.Int32, a_int_id)


            Try
                sp_dtsDatos = m_db.ExecuteDataSet(sp_dbc)
                sp_dtsDatos.Tables(0).TableName = "tax_nivelTax"
                Return sp_dtsDatos.Tables(0)
            Catch ex As Exception
                Throw (New Exception(Me.GetType().Name + " - f_dttobjetoTax : " + ex.Message))
            End Try
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_strActualizar_tax_nivelTax_aux(ByVal p_str_uid As String, _
                                                         ByVal p_str_nivelTax As String, _
                                                         ByVal p_str_nivelTax_codigo As String) As String
            Dim sp_dts_datos As New DataSet
            Dim sp_str_resultado As String = ""
            Dim dbcComando As DbCommand

            ' Runs ins_tax_nivelTax_aux with the given uid, name and code, exactly as
            ' f_strInsertar_tax_nivelTax_aux does. It ignores the instance's own a_ fields.
            dbcComando = m_db.GetSqlStringCommand("ins_tax_nivelTax_aux")
            dbcComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcComando, "@p_nivelTax", DbType.String, p_str_nivelTax)
            m_db.AddInParameter(dbcComando, "@p_nivelTax_codigo", DbType.String, p_str_nivelTax_codigo)


            Try
                sp_dts_datos = m_db.ExecuteDataSet(dbcComando)
                ' v_count is read from the first row of the last result set and converted to text.
                ' With no tables or no rows the indexing throws, and the exception message is
                ' returned in its place. Callers can tell a count from an error only by the
                ' content of the text.
                sp_str_resultado = sp_dts_datos.Tables(sp_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                sp_dts_datos.Dispose()
            Catch ex As Exception
                sp_str_resultado = ex.Message
            End Try
            Return sp_str_resultado
        End Function
        '--------------------------------------------------------------------------------------------------------------
        Public Function f_strInsertar_tax_nivelTax_aux(ByVal p_str_uid As String, _
                                                       ByVal p_str_nivelTax As String, _
                                                       ByVal p_str_nivelTax_codigo As String) As String
            Dim sp_dts_datos As New DataSet
            Dim sp_str_resultado As String = ""
            Dim dbcComando As DbCommand

            ' The same call as f_strActualizar_tax_nivelTax_aux. m_db is used as it stands, so
            ' this relies on the instance not having been deserialized since construction.
            dbcComando = m_db.GetSqlStringCommand("ins_tax_nivelTax_aux")
            dbcComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcComando, "@p_nivelTax", DbType.String, p_str_nivelTax)
            m_db.AddInParameter(dbcComando, "@p_nivelTax_codigo", DbType.String, p_str_nivelTax_codigo)


            Try
                sp_dts_datos = m_db.ExecuteDataSet(dbcComando)
                ' Only the last result set is read, so any earlier result sets the procedure
                ' returns are ignored. A failure returns the exception message instead of the
                ' count.
                sp_str_resultado = sp_dts_datos.Tables(sp_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                sp_dts_datos.Dispose()
            Catch ex As Exception
                sp_str_resultado = ex.Message
            End Try
            Return sp_str_resultado
        End Function
        '--------------------------------------------------------------------------------------------------------------
    End Class

End Namespace
