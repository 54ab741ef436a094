' Reads and writes rows of the cnt_visitaFija table and its related data through stored
' procedures, using the Enterprise Library Database object. An instance holds one record. The
' public a_ fields carry its current values, and the private m_ fields keep what the id
' constructor loaded, so f_strActualizar sends only the columns whose values changed. Instance
' methods share the m_db object that is built when the instance is created. Each Shared method
' builds its own Database from a fresh conexion on every call. Some methods report a failure by
' throwing a new Exception that starts with the method name; others return the error text as their
' string result.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos

    <Serializable()> _
    Public Class cnt_visitaFija


        '**********************************************
        '* PROPIEDADES PUBLICAS
        '**********************************************
        '/** Propiedades públicas que corresponden a los campos de la tabla cnt_visitaFija
        ' * cada propiedad se asocia a un tipo de datos o dominio dentro de la base
        ' * y a una validación de los datos a través de sus métodos get y set;
        ' * estas propiedades satisfacen la especificación de atributos o columnas
        ' * de la tabla cnt_visitaFija
        ' * 
        ' * @var integer
        ' */

#Region "Propiedades"
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Not sent by f_strInsertar. It reaches the database through f_strActualizar, only when it
        ''' differs from the loaded value, or through f_strActivar, which always sends it.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_visitaFija As String = ""
        Public a_str_visitaFija_codigo As String = ""
        ''' <summary>
        ''' Now is evaluated when the instance is created, so a record that has not been loaded
        ''' carries its creation moment. The id constructor replaces the value only when the column
        ''' is not NULL.
        ''' </summary>
        Public a_dat_fecha_ff As Date = Now
        Public a_dat_fechaCreada_ff As Date = Now
        Public a_dbl_horometro As Double = 0.0
        Public a_int_id_documento_ot As Integer = 0
        ''' <summary>
        ''' The _aux strings are never read from the record row and no write method sends them. Only
        ''' f_str_enlazarAuxiliares fills them.
        ''' </summary>
        Public a_str_documento_ot_aux As String = ""
        Public a_int_id_contratoEquipo As Integer = 0
        Public a_str_contratoEquipo_aux As String = ""
        Public a_int_id_contratoDetalleVisita As Integer = 0
        Public a_str_contratoDetalleVisita_aux As String = ""
        Public a_int_id_catalogo_tempario As Integer = 0
        Public a_str_catalogo_tempario_aux As String = ""
        Public a_bol_esPorTrabajo As Boolean = False
        Public a_str_correoRecordatorio As String = ""
        Public a_dbl_presupuesto As Double = 0.0
        Public a_int_id_configContrato As Integer = 0
        Public a_str_configContrato_aux As String = ""


#End Region

        '************MÉTODOS GET AUXILIARES *******************************
