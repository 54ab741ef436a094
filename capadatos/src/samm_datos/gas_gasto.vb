' Maps one expense record to SQL Server stored procedures through the Enterprise Library Database
' layer, with instance methods that act on a loaded record and shared methods that query or change
' records by id. The two-argument constructor loads a record, copying each non-null column into a
' public field and its private m_ twin. Callers then edit the public fields, and f_strActualizar
' sends only those that now differ from their twins. Write methods return an empty string when no
' exception occurs and the exception message when one does, while read methods throw a wrapped
' exception instead. When an eid string is given, list and detail queries switch to a variant
' procedure ending in _m that receives it as @p_eid.
Imports capadatos.conexion
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable lets an instance be copied together with its loaded values and twins. The
    ''' database handle is excluded (see m_db), so it has to be rebuilt on demand.
    ''' </summary>
    <Serializable()>
    Public Class gas_gasto
        ''' <summary>
        ''' Callers read and edit these public fields. Each field without the _aux suffix has a
        ''' private m_ twin with the same default, and f_strActualizar compares the two to decide
        ''' which parameters to send. Only f_str_enlazarAuxiliares fills the _aux strings, and no
        ''' method here writes them back to the database.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_gasto As String = ""
        Public a_str_gasto_codigo As String = ""
        Public a_int_numero As Integer = 0
        ''' <summary>
        ''' 1/1/1900 is the starting value both here and in the twin. Insert sends every field, so
        ''' f_strInsertar stores this date when the caller never sets one.
        ''' </summary>
        Public a_dat_fecha_ff As DateTime = #1/1/1900#
        ''' <summary>
        ''' dias starts at 1 rather than 0, both here and in m_int_dias.
        ''' </summary>
        Public a_int_dias As Integer = 1
        Public a_dbl_valor As Double = 0
        Public a_str_concepto As String = ""
        Public a_bol_consignado As Boolean = True
        Public a_int_id_tipogasto As Integer = 0
        Public a_str_tipogasto_aux As String = ""
        Public a_int_id_usuario_aprobo As Integer = 0
        Public a_str_usuario_aprobo_aux As String = ""
        Public a_int_id_usuario_solicitante As Integer = 0
        Public a_str_usuario_solicitante_aux As String = ""
        Public a_int_id_estadoTipoDocumento As Integer = 0
        Public a_str_estadoTipoDocumento_aux As String = ""

        ''' <summary>
        ''' The loading constructor sets these twins and nothing else changes them, so an update
        ''' always compares against the values as first loaded. For an instance built with the
        ''' one-argument constructor they keep their defaults, so any public field moved away from
        ''' its default counts as modified.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_gasto As String = ""
        Private m_str_gasto_codigo As String = ""
        Private m_int_numero As Integer = 0
        Private m_dat_fecha_ff As DateTime = #1/1/1900#
        Private m_int_dias As Integer = 1
        Private m_dbl_valor As Double = 0
        Private m_str_concepto As String = ""
        Private m_bol_consignado As Boolean = True
        Private m_int_id_tipogasto As Integer = 0
        Private m_str_tipogasto_aux As String = ""
        Private m_int_id_usuario_aprobo As Integer = 0
        Private m_str_usuario_aprobo_aux As String = ""
        Private m_int_id_usuario_solicitante As Integer = 0
        Private m_str_usuario_solicitante_aux As String = ""
        Private m_int_id_estadoTipoDocumento As Integer = 0
        Private m_str_estadoTipoDocumento_aux As String = ""
        ''' <summary>
        ''' m_str_uid and m_str_eid come from the loaded row or from the arguments of f_strInsertar.
        ''' They take no part in the update comparison, and only the getters expose them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Holds the user id given to either constructor. It is sent as the modifying user on
        ''' update and activation, and as both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' The field is NonSerialized, so m_db is Nothing after deserialization.
        ''' f_str_deslegalizar, f_strActualizar and f_strInsertar rebuild it from the connection
        ''' string first, while the remaining instance methods use it as it stands.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Database

        ''' <summary>
        ''' Runs DeslegalizacionDeGastos for the given id, inside p_trn when one is supplied. If a
        ''' row comes back, its id column is copied into a_int_id, while m_int_id and every other
        ''' field stay as they are. A returned row and an empty result both give an empty string, so
        ''' only an exception makes the result non-empty.
        ''' </summary>
        Public Function f_str_deslegalizar(ByVal p_int_id As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                Dim con As New capadatos.conexion
                m_db = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            End If
            Dim dtr_lector As SqlDataReader = Nothing
            ' GetSqlStringCommand only builds a command from text. The CommandType set afterwards
            ' is what makes that text run as a stored procedure name, and every method in this
            ' class follows that pattern.
            Dim cmd_consulta As DbCommand = m_db.GetSqlStringCommand("DeslegalizacionDeGastos")
            Dim str_respuesta As String = ""
            ' The argument is sent as the record id. m_str_eid keeps the eid loaded earlier, and
            ' f_str_getEid still returns it.
            cmd_consulta.CommandType = CommandType.StoredProcedure
            ' The parameter is typed as a string, so a non-numeric value is not rejected before
            ' the call.
            m_db.AddInParameter(cmd_consulta, "@id", DbType.String, p_int_id)
            Try
                If Not p_trn Is Nothing Then
                    dtr_lector = m_db.ExecuteReader(cmd_consulta, p_trn)
                Else
                    dtr_lector = m_db.ExecuteReader(cmd_consulta)
                End If
                ' Only the first row is read, and any further rows are ignored.
                If dtr_lector.Read Then
                    a_int_id = dtr_lector("id")
                Else
                    str_respuesta = ""
                End If
            Catch Ex As Exception
                str_respuesta = Ex.Message
            Finally
                ' Closing the reader in Finally releases it whether the call succeeds or throws.
                ' The IsClosed check avoids closing it twice.
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
            End Try
            Return str_respuesta
        End Function

        ''' <summary>
        ''' Returns the uid read by the loading constructor or stored by f_strInsertar, and an empty
        ''' string if neither has run.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        ''' <summary>
        ''' Returns the user id passed to whichever constructor built the instance.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Builds an empty instance for inserting a new record. No row is read, every field keeps
        ''' its default, and the database handle is created immediately from the connection string.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            Dim con As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub


        ''' <summary>
        ''' Loads a record by id through reg_gas_gasto, reading a single row. If no row comes back,
        ''' nothing is copied and a_int_id stays 0, with no error raised. Any exception, such as a
        ''' column missing from the result or a value that cannot be converted, is rethrown as a new
        ''' exception whose message starts with the class name.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            'creador con cargador
            Dim con As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            Dim dtr_lector As SqlDataReader = Nothing
            Dim cmd_consulta As DbCommand = m_db.GetSqlStringCommand("reg_gas_gasto")
            cmd_consulta.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd_consulta, "@p_id", DbType.Int32, p_id)
            Try
                dtr_lector = m_db.ExecuteReader(cmd_consulta)
                If dtr_lector.Read Then
                    ' Comparing the runtime type name with System.DBNull is the null test used for
                    ' every column. For example, a null valor leaves both a_dbl_valor and
                    ' m_dbl_valor at 0.
                    If dtr_lector.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = dtr_lector("id")
                        m_int_id = a_int_id
                    End If
                    ' uid and eid have no public field. They go straight into the private fields
                    ' that f_str_getUid and f_str_getEid return.
                    If dtr_lector.Item("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dtr_lector("uid")
                    End If
                    If dtr_lector.Item("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dtr_lector("eid")
                    End If
                    If dtr_lector.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dtr_lector("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtr_lector.Item("gasto").GetType().ToString() <> "System.DBNull" Then
                        a_str_gasto = dtr_lector("gasto")
                        m_str_gasto = a_str_gasto
                    End If
                    If dtr_lector.Item("gasto_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_gasto_codigo = dtr_lector("gasto_codigo")
                        m_str_gasto_codigo = a_str_gasto_codigo
                    End If
                    If dtr_lector.Item("numero").GetType().ToString() <> "System.DBNull" Then
                        a_int_numero = dtr_lector("numero")
                        m_int_numero = a_int_numero
                    End If
                    If dtr_lector.Item("fecha_ff").GetType().ToString() <> "System.DBNull" Then
                        a_dat_fecha_ff = dtr_lector("fecha_ff")
                        m_dat_fecha_ff = a_dat_fecha_ff
                    End If
                    If dtr_lector.Item("dias").GetType().ToString() <> "System.DBNull" Then
                        a_int_dias = dtr_lector("dias")
                        m_int_dias = a_int_dias
                    End If
                    If dtr_lector.Item("valor").GetType().ToString() <> "System.DBNull" Then
                        a_dbl_valor = dtr_lector("valor")
                        m_dbl_valor = a_dbl_valor
                    End If
                    If dtr_lector.Item("concepto").GetType().ToString() <> "System.DBNull" Then
                        a_str_concepto = dtr_lector("concepto")
                        m_str_concepto = a_str_concepto
                    End If
                    If dtr_lector.Item("consignado").GetType().ToString() <> "System.DBNull" Then
                        a_bol_consignado = dtr_lector("consignado")
                        m_bol_consignado = a_bol_consignado
                    End If
                    If dtr_lector.Item("id_tipogasto").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_tipogasto = dtr_lector("id_tipogasto")
                        m_int_id_tipogasto = a_int_id_tipogasto
                    End If
                    If dtr_lector.Item("id_usuario_aprobo").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_usuario_aprobo = dtr_lector("id_usuario_aprobo")
                        m_int_id_usuario_aprobo = a_int_id_usuario_aprobo
                    End If
                    If dtr_lector.Item("id_usuario_solicitante").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_usuario_solicitante = dtr_lector("id_usuario_solicitante")
                        m_int_id_usuario_solicitante = a_int_id_usuario_solicitante
                    End If
                    If dtr_lector.Item("id_estadoTipoDocumento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_estadoTipoDocumento = dtr_lector("id_estadoTipoDocumento")
                        m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here before the rethrow. The Finally block then finds it
                ' closed and skips a second close.
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_numRegs As Integer
            Dim str_respuesta As String = ""
            ' m_db is recreated here when missing, as in f_str_deslegalizar and f_strInsertar, so
            ' this works on a deserialized instance.
            If m_db Is Nothing Then
                Dim con As New capadatos.conexion
                m_db = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            End If
            Dim cmd_actualizar As DbCommand = m_db.GetSqlStringCommand("upd_gas_gasto")
            cmd_actualizar.CommandType = CommandType.StoredProcedure
            ' The key always comes from a_int_id, so assigning that field points the update at a
            ' different record.
            m_db.AddInParameter(cmd_actualizar, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(cmd_actualizar, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_gasto <> m_str_gasto Then
                m_db.AddInParameter(cmd_actualizar, "@p_gasto", DbType.String, a_str_gasto)
            End If
            If a_str_gasto_codigo <> m_str_gasto_codigo Then
                m_db.AddInParameter(cmd_actualizar, "@p_gasto_codigo", DbType.String, a_str_gasto_codigo)
            End If
            If a_int_numero <> m_int_numero Then
                m_db.AddInParameter(cmd_actualizar, "@p_numero", DbType.Int32, a_int_numero)
            End If
            ' DateTime and Double values are compared exactly. Any difference, however small,
            ' counts as a change and adds the parameter.
            If a_dat_fecha_ff <> m_dat_fecha_ff Then
                m_db.AddInParameter(cmd_actualizar, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            End If
            If a_int_dias <> m_int_dias Then
                m_db.AddInParameter(cmd_actualizar, "@p_dias", DbType.Int32, a_int_dias)
            End If
            If a_dbl_valor <> m_dbl_valor Then
                m_db.AddInParameter(cmd_actualizar, "@p_valor", DbType.Double, a_dbl_valor)
            End If
            If a_str_concepto <> m_str_concepto Then
                m_db.AddInParameter(cmd_actualizar, "@p_concepto", DbType.String, a_str_concepto)
            End If
            If a_bol_consignado <> m_bol_consignado Then
                m_db.AddInParameter(cmd_actualizar, "@p_consignado", DbType.Boolean, a_bol_consignado)
            End If
            If a_int_id_tipogasto <> m_int_id_tipogasto Then
                m_db.AddInParameter(cmd_actualizar, "@p_id_tipogasto", DbType.Int32, a_int_id_tipogasto)
            End If
            If a_int_id_usuario_aprobo <> m_int_id_usuario_aprobo Then
                m_db.AddInParameter(cmd_actualizar, "@p_id_usuario_aprobo", DbType.Int32, a_int_id_usuario_aprobo)
            End If
            If a_int_id_usuario_solicitante <> m_int_id_usuario_solicitante Then
                m_db.AddInParameter(cmd_actualizar, "@p_id_usuario_solicitante", DbType.Int32, a_int_id_usuario_solicitante)
            End If
            If a_int_id_estadoTipoDocumento <> m_int_id_estadoTipoDocumento Then
                m_db.AddInParameter(cmd_actualizar, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            End If
            m_db.AddInParameter(cmd_actualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_numRegs = m_db.ExecuteNonQuery(cmd_actualizar, p_trn)
                Else
                    int_numRegs = m_db.ExecuteNonQuery(cmd_actualizar)
                End If
            Catch Ex As Exception
                str_respuesta = Ex.Message
            End Try
            Return str_respuesta
        End Function

        ''' <summary>
        ''' Inserts a new record through ins_gas_gasto, sending every public field whatever its twin
        ''' holds, together with the uid and eid given as arguments. The id in the first returned
        ''' row is copied into a_int_id, while m_int_id and the other twins are left unchanged. The
        ''' method returns an empty string when a row comes back, the text "No se insertó el
        ''' registro" when none does, or the exception message on failure.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                Dim con As New capadatos.conexion
                m_db = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            End If
            Dim dtr_lector As SqlDataReader = Nothing
            Dim cmd_consulta As DbCommand = m_db.GetSqlStringCommand("ins_gas_gasto")
            Dim str_respuesta As String = ""
            ' uid and eid are stored before the call runs, so the getters return them even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd_consulta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_consulta, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_consulta, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd_consulta, "@p_gasto", DbType.String, a_str_gasto)
            m_db.AddInParameter(cmd_consulta, "@p_gasto_codigo", DbType.String, a_str_gasto_codigo)
            m_db.AddInParameter(cmd_consulta, "@p_numero", DbType.Int32, a_int_numero)
            m_db.AddInParameter(cmd_consulta, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            m_db.AddInParameter(cmd_consulta, "@p_dias", DbType.Int32, a_int_dias)
            m_db.AddInParameter(cmd_consulta, "@p_valor", DbType.Double, a_dbl_valor)
            m_db.AddInParameter(cmd_consulta, "@p_concepto", DbType.String, a_str_concepto)
            m_db.AddInParameter(cmd_consulta, "@p_consignado", DbType.Boolean, a_bol_consignado)
            m_db.AddInParameter(cmd_consulta, "@p_id_tipogasto", DbType.Int32, a_int_id_tipogasto)
            m_db.AddInParameter(cmd_consulta, "@p_id_usuario_aprobo", DbType.Int32, a_int_id_usuario_aprobo)
            m_db.AddInParameter(cmd_consulta, "@p_id_usuario_solicitante", DbType.Int32, a_int_id_usuario_solicitante)
            m_db.AddInParameter(cmd_consulta, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            ' The same user id fills both the creator and the modifier, because the instance holds
            ' only one user id.
            m_db.AddInParameter(cmd_consulta, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd_consulta, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    dtr_lector = m_db.ExecuteReader(cmd_consulta, p_trn)
                Else
                    dtr_lector = m_db.ExecuteReader(cmd_consulta)
                End If
                ' An empty result is treated as a failed insert and gets its own message. A
                ' non-empty return string therefore covers both this case and exceptions.
                If dtr_lector.Read Then
                    a_int_id = dtr_lector("id")
                Else
                    str_respuesta = "No se insertó el registro"
                End If
            Catch Ex As Exception
                str_respuesta = Ex.Message
            Finally
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
            End Try
            Return str_respuesta
        End Function

        ''' <summary>
        ''' Sets only the active flag of record a_int_id to a_bol_active through act_gas_gasto. The
        ''' flag is sent without comparing it to m_bol_active, so it goes even when unchanged. On
        ''' failure it returns the exception message prefixed with the class and method names.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_numRegs As Integer
            Dim str_respuesta As String = ""
            Dim cmd_actualizar As DbCommand = m_db.GetSqlStringCommand("act_gas_gasto")
            cmd_actualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_actualizar, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd_actualizar, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd_actualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_numRegs = m_db.ExecuteNonQuery(cmd_actualizar, p_trn)
                Else
                    int_numRegs = m_db.ExecuteNonQuery(cmd_actualizar)
                End If
            Catch ex As Exception
                str_respuesta = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return str_respuesta
        End Function

        ''' <summary>
        ''' Shared form that needs no loaded instance: it opens its own Database, converts the id
        ''' text with CType and maps the flag text to a Boolean. The conversion of p_int_id happens
        ''' before the Try, so a non-numeric id throws to the caller instead of coming back as a
        ''' message. When p_trn is Nothing, the command runs outside any transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim int_numRegs As Integer
            Dim str_respuesta As String = ""
            Dim con As New capadatos.conexion
            Dim db As Database = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            Dim cmd_actualizar As DbCommand = db.GetSqlStringCommand("act_gas_gasto")
            cmd_actualizar.CommandType = CommandType.StoredProcedure
            db.AddInParameter(cmd_actualizar, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only the exact text "0" means inactive. "1", "", "false" and every other string
            ' become True.
            db.AddInParameter(cmd_actualizar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd_actualizar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    int_numRegs = db.ExecuteNonQuery(cmd_actualizar, p_trn)
                Else
                    int_numRegs = db.ExecuteNonQuery(cmd_actualizar)
                End If
            Catch ex As Exception
                str_respuesta = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_respuesta
        End Function

        Public Shared Function f_dttgas_gastos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim con As New capadatos.conexion
            Dim db As Database = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            Dim cmd_consulta As DbCommand
            If p_str_eid = "" Then
                cmd_consulta = db.GetSqlStringCommand("sel_gas_gastos")
            Else
                cmd_consulta = db.GetSqlStringCommand("sel_gas_gastos_m")
                db.AddInParameter(cmd_consulta, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_consulta.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                db.AddInParameter(cmd_consulta, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmd_consulta, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmd_consulta, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dts_datos = db.ExecuteDataSet(cmd_consulta)
                dts_datos.Tables(0).TableName = "gas_gasto"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttgas_gastos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same eid switch as f_dttgas_gastos, over the lis_gas_gastos procedures, with no
        ''' filter, order or field arguments. The first table comes back renamed gas_gasto.
        ''' </summary>
        Public Shared Function f_dttListagas_gastos(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim con As New capadatos.conexion
            Dim db As Database = capadatos.conexion.CrearBaseDatos(con.f_str_cadenaConexion())
            Dim cmd_consulta As DbCommand
            If p_str_eid = "" Then
                cmd_consulta = db.GetSqlStringCommand("lis_gas_gastos")
            Else
                cmd_consulta = db.GetSqlStringCommand("lis_gas_gastos_m")
                db.AddInParameter(cmd_consulta, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_consulta.CommandType = CommandType.StoredProcedure
            Try
                dts_datos = db.ExecuteDataSet(cmd_consulta)
                dts_datos.Tables(0).TableName = "gas_gasto"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagas_gastos : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Fills the four _aux display fields for record a_int_id from reg_gas_gasto_aux. They are
        ''' set only when the result holds exactly one table with exactly one row. With no row, or
        ''' with several rows, the fields keep their previous values and no error is raised. Other
        ''' failures are rethrown with the class name as a prefix.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts_datos As New DataSet
            Dim cmd_consulta As DbCommand = m_db.GetSqlStringCommand("reg_gas_gasto_aux")
            cmd_consulta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_consulta, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(cmd_consulta)
                If dts_datos.Tables.Count = 1 AndAlso dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_tipogasto_aux = dts_datos.Tables(0).Rows(0).Item("tipogasto")
                    a_str_usuario_aprobo_aux = dts_datos.Tables(0).Rows(0).Item("usuario_aprobo")
                    a_str_usuario_solicitante_aux = dts_datos.Tables(0).Rows(0).Item("usuario_solicitante")
                    a_str_estadoTipoDocumento_aux = dts_datos.Tables(0).Rows(0).Item("estadoTipoDocumento")
                End If
            Catch Ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + Ex.Message)
            End Try
        End Sub


        Public Function f_dtt_detalleGastos(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim cmd_consulta As DbCommand
            If p_str_eid = "" Then
                cmd_consulta = m_db.GetSqlStringCommand("sel_gas_detalleGastosXgasto")
            Else
                cmd_consulta = m_db.GetSqlStringCommand("sel_gas_detalleGastosXgasto_m")
                m_db.AddInParameter(cmd_consulta, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_consulta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_consulta, "@p_id_gasto", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(cmd_consulta)
                dts_datos.Tables(0).TableName = "gas_gasto"
                Return dts_datos.Tables(0)
            Catch Ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdetalleGasto : " + Ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Follows the same pattern as f_dtt_detalleGastos over the sel_ort_reporteTecnicosXgasto
        ''' procedures, with the same reliance on a_int_id and the same eid switch. The returned
        ''' table is also renamed gas_gasto.
        ''' </summary>
        Public Function f_dtt_reporteTecnicos(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim cmd_consulta As DbCommand
            If p_str_eid = "" Then
                cmd_consulta = m_db.GetSqlStringCommand("sel_ort_reporteTecnicosXgasto")
            Else
                cmd_consulta = m_db.GetSqlStringCommand("sel_ort_reporteTecnicosXgasto_m")
                m_db.AddInParameter(cmd_consulta, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_consulta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_consulta, "@p_id_gasto", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(cmd_consulta)
                dts_datos.Tables(0).TableName = "gas_gasto"
                Return dts_datos.Tables(0)
            Catch Ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttreporteTecnico : " + Ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calls ins_gas_gasto_aux with eleven text values: the uid plus five value-and-code pairs
        ''' named after gasto, tipoGasto, usuario_aprobo, usuario_solicitante and
        ''' estadoTipoDocumento. It reads no instance field, not even a_int_id. The result is the
        ''' v_count column of the first row in the last returned table, converted to text. On any
        ''' failure the exception message is returned in its place, so a caller must tell a count
        ''' from an error by its content.
        ''' </summary>
        Public Function f_strActualizar_gas_gasto_aux(ByVal p_str_uid As String, ByVal p_str_gasto As String, ByVal p_str_gasto_codigo As String, ByVal p_str_gasto_tipoGasto_tipoGasto As String, ByVal p_str_gasto_tipoGasto_tipoGasto_codigo As String, ByVal p_str_gasto_usuario_aprobo_usuario As String, ByVal p_str_gasto_usuario_aprobo_usuario_codigo As String, ByVal p_str_gasto_usuario_solicitante_usuario As String, ByVal p_str_gasto_usuario_solicitante_usuario_codigo As String, ByVal p_str_gasto_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String
            Dim dts_datos As New DataSet
            Dim str_respuesta As String = ""
            Dim cmd_actualiza As DbCommand = m_db.GetSqlStringCommand("ins_gas_gasto_aux")
            cmd_actualiza.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_actualiza, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto", DbType.String, p_str_gasto)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_codigo", DbType.String, p_str_gasto_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_tipoGasto_tipoGasto", DbType.String, p_str_gasto_tipoGasto_tipoGasto)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_tipoGasto_tipoGasto_codigo", DbType.String, p_str_gasto_tipoGasto_tipoGasto_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_aprobo_usuario", DbType.String, p_str_gasto_usuario_aprobo_usuario)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_aprobo_usuario_codigo", DbType.String, p_str_gasto_usuario_aprobo_usuario_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_solicitante_usuario", DbType.String, p_str_gasto_usuario_solicitante_usuario)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_solicitante_usuario_codigo", DbType.String, p_str_gasto_usuario_solicitante_usuario_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_gasto_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo)
            Try
                dts_datos = m_db.ExecuteDataSet(cmd_actualiza)
                ' Tables.Count - 1 selects the last result set, so any earlier result sets from
                ' the procedure are skipped. If there are no tables, or the last one has no rows,
                ' the indexing throws and the Catch returns that message.
                str_respuesta = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_datos.Dispose()
            Catch ex As Exception
                str_respuesta = ex.Message
            End Try
            Return str_respuesta
        End Function

        'Insertar sobre auxiliar'
        Public Function f_strInsertar_gas_gasto_aux(ByVal p_str_uid As String, ByVal p_str_gasto As String, ByVal p_str_gasto_codigo As String, ByVal p_str_gasto_tipoGasto_tipoGasto As String, ByVal p_str_gasto_tipoGasto_tipoGasto_codigo As String, ByVal p_str_gasto_usuario_aprobo_usuario As String, ByVal p_str_gasto_usuario_aprobo_usuario_codigo As String, ByVal p_str_gasto_usuario_solicitante_usuario As String, ByVal p_str_gasto_usuario_solicitante_usuario_codigo As String, ByVal p_str_gasto_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String
            Dim dts_datos As New DataSet
            Dim str_respuesta As String = ""
            Dim cmd_actualiza As DbCommand = m_db.GetSqlStringCommand("ins_gas_gasto_aux")
            cmd_actualiza.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_actualiza, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto", DbType.String, p_str_gasto)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_codigo", DbType.String, p_str_gasto_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_tipoGasto_tipoGasto", DbType.String, p_str_gasto_tipoGasto_tipoGasto)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_tipoGasto_tipoGasto_codigo", DbType.String, p_str_gasto_tipoGasto_tipoGasto_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_aprobo_usuario", DbType.String, p_str_gasto_usuario_aprobo_usuario)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_aprobo_usuario_codigo", DbType.String, p_str_gasto_usuario_aprobo_usuario_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_solicitante_usuario", DbType.String, p_str_gasto_usuario_solicitante_usuario)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_usuario_solicitante_usuario_codigo", DbType.String, p_str_gasto_usuario_solicitante_usuario_codigo)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_gasto_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd_actualiza, "@p_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_gasto_estadoTipoDocumento_estadoTipoDocumento_codigo)
            Try
                dts_datos = m_db.ExecuteDataSet(cmd_actualiza)
                ' v_count is read as an Object and converted to String on assignment, so a count
                ' of 3 comes back as "3".
                str_respuesta = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_datos.Dispose()
            Catch ex As Exception
                str_respuesta = ex.Message
            End Try
            Return str_respuesta
        End Function
    End Class
End Namespace