#Region "Get Auxiliares"

        ''' <summary>
        ''' Runs a_sel_cnt_visitasCronograma with the eid and filter strings as parameter values and
        ''' returns the first result table, renamed visitasCronograma. Any failure, including a call
        ''' that yields no table, is rethrown as a new Exception. That exception carries only the
        ''' original message text, prefixed with the method name.
        ''' </summary>
        Public Shared Function f_dtt_visitasCronograma(ByVal p_str_filtro As String, ByVal p_str_eid As String) As DataTable

            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            ' A fresh conexion and Database on every call, so this Shared method does not depend
            ' on any instance's m_db.
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)

            ' The procedure name is given to GetSqlStringCommand and the CommandType is switched
            ' to StoredProcedure before execution. Without the switch, the name would be sent as
            ' SQL text.
            v_dtc_comando = med_db.GetSqlStringCommand("a_sel_cnt_visitasCronograma")
            med_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            med_db.AddInParameter(v_dtc_comando, "@p_filtro", DbType.String, p_str_filtro)
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)
                ' Callers that look tables up by name rely on this fixed table name. Tables(0)
                ' throws if the procedure returned no result set, and the Catch wraps that error.
                v_dts_datos.Tables(0).TableName = "visitasCronograma"

                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_visitasCronograma : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs a_del_visitasProgramadas with the given eid, p_int_contratoEquipo, horometro, date
        ''' and p_bol_potTrabajo values. On success it returns the count from ExecuteNonQuery as
        ''' text, for example "3", or "-1" when the procedure suppresses row counts. On failure it
        ''' does not throw but returns text starting with "f_str_eliminarVisitasProyectadas: ", so a
        ''' caller must tell a number from a message.
        ''' </summary>
        Public Shared Function f_str_eliminarVisitas(ByVal p_int_contratoEquipo As Integer, ByVal p_dbl_horometro As Double, ByVal p_fecha As Date, ByVal p_bol_potTrabajo As Boolean, ByVal p_str_eid As String) As String

            Dim v_str_cadena As String = ""
            Dim v_dtc_comando As DbCommand
            Dim v_int_resultado As Integer

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)

            v_dtc_comando = med_db.GetSqlStringCommand("a_del_visitasProgramadas")
            med_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            med_db.AddInParameter(v_dtc_comando, "@p_contratoEquipo", DbType.Int32, p_int_contratoEquipo)
            med_db.AddInParameter(v_dtc_comando, "@p_horometro", DbType.Double, p_dbl_horometro)
            med_db.AddInParameter(v_dtc_comando, "@p_porTrabajo", DbType.Double, p_bol_potTrabajo)
            med_db.AddInParameter(v_dtc_comando, "@p_fecha", DbType.Date, p_fecha)
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_int_resultado = med_db.ExecuteNonQuery(v_dtc_comando)
                Return CStr(v_int_resultado)
            Catch ex As Exception
                v_str_cadena = "f_str_eliminarVisitasProyectadas: " & ex.Message
            End Try
            ' Reached only when the Try raised an exception, because the success path already
            ' returned inside it.
            Return v_str_cadena
        End Function

        ''' <summary>
        ''' Returns the first table from a_sel_visitasProgramadas for one contract id, renamed
        ''' visitasProgramadas. Errors are rethrown with the method name in front.
        ''' </summary>
        Public Shared Function f_dtt_visitasProgramadas(ByVal p_int_idContrato As Integer) As DataTable

            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)

            v_dtc_comando = med_db.GetSqlStringCommand("a_sel_visitasProgramadas")
            med_db.AddInParameter(v_dtc_comando, "@p_id_contrato", DbType.Int32, p_int_idContrato)
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "visitasProgramadas"

                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_visitasProgramadas : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sends the OT id, the visits as one string and the acting user id to
        ''' _asignarOTVisitasFijas. It returns the first column of the first row of the first result
        ''' table as text. p_str_visitas is passed through unchanged; nothing here splits or checks
        ''' it.
        ''' </summary>
        Public Shared Function f_str_asignarOTVisitasFijas(ByVal p_int_idOT As Integer, ByVal p_str_visitas As String, ByVal p_int_idUsuario As Integer) As String

            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)

            v_dtc_comando = med_db.GetSqlStringCommand("_asignarOTVisitasFijas")
            med_db.AddInParameter(v_dtc_comando, "@p_id_ot", DbType.Int32, p_int_idOT)
            med_db.AddInParameter(v_dtc_comando, "@p_visitas", DbType.String, p_str_visitas)
            med_db.AddInParameter(v_dtc_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)

                ' No table or no row raises an index error, and a DBNull in that cell makes CStr
                ' throw. Both end in the Catch and are rethrown with the method name.
                Return CStr(v_dts_datos.Tables(0).Rows(0).Item(0))
            Catch ex As Exception
                Throw New Exception("f_str_asignarOTVisitasFijas : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern as f_str_asignarOTVisitasFijas. The p_int_idSol id, the OTs string (passed
        ''' unchanged) and the user id go to _agruparOtsXSol, and the first cell of its first table
        ''' becomes the result.
        ''' </summary>
        Public Shared Function f_str_agruparOtsXSol(ByVal p_int_idSol As Integer, ByVal p_str_ots As String, ByVal p_int_idUsuario As Integer) As String

            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)

            v_dtc_comando = med_db.GetSqlStringCommand("_agruparOtsXSol")
            med_db.AddInParameter(v_dtc_comando, "@p_id_sol", DbType.Int32, p_int_idSol)
            med_db.AddInParameter(v_dtc_comando, "@p_ots", DbType.String, p_str_ots)
            med_db.AddInParameter(v_dtc_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)

                Return CStr(v_dts_datos.Tables(0).Rows(0).Item(0))
            Catch ex As Exception
                Throw New Exception("f_str_agruparOtsXSol : " & ex.Message)
            End Try
        End Function

#End Region

        '************MÉTODOS GET Y SET ************************************
#Region "Get/Set"

        ''' <summary>
        ''' m_str_uid and m_str_eid are set only by the id constructor, from the row, or by
        ''' f_strInsertar, from its arguments. Before either runs they are empty strings.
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

        '************CONSTRUCTORES DE LA CLASE ****************************
#Region "Constructores"
        ''' <summary>
        ''' Builds a record with default values and no database read; only the acting user id is
        ''' stored. m_db already exists, because field initializers run before the constructor body.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one record by id through reg_cnt_visitaFija. For each non-NULL column it sets both
        ''' the public a_ field and its m_ twin, so the two start equal and f_strActualizar sends
        ''' nothing for untouched fields. A NULL column leaves both at their initial values. If no
        ''' row is found, no error is raised and the object keeps its defaults, including a_int_id =
        ''' 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            '**********************************************
            '* CREAR UN REGISTRO QUE SATISFACE UN CRITERIO DE BÚSQUEDA
            '**********************************************
            '/** Crear un registro que satisface un criterio de búsqueda
            ' *
            ' * @param integer $p_id valor del criterio de búsqueda
            ' * @return boolean $resultado verdadero si satisface la búsqueda falso de lo contrario
            ' */
            Dim v_dtr_registro As SqlClient.SqlDataReader = Nothing
            Dim v_dtc_comando As DbCommand

            v_dtc_comando = m_db.GetSqlStringCommand("reg_cnt_visitaFija")
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, p_id)
            Try

                ' The cast needs the Database to return a SqlClient reader. Any other reader type
                ' makes CType throw InvalidCastException, which the Catch below wraps.
                v_dtr_registro = CType(m_db.ExecuteReader(v_dtc_comando), SqlClient.SqlDataReader)
                If v_dtr_registro.Read Then
                    ' The NULL test compares the value's type name with System.DBNull. Asking the
                    ' reader for a column name the result lacks throws IndexOutOfRangeException,
                    ' so the procedure's result must contain every column named in this block.
                    If v_dtr_registro.Item("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = CInt(v_dtr_registro.Item("id"))
                        m_int_id = a_int_id
                    End If
                    If v_dtr_registro.Item("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = CStr(v_dtr_registro.Item("uid"))
                    End If
                    If v_dtr_registro.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = CStr(v_dtr_registro.Item("eid"))
                    End If
                    If v_dtr_registro.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = CBool(v_dtr_registro.Item("active"))
                        m_bol_active = a_bol_active
                    End If
                    If v_dtr_registro.Item("visitaFija").GetType.ToString <> "System.DBNull" Then
                        a_str_visitaFija = CStr(v_dtr_registro.Item("visitaFija"))
                        m_str_visitaFija = a_str_visitaFija
                    End If
                    If v_dtr_registro.Item("visitaFija_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_visitaFija_codigo = CStr(v_dtr_registro.Item("visitaFija_codigo"))
                        m_str_visitaFija_codigo = a_str_visitaFija_codigo
                    End If
                    If v_dtr_registro.Item("fecha_ff").GetType.ToString <> "System.DBNull" Then
                        a_dat_fecha_ff = CDate(v_dtr_registro.Item("fecha_ff"))
                        m_dat_fecha_ff = a_dat_fecha_ff
                    End If
                    If v_dtr_registro.Item("fechaCreada_ff").GetType.ToString <> "System.DBNull" Then
                        a_dat_fechaCreada_ff = CDate(v_dtr_registro.Item("fechaCreada_ff"))
                        m_dat_fechaCreada_ff = a_dat_fechaCreada_ff
                    End If
                    If v_dtr_registro.Item("horometro").GetType.ToString <> "System.DBNull" Then
                        a_dbl_horometro = CDbl(v_dtr_registro.Item("horometro"))
                        m_dbl_horometro = a_dbl_horometro
                    End If
                    ' The column names id_documento.ot and id_catalogo.tempario contain a dot and
                    ' must match the result set exactly. The matching fields and update parameters
                    ' use an underscore instead.
                    If v_dtr_registro.Item("id_documento.ot").GetType.ToString <> "System.DBNull" Then
                        a_int_id_documento_ot = CInt(v_dtr_registro.Item("id_documento.ot"))
                        m_int_id_documento_ot = a_int_id_documento_ot
                    End If
                    If v_dtr_registro.Item("id_contratoEquipo").GetType.ToString <> "System.DBNull" Then
                        a_int_id_contratoEquipo = CInt(v_dtr_registro.Item("id_contratoEquipo"))
                        m_int_id_contratoEquipo = a_int_id_contratoEquipo
                    End If
                    If v_dtr_registro.Item("id_contratoDetalleVisita").GetType.ToString <> "System.DBNull" Then
                        a_int_id_contratoDetalleVisita = CInt(v_dtr_registro.Item("id_contratoDetalleVisita"))
                        m_int_id_contratoDetalleVisita = a_int_id_contratoDetalleVisita
                    End If
                    If v_dtr_registro.Item("id_catalogo.tempario").GetType.ToString <> "System.DBNull" Then
                        a_int_id_catalogo_tempario = CInt(v_dtr_registro.Item("id_catalogo.tempario"))
                        m_int_id_catalogo_tempario = a_int_id_catalogo_tempario
                    End If
                    If v_dtr_registro.Item("esPorTrabajo").GetType.ToString <> "System.DBNull" Then
                        a_bol_esPorTrabajo = CBool(v_dtr_registro.Item("esPorTrabajo"))
                        m_bol_esPorTrabajo = a_bol_esPorTrabajo
                    End If
                    If v_dtr_registro.Item("correoRecordatorio").GetType.ToString <> "System.DBNull" Then
                        a_str_correoRecordatorio = CStr(v_dtr_registro.Item("correoRecordatorio"))
                        m_str_correoRecordatorio = a_str_correoRecordatorio
                    End If
                    If v_dtr_registro.Item("presupuesto").GetType.ToString <> "System.DBNull" Then
                        a_dbl_presupuesto = CDbl(v_dtr_registro.Item("presupuesto"))
                        m_dbl_presupuesto = a_dbl_presupuesto
                    End If
                    If v_dtr_registro.Item("id_configContrato").GetType.ToString <> "System.DBNull" Then
                        a_int_id_configContrato = CInt(v_dtr_registro.Item("id_configContrato"))
                        m_int_id_configContrato = a_int_id_configContrato
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here before the wrapped exception leaves the constructor.
                ' The Finally block checks IsClosed again, so the reader is not closed twice.
                If v_dtr_registro IsNot Nothing Then
                    If Not v_dtr_registro.IsClosed Then
                        v_dtr_registro.Close()
                    End If
                End If
                ' The prefix is the runtime type name, so a subclass instance would report its own
                ' class name.
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
            Finally
                If v_dtr_registro IsNot Nothing Then
                    If Not v_dtr_registro.IsClosed Then
                        v_dtr_registro.Close()
                    End If
                End If
            End Try
        End Sub
#End Region

        '************METODOS TRANSACCIONALES *******************************
#Region "Transacciones"

        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String

            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("upd_cnt_visitaFija")
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, a_int_id)

            ' Each comparison is exact. A Double that differs only in a tiny fraction, or a Date
            ' that differs by milliseconds, counts as changed. In VB a String set to Nothing
            ' compares equal to an empty string, so it is not sent.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(v_dtc_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_visitaFija <> m_str_visitaFija Then
                m_db.AddInParameter(v_dtc_comando, "@p_visitaFija", DbType.String, a_str_visitaFija)
            End If
            If a_str_visitaFija_codigo <> m_str_visitaFija_codigo Then
                m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_codigo", DbType.String, a_str_visitaFija_codigo)
            End If
            If a_dat_fecha_ff <> m_dat_fecha_ff Then
                m_db.AddInParameter(v_dtc_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            End If
            If a_dat_fechaCreada_ff <> m_dat_fechaCreada_ff Then
                m_db.AddInParameter(v_dtc_comando, "@p_fechaCreada_ff", DbType.DateTime, a_dat_fechaCreada_ff)
            End If
            If a_dbl_horometro <> m_dbl_horometro Then
                m_db.AddInParameter(v_dtc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
            End If
            If a_int_id_documento_ot <> m_int_id_documento_ot Then
                m_db.AddInParameter(v_dtc_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
            End If
            If a_int_id_contratoEquipo <> m_int_id_contratoEquipo Then
                m_db.AddInParameter(v_dtc_comando, "@p_id_contratoEquipo", DbType.Int32, a_int_id_contratoEquipo)
            End If
            If a_int_id_contratoDetalleVisita <> m_int_id_contratoDetalleVisita Then
                m_db.AddInParameter(v_dtc_comando, "@p_id_contratoDetalleVisita", DbType.Int32, a_int_id_contratoDetalleVisita)
            End If
            If a_int_id_catalogo_tempario <> m_int_id_catalogo_tempario Then
                m_db.AddInParameter(v_dtc_comando, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
            End If
            If a_bol_esPorTrabajo <> m_bol_esPorTrabajo Then
                m_db.AddInParameter(v_dtc_comando, "@p_esPorTrabajo", DbType.Boolean, a_bol_esPorTrabajo)
            End If
            If a_str_correoRecordatorio <> m_str_correoRecordatorio Then
                m_db.AddInParameter(v_dtc_comando, "@p_correoRecordatorio", DbType.String, a_str_correoRecordatorio)
            End If
            If a_dbl_presupuesto <> m_dbl_presupuesto Then
                m_db.AddInParameter(v_dtc_comando, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
            End If
            If a_int_id_configContrato <> m_int_id_configContrato Then
                m_db.AddInParameter(v_dtc_comando, "@p_id_configContrato", DbType.Int32, a_int_id_configContrato)
            End If


            ' Sent on every call, even when no field changed, in which case the command holds only
            ' @p_id and this user id.
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction, the command runs on that transaction's connection and the
                ' caller decides whether to commit. Without one, Enterprise Library opens and
                ' closes a connection for this single call.
                If Not p_trn Is Nothing Then
                    v_int_resultado = m_db.ExecuteNonQuery(v_dtc_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(v_dtc_comando)
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Inserts the record through ins_cnt_visitaFija with each a_ field except active and the
        ''' _aux strings, after storing p_str_uid and p_str_eid on the instance. On success it
        ''' stores the id from the first returned row in a_int_id and returns an empty string. If no
        ''' row comes back it returns "No se insertó el registro"; if an exception occurs it returns
        ''' the message. The m_ snapshot fields other than uid and eid stay as they were.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String

            ' m_db is Nothing after deserialization because the field is NonSerialized. This is
            ' the only instance method that rebuilds it.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim v_dtr_registro As SqlClient.SqlDataReader = Nothing

            Dim v_dtc_comando As DbCommand
            Dim v_str_resultado As String = ""

            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija")

            ' uid and eid are kept on the instance before the call, so f_str_getUid and
            ' f_str_getEid return them even if the insert then fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija", DbType.String, a_str_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_codigo", DbType.String, a_str_visitaFija_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            m_db.AddInParameter(v_dtc_comando, "@p_fechaCreada_ff", DbType.DateTime, a_dat_fechaCreada_ff)
            m_db.AddInParameter(v_dtc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
            m_db.AddInParameter(v_dtc_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
            m_db.AddInParameter(v_dtc_comando, "@p_id_contratoEquipo", DbType.Int32, a_int_id_contratoEquipo)
            m_db.AddInParameter(v_dtc_comando, "@p_id_contratoDetalleVisita", DbType.Int32, a_int_id_contratoDetalleVisita)
            m_db.AddInParameter(v_dtc_comando, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
            m_db.AddInParameter(v_dtc_comando, "@p_esPorTrabajo", DbType.Boolean, a_bol_esPorTrabajo)
            m_db.AddInParameter(v_dtc_comando, "@p_correoRecordatorio", DbType.String, a_str_correoRecordatorio)
            m_db.AddInParameter(v_dtc_comando, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
            m_db.AddInParameter(v_dtc_comando, "@p_id_configContrato", DbType.Int32, a_int_id_configContrato)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    v_dtr_registro = CType(m_db.ExecuteReader(v_dtc_comando, p_trn), SqlClient.SqlDataReader)
                Else
                    v_dtr_registro = CType(m_db.ExecuteReader(v_dtc_comando), SqlClient.SqlDataReader)
                End If
                ' The new id is read from a column named id in the first row. If that column is
                ' missing or NULL, the lookup or CInt throws and the message becomes the result,
                ' and a_int_id keeps its previous value.
                If v_dtr_registro.Read Then
                    a_int_id = CInt(v_dtr_registro.Item("id"))
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If v_dtr_registro IsNot Nothing Then
                    If Not v_dtr_registro.IsClosed Then
                        v_dtr_registro.Close()
                    End If
                End If
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Runs act_cnt_visitaFija with the current a_int_id, a_bol_active and modifying user,
        ''' whatever the m_ snapshot holds. Returns an empty string on success. On failure it
        ''' returns the type name, the method name and the error message.
        ''' </summary>
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("act_cnt_visitaFija")
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(v_dtc_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = m_db.ExecuteNonQuery(v_dtc_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(v_dtc_comando)
                End If
            Catch ex As Exception
                v_str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Shared form of f_strActivar for callers that hold only text values. The id string goes
        ''' through CInt. The active string maps "0" to False and any other value, including an
        ''' empty string or "false", to True. p_trn has no default but may be Nothing to run without
        ''' a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""
            Dim med_db As Database
            med_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim v_dtc_comando As DbCommand
            v_dtc_comando = med_db.GetSqlStringCommand("act_cnt_visitaFija")
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric id such as "abc" throws to the caller
            ' instead of coming back as text. A value like "12.6" is rounded to 13.
            med_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            med_db.AddInParameter(v_dtc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            med_db.AddInParameter(v_dtc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = med_db.ExecuteNonQuery(v_dtc_comando, p_trn)
                Else
                    v_int_resultado = med_db.ExecuteNonQuery(v_dtc_comando)
                End If
            Catch ex As Exception
                ' This error text starts with " - f_strActivarXID : " and does not include the
                ' type name, unlike f_strActivar.
                v_str_resultado = " - f_strActivarXID : " & ex.Message
            End Try
            Return v_str_resultado
        End Function

#End Region


        '************METODOS DATATABLE PARA INTERFAZ WEB ****************************
#Region "Datatable"

        '**********************************************
        '* DATATABLE QUE SATISFACE UN CRITERIO DE BÚSQUEDA
        '**********************************************
        '/** Obtener un datatable de registros ordenados por un criterio q satisfacen 
        ' * un criterio de búsqueda 
        ' *
        ' * @param string $p_str_filtro filtro de datos
        ' * @param string $p_str_ordenar criterio de ordenación
        ' * @param string $p_str_campos campos para mostrar en la tabla
        ' * @return datatable $datos datos localizados ordenados por un criterio q satisfacen 
        ' * un criterio de búsqueda
        ' * de la forma array(0=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM')0,
        ' *                  ... 
        ' *               N=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM')
        ' */
        Public Shared Function f_dttcnt_visitaFijas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

            ' Returns cnt_visitaFija rows from one of two list procedures as a table named
            ' cnt_visitaFija. Any failure, including no result set, is rethrown with the method
            ' name.
            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)
            ' An empty eid selects sel_cnt_visitaFijas with no @p_eid; any other value selects the
            ' _m procedure and passes the eid. Filter, order and field list are each added only
            ' when non-empty, so between zero and four parameters are sent. For example, eid "",
            ' filter "x", order "" and fields "" send only @p_filtro.
            If p_str_eid = "" Then
                v_dtc_comando = med_db.GetSqlStringCommand("sel_cnt_visitaFijas")
            Else
                v_dtc_comando = med_db.GetSqlStringCommand("sel_cnt_visitaFijas_m")
                med_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                med_db.AddInParameter(v_dtc_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                med_db.AddInParameter(v_dtc_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                med_db.AddInParameter(v_dtc_comando, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "cnt_visitaFija"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcnt_visitaFijas : " & ex.Message)
            End Try


        End Function

        '**********************************************
        '* LISTA DE DATOS PARA SER PRESENTADOS EN LISTAS DE USUARIO
        '**********************************************
        '/**
        ' * Obtener los registros ordenados por un criterio para ser 
        ' * presentados en un control de Lista, Combo o DropDownList 
        ' *
        ' *
        ' * @return datatable $datos datos localizados ordenados por un criterio 
        ' * compuestos por value y display adecuados para ser desplegados en una
        ' * lista de opciones
        ' * de la forma array(0=>array('value'=>'value_0','display'=>'display_campo_0')
        ' *              1=>array('value'=>'value_1','display'=>'display_campo_1')
        ' *                  ...
        ' *             N=>array('value'=>'value_N','display'=>'display_campo_N'))
        ' */

        Public Shared Function f_dttListacnt_visitaFijas(ByVal p_str_eid As String) As DataTable

            ' Makes the same eid choice as f_dttcnt_visitaFijas, here between lis_cnt_visitaFijas
            ' and lis_cnt_visitaFijas_m, with no other parameters. Returns the first table named
            ' cnt_visitaFija, or rethrows failures with the method name.
            Dim v_dts_datos As New DataSet
            Dim v_dtc_comando As DbCommand

            Dim v_conexion As conexion
            Dim med_db As Database


            v_conexion = New conexion
            med_db = v_conexion.CrearBaseDatos(v_conexion.f_str_cadenaConexion)
            If p_str_eid = "" Then
                v_dtc_comando = med_db.GetSqlStringCommand("lis_cnt_visitaFijas")
            Else
                v_dtc_comando = med_db.GetSqlStringCommand("lis_cnt_visitaFijas_m")
                med_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            Try
                v_dts_datos = med_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "cnt_visitaFija"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacnt_visitaFijas : " & ex.Message)
            End Try

        End Function
#End Region

        '************ENLACES EXTERNOS******************************************
#Region "Enlaces"
        ''' <summary>
        ''' Fills the five _aux display strings for the current a_int_id from
        ''' reg_cnt_visitaFija_aux. Values are copied only when the result has exactly one table
        ''' with exactly one row; zero or several rows leave the previous _aux values without error.
        ''' Call it after a_int_id is set, for example after the id constructor or a successful
        ''' f_strInsertar.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim v_dts_datos As New DataSet


            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("reg_cnt_visitaFija_aux")
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, a_int_id)

            Try
                v_dts_datos = m_db.ExecuteDataSet(v_dtc_comando)

                If v_dts_datos.Tables.Count = 1 Then
                    If v_dts_datos.Tables(0).Rows.Count = 1 Then
                        ' A NULL in any of these columns makes CStr throw. Columns assigned before
                        ' it keep their new values and later ones do not, and the error is
                        ' rethrown with the type and method name.
                        a_str_documento_ot_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("documento_ot"))
                        a_str_contratoEquipo_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("contratoEquipo"))
                        a_str_contratoDetalleVisita_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("contratoDetalleVisita"))
                        a_str_catalogo_tempario_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("catalogo_tempario"))
                        a_str_configContrato_aux = CStr(v_dts_datos.Tables(0).Rows(0).Item("configContrato"))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try

        End Sub
#End Region

        '************DESENLACES EXTERNOS******************************************
#Region "Desenlaces"
        '**********************************************
        '* DESENLACE corrimientoVisitaFija
        '**********************************************
        '/**
        ' * Obtener el conjunto de registros corrimientoVisitaFija
        ' * asociados a un cnt_visitaFija
        ' * q satisfacen la condición cnt_visitaFija_corrimientoVisitaFija.id_visitaFija = cnt_visitaFija.id

        ' *
        ' * @param string $p_str_eid identificador externo de la base de datos
        ' * para conexiones remotas
        ' * @return datatable $datos datos localizados corrimientoVisitaFija
        ' * asociados a un cnt_visitaFija
        ' * q satisfacen la condición cnt_visitaFija_corrimientoVisitaFija.id_visitaFija = cnt_visitaFija.id
        ' * de la forma array(0=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM')
        ' *                  ... 
        ' *               N=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM'))
        ' */

        Public Function f_dtt_corrimientoVisitaFijas(ByVal p_str_eid As String) As DataTable

            ' Lists the corrimientoVisitaFija rows for this visit through
            ' sel_cnt_corrimientoVisitaFijasXvisitaFija, or its _m form with @p_eid when the eid
            ' is non-empty, keyed by a_int_id. If a_int_id is still 0, id 0 is queried. The result
            ' table is renamed cnt_visitaFija.
            Dim v_dts_datos As New DataSet

            Dim v_dtc_comando As DbCommand
            If p_str_eid = "" Then
                v_dtc_comando = m_db.GetSqlStringCommand("sel_cnt_corrimientoVisitaFijasXvisitaFija")
            Else
                v_dtc_comando = m_db.GetSqlStringCommand("sel_cnt_corrimientoVisitaFijasXvisitaFija_m")
                m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id_visitaFija", DbType.Int32, a_int_id)
            Try
                v_dts_datos = m_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "cnt_visitaFija"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_dttcorrimientoVisitaFija : " & ex.Message)
            End Try


        End Function
        '**********************************************
        '* DESENLACE visitaFijas_catalogo
        '**********************************************
        ''/**
        ' * Obtener el conjunto de registros visitas_catalogo
        ' * asociados a un cnt_visitaFija a través de la condición
        ' * de asociación N:M visitaFija_catalogo = visita.catalogo
        ' * tabla o registro bridge de relación cnt_visitaFija_catalogos


        ' * 
        ' * @param string $p_str_eid identificador externo de la base de datos
        ' * para conexiones remotas
        ' * @return datatable $datos datos localizados visitas_catalogo
        ' * asociados a un cnt_visitaFija a través de la condición
        ' * de asociación N:M visitaFija_catalogo = visita.catalogo
        ' * tabla o registro bridge CONT_visitaFija_catalogos
        ' * de la forma array(0=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM')
        ' *                  ... 
        ' *               N=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM'))
        ' */
        Public Function f_dtt_visitaFija_catalogos(ByVal p_str_eid As String) As DataTable

            ' Same pattern for the catalogue rows of this visit through
            ' sel_cnt_visitaFija_catalogosXvisitaFija or its _m form, keyed by a_int_id and
            ' returned as a table named cnt_visitaFija.
            Dim v_dts_datos As New DataSet

            Dim v_dtc_comando As DbCommand
            If p_str_eid = "" Then
                v_dtc_comando = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogosXvisitaFija")
            Else
                v_dtc_comando = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogosXvisitaFija_m")
                m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id_visitaFija", DbType.Int32, a_int_id)
            Try
                v_dts_datos = m_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "cnt_visitaFija"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_dttvisitaFija_catalogo : " & ex.Message)
            End Try


        End Function
        '**********************************************
        '* DESENLACE diagnosticosAlternos
        '**********************************************
        '/**
        ' * Obtener el conjunto de registros diagnosticosAlternos
        ' * asociados a un cnt_visitaFija
        ' * q satisfacen la condición cnt_visitaFija_diagnosticosAlternos.id_visitaFija = cnt_visitaFija.id

        ' *
        ' * @param string $p_str_eid identificador externo de la base de datos
        ' * para conexiones remotas
        ' * @return datatable $datos datos localizados diagnosticosAlternos
        ' * asociados a un cnt_visitaFija
        ' * q satisfacen la condición cnt_visitaFija_diagnosticosAlternos.id_visitaFija = cnt_visitaFija.id
        ' * de la forma array(0=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM')
        ' *                  ... 
        ' *               N=>array('nombre_campo1'=>'valor_campo1',...,'nombre_campoM'=>'valor_campoM'))
        ' */

        Public Function f_dtt_digoAlternos(ByVal p_str_eid As String) As DataTable

            ' Runs sel_esXvisitaFija, or sel_esXvisitaFija_m with @p_eid when the eid is
            ' non-empty, for the current a_int_id. Returns the first table named cnt_visitaFija
            ' and rethrows failures with the type name and method label.
            Dim v_dts_datos As New DataSet

            Dim v_dtc_comando As DbCommand
            If p_str_eid = "" Then
                v_dtc_comando = m_db.GetSqlStringCommand("sel_esXvisitaFija")
            Else
                v_dtc_comando = m_db.GetSqlStringCommand("sel_esXvisitaFija_m")
                m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_dtc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_dtc_comando, "@p_id_visitaFija", DbType.Int32, a_int_id)
            Try
                v_dts_datos = m_db.ExecuteDataSet(v_dtc_comando)
                v_dts_datos.Tables(0).TableName = "cnt_visitaFija"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_dttdigoAlterno : " & ex.Message)
            End Try


        End Function

#End Region

#Region " Transacciones Auxiliares "

        ''' <summary>
        ''' Calls ins_cnt_visitaFija_aux with a uid and text values for the visit, its code and its
        ''' related records, all passed as strings; no instance field is read. It returns the
        ''' v_count column from the first row of the last result table, so only the final result set
        ''' the procedure returns is read. Any exception becomes the result text. It builds the same
        ''' command and parameters as f_strInsertar_cnt_visitaFija_aux.
        ''' </summary>
        Public Function f_strActualizar_cnt_visitaFija_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_visitaFija As String, _
        ByVal p_str_visitaFija_codigo As String, _
        ByVal p_str_visitaFija_documento_ot_documento_ot As String, _
        ByVal p_str_visitaFija_contratoEquipo_contratoEquipo As String, _
        ByVal p_str_visitaFija_contratoEquipo_contratoEquipo_codigo As String, _
        ByVal p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita As String, _
        ByVal p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo As String, _
        ByVal p_str_visitaFija_catalogo_tempario_catalogo_tempario As String _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_aux")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija", DbType.String, p_str_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_codigo", DbType.String, p_str_visitaFija_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_documento_ot_documento_ot", DbType.String, p_str_visitaFija_documento_ot_documento_ot)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoEquipo_contratoEquipo", DbType.String, p_str_visitaFija_contratoEquipo_contratoEquipo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoEquipo_contratoEquipo_codigo", DbType.String, p_str_visitaFija_contratoEquipo_contratoEquipo_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoDetalleVisita_contratoDetalleVisita", DbType.String, p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo", DbType.String, p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_tempario_catalogo_tempario", DbType.String, p_str_visitaFija_catalogo_tempario_catalogo_tempario)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                ' For example, if the procedure returns three result sets, Tables(2).Rows(0) is
                ' read. With no tables, Count - 1 is -1 and the index throws; with an empty last
                ' table, Rows(0) throws. Both cases end in the Catch.
                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))

                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Builds the same ins_cnt_visitaFija_aux command with the same parameters as
        ''' f_strActualizar_cnt_visitaFija_aux. It returns v_count from the last result table, or
        ''' the exception message.
        ''' </summary>
        Public Function f_strInsertar_cnt_visitaFija_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_visitaFija As String, _
        ByVal p_str_visitaFija_codigo As String, _
        ByVal p_str_visitaFija_documento_ot_documento_ot As String, _
        ByVal p_str_visitaFija_contratoEquipo_contratoEquipo As String, _
        ByVal p_str_visitaFija_contratoEquipo_contratoEquipo_codigo As String, _
        ByVal p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita As String, _
        ByVal p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo As String, _
        ByVal p_str_visitaFija_catalogo_tempario_catalogo_tempario As String _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_aux")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija", DbType.String, p_str_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_codigo", DbType.String, p_str_visitaFija_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_documento_ot_documento_ot", DbType.String, p_str_visitaFija_documento_ot_documento_ot)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoEquipo_contratoEquipo", DbType.String, p_str_visitaFija_contratoEquipo_contratoEquipo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoEquipo_contratoEquipo_codigo", DbType.String, p_str_visitaFija_contratoEquipo_contratoEquipo_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoDetalleVisita_contratoDetalleVisita", DbType.String, p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo", DbType.String, p_str_visitaFija_contratoDetalleVisita_contratoDetalleVisita_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_tempario_catalogo_tempario", DbType.String, p_str_visitaFija_catalogo_tempario_catalogo_tempario)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))
                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
#End Region

#Region " Transacciones Para visita.catalogo "


        ''' <summary>
        ''' Writes one cnt_visitaFija_catalogo row through ins_cnt_visitaFija_catalogo, taking every
        ''' value from the arguments, including both user ids; no instance field is read. Returns
        ''' v_count from the first row of the last result table, or the exception message. It builds
        ''' exactly the same command as f_strInsertar_cnt_visitaFija_catalogo.
        ''' </summary>
        Public Function f_strActualizar_cnt_visitaFija_catalogo( _
        ByVal p_int_id As Integer, _
        ByVal p_str_uid As String, _
        ByVal p_str_eid As String, _
        ByVal p_int_id_usuario_modifico As Integer, _
        ByVal p_int_id_usuario_creo As Integer, _
        ByVal p_str_fechaCreacion As String, _
        ByVal p_str_visitaFija_catalogo As String, _
        ByVal p_dbl_cantidad As Double, _
        ByVal p_dbl_precio As Double, _
        ByVal p_int_id_visitaFija As Integer, _
        ByVal p_int_id_catalogo As Integer _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The creation date travels as text, so its format has to be one the procedure can
            ' convert.
            m_db.AddInParameter(v_dtc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo", DbType.String, p_str_visitaFija_catalogo)
            m_db.AddInParameter(v_dtc_comando, "@p_cantidad", DbType.Double, p_dbl_cantidad)
            m_db.AddInParameter(v_dtc_comando, "@p_precio", DbType.Double, p_dbl_precio)
            m_db.AddInParameter(v_dtc_comando, "@p_id_visitaFija", DbType.Int32, p_int_id_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))

                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Builds the same ins_cnt_visitaFija_catalogo command as
        ''' f_strActualizar_cnt_visitaFija_catalogo, entirely from its arguments. It returns v_count
        ''' from the last result table, or the exception message.
        ''' </summary>
        Public Function f_strInsertar_cnt_visitaFija_catalogo( _
        ByVal p_int_id As Integer, _
        ByVal p_str_uid As String, _
        ByVal p_str_eid As String, _
        ByVal p_int_id_usuario_modifico As Integer, _
        ByVal p_int_id_usuario_creo As Integer, _
        ByVal p_str_fechaCreacion As String, _
        ByVal p_str_visitaFija_catalogo As String, _
        ByVal p_dbl_cantidad As Double, _
        ByVal p_dbl_precio As Double, _
        ByVal p_int_id_visitaFija As Integer, _
        ByVal p_int_id_catalogo As Integer _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_dtc_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(v_dtc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(v_dtc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo", DbType.String, p_str_visitaFija_catalogo)
            m_db.AddInParameter(v_dtc_comando, "@p_cantidad", DbType.Double, p_dbl_cantidad)
            m_db.AddInParameter(v_dtc_comando, "@p_precio", DbType.Double, p_dbl_precio)
            m_db.AddInParameter(v_dtc_comando, "@p_id_visitaFija", DbType.Int32, p_int_id_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))
                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
#End Region

#Region " Transacciones Auxiliares "

        ''' <summary>
        ''' Passes a uid and four text values for the visit and the catalogue entry, each with its
        ''' code, to ins_cnt_visitaFija_catalogo_aux. Returns v_count from the first row of the last
        ''' result table, or the exception message when anything fails.
        ''' </summary>
        Public Function f_strActualizar_cnt_visitaFija_catalogo_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_visitaFija_catalogo_visitaFija_visitaFija As String, _
        ByVal p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo As String, _
        ByVal p_str_visitaFija_catalogo_catalogo_catalogo As String, _
        ByVal p_str_visitaFija_catalogo_catalogo_catalogo_codigo As String _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo_aux")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_visitaFija_visitaFija", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_visitaFija_visitaFija_codigo", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_catalogo_catalogo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))

                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Builds the same ins_cnt_visitaFija_catalogo_aux command as
        ''' f_strActualizar_cnt_visitaFija_catalogo_aux. It returns v_count from the last result
        ''' table, or the exception message.
        ''' </summary>
        Public Function f_strInsertar_cnt_visitaFija_catalogo_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_visitaFija_catalogo_visitaFija_visitaFija As String, _
        ByVal p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo As String, _
        ByVal p_str_visitaFija_catalogo_catalogo_catalogo As String, _
        ByVal p_str_visitaFija_catalogo_catalogo_catalogo_codigo As String _
        ) As String

            Dim v_str_resultado As String = ""
            Dim v_dts_resultado As New DataSet

            Dim v_dtc_comando As DbCommand
            v_dtc_comando = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo_aux")
            v_dtc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_dtc_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_visitaFija_visitaFija", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_visitaFija_visitaFija_codigo", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_catalogo_catalogo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo)
            m_db.AddInParameter(v_dtc_comando, "@p_visitaFija_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo)
            Try

                v_dts_resultado = m_db.ExecuteDataSet(v_dtc_comando)

                v_str_resultado = CStr(v_dts_resultado.Tables(v_dts_resultado.Tables.Count - 1).Rows(0).Item("v_count"))
                v_dts_resultado.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
#End Region

        '************PROPIEDADES PRIVADAS **********************************
#Region "Propiedades Privadas"
        ''' <summary>
        ''' Snapshot of the values loaded by the id constructor. f_strActualizar compares each a_
        ''' field with its m_ twin to decide which parameters to send. Apart from uid and eid, only
        ''' the id constructor writes these fields.
        ''' </summary>
        Dim m_int_id As Integer = 0
        Dim m_bol_active As Boolean = True
        Dim m_str_visitaFija As String = ""
        Dim m_str_visitaFija_codigo As String = ""
        Dim m_dat_fecha_ff As Date = Now
        Dim m_dat_fechaCreada_ff As Date = Now
        Dim m_dbl_horometro As Double = 0.0
        Dim m_int_id_documento_ot As Integer = 0
        Dim m_str_documento_ot_aux As String = ""
        Dim m_int_id_contratoEquipo As Integer = 0
        Dim m_str_contratoEquipo_aux As String = ""
        Dim m_int_id_contratoDetalleVisita As Integer = 0
        Dim m_str_contratoDetalleVisita_aux As String = ""
        Dim m_int_id_catalogo_tempario As Integer = 0
        Dim m_str_catalogo_tempario_aux As String = ""
        Dim m_bol_esPorTrabajo As Boolean = False
        Dim m_str_correoRecordatorio As String = ""
        Dim m_dbl_presupuesto As Double = 0.0
        Dim m_int_id_configContrato As Integer = 0
        Dim m_str_configContrato_aux As String = ""
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        ''' <summary>
        ''' Set only by the constructors, and there is no setter, so the acting user stays fixed for
        ''' the life of the instance.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Built from the connection string whenever an instance is created, before any constructor
        ''' body runs. NonSerialized keeps it out of serialization, so a deserialized instance has
        ''' Nothing here until f_strInsertar rebuilds it.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

#End Region

    End Class
End Namespace
