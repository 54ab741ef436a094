' Reads and writes one alquiler record through SQL Server stored procedures, using an Enterprise
' Library Database built from the connection string in conexion. The loading constructor fills the
' public a_ working fields and the private m_ copies from one row. f_strActualizar then sends only
' the a_ fields that differ from those copies, while f_strInsertar sends every field and reads
' back the new id. Activation works either on an instance or by id through a shared method, and
' shared and instance queries return DataTables, optionally scoped by an eid value. Write methods
' return an empty string on success and error text on failure, while the read methods throw
' wrapped exceptions.
Imports capadatos.samm_datos
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos


    ''' <summary>
    ''' Serialization carries both the a_ working values and the m_ copies, so a deserialized
    ''' instance still sends only the changed fields on its next f_strActualizar.
    ''' </summary>
    <Serializable> _
    Public Class equ_alquiler

        
            ''' <summary>
            ''' The public a_ fields are the values callers read and edit. f_strInsertar,
            ''' f_strActualizar and f_strActivar take what they send from these fields, and the
            ''' loading constructor fills them from the database.
            ''' </summary>
            Public a_int_id As Integer = 0
            Public a_bol_active As Boolean = True
        Public a_str_alquiler As String = ""
        Public a_str_alquiler_codigo As String = ""
            ''' <summary>
            ''' Both date fields start at the same declared default. f_strInsertar sends that
            ''' default unchanged unless the caller sets a date first.
            ''' </summary>
            Public a_dat_fechaCompromiso_ff As Date = #1/1/1900#
            Public a_int_id_documento As Integer = 0
            ''' <summary>
            ''' The _aux strings are display texts filled only by f_str_enlazarAuxiliares. Neither
            ''' insert nor update sends them.
            ''' </summary>
            Public a_str_documento_aux As String = ""
            Public a_int_id_sucursal As Integer = 0
            Public a_str_sucursal_aux As String = ""
            Public a_int_id_tercero As Integer = 0
            Public a_str_tercero_aux As String = ""
            Public a_int_id_subtipoDocumento As Integer = 0
            Public a_str_subtipoDocumento_aux As String = ""
            Public a_dat_fechaFin_ff As Date = #1/1/1900#
            ''' <summary>
            ''' mesVencido starts True, so a new record is inserted with True unless the caller
            ''' clears it.
            ''' </summary>
            Public a_bol_mesVencido As Boolean = True
            Public a_int_alquiler_numero As Integer = 0
        Public a_str_observaciones As String = ""


        ''' <summary>
        ''' These m_ copies are set by the loading constructor and refreshed after a successful
        ''' update. An insert does not refresh them, so after an insert they still hold the values
        ''' first read or their declared defaults.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_alquiler As String = ""
        Private m_str_alquiler_codigo As String = ""
        Private m_dat_fechaCompromiso_ff As Date = #1/1/1900#
        Private m_int_id_documento As Integer = 0
        Private m_str_documento_aux As String = ""
        Private m_int_id_sucursal As Integer = 0
        Private m_str_sucursal_aux As String = ""
        Private m_int_id_tercero As Integer = 0
        Private m_str_tercero_aux As String = ""
        Private m_int_id_subtipoDocumento As Integer = 0
        Private m_str_subtipoDocumento_aux As String = ""
        Private m_dat_fechaFin_ff As Date = #1/1/1900#
        Private m_bol_mesVencido As Boolean = True
        Private m_int_alquiler_numero As Integer = 0
        Private m_str_observaciones As String = ""

        ''' <summary>
        ''' uid and eid have no a_ counterpart. They are set only by the loading constructor or
        ''' f_strInsertar and are read through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id passed to a constructor is sent as the modifier on every write, and also as
        ''' the creator on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0


        ''' <summary>
        ''' Excluded from serialization, so a deserialized instance has m_db = Nothing.
        ''' f_strInsertar, f_strActualizar and f_strActivar rebuild it before use.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ''' <summary>
        ''' Returns the uid loaded from the row or passed to f_strInsertar. Before either has run it
        ''' is an empty string.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        ''' <summary>
        ''' Returns the eid loaded from the row or passed to f_strInsertar. Before either has run it
        ''' is an empty string.
        ''' </summary>
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        ''' <summary>
        ''' Returns the user id given to the constructor, which every write sends.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Builds an empty instance for inserting. All a_ and m_ fields keep their declared
        ''' defaults, and a_int_id stays 0 until f_strInsertar reads back the new id.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub

        ''' <summary>
        ''' Loads the row whose id is p_id. The m_db field initializer has already run before this
        ''' body, so the command can be built straight away.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            Dim dtr As SqlDataReader = Nothing
            ' The command text is the procedure name. Setting CommandType to StoredProcedure below
            ' makes the provider call it as a procedure instead of running it as SQL text.
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_equ_alquiler")

            cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
            

            Try
                dtr = m_db.ExecuteReader(cmd)
                ' When the procedure returns no row, nothing is assigned and no error is raised.
                ' a_int_id then stays 0, which is how a caller can tell that p_id was not found.
                If dtr.Read() Then                           'Cargar los datos en los campos de la clase.
                    
                        ' A column counts as null when its runtime type name is System.DBNull. A
                        ' null column leaves both the a_ and m_ field at its declared default, so
                        ' an unchanged null field is not sent by a later update.
                        If dtr("id").GetType().ToString() <> "System.DBNull" Then
                            ' Assigning the Object column value straight to a typed field relies
                            ' on late-bound conversion under Option Strict Off. A column type that
                            ' cannot convert raises an error, which the Catch below wraps.
                            a_int_id = dtr("id")
                            m_int_id = a_int_id
                        End If
                        ' uid and eid go only into the private fields, so callers see them through
                        ' f_str_getUid and f_str_getEid.
                        If dtr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = dtr("uid")
                        If dtr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = dtr("eid")
                        If dtr("active").GetType().ToString() <> "System.DBNull" Then
                            a_bol_active = dtr("active")
                            m_bol_active = a_bol_active
                        End If
                        If dtr("alquiler").GetType().ToString() <> "System.DBNull" Then
                            a_str_alquiler = dtr("alquiler")
                            m_str_alquiler = a_str_alquiler
                        End If
                        If dtr("alquiler_codigo").GetType().ToString() <> "System.DBNull" Then
                            a_str_alquiler_codigo = dtr("alquiler_codigo")
                            m_str_alquiler_codigo = a_str_alquiler_codigo
                        End If
                        If dtr("fechaCompromiso_ff").GetType().ToString() <> "System.DBNull" Then
                            a_dat_fechaCompromiso_ff = dtr("fechaCompromiso_ff")
                            m_dat_fechaCompromiso_ff = a_dat_fechaCompromiso_ff
                        End If
                        If dtr("id_documento").GetType().ToString() <> "System.DBNull" Then
                            a_int_id_documento = dtr("id_documento")
                            m_int_id_documento = a_int_id_documento
                        End If
                        If dtr("id_sucursal").GetType().ToString() <> "System.DBNull" Then
                            a_int_id_sucursal = dtr("id_sucursal")
                            m_int_id_sucursal = a_int_id_sucursal
                        End If
                        If dtr("id_tercero").GetType().ToString() <> "System.DBNull" Then
                            a_int_id_tercero = dtr("id_tercero")
                            m_int_id_tercero = a_int_id_tercero
                        End If
                        If dtr("id_subtipoDocumento").GetType().ToString() <> "System.DBNull" Then
                            a_int_id_subtipoDocumento = dtr("id_subtipoDocumento")
                            m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                        End If
                        If dtr("fechaFin_ff").GetType().ToString() <> "System.DBNull" Then
                            a_dat_fechaFin_ff = dtr("fechaFin_ff")
                            m_dat_fechaFin_ff = a_dat_fechaFin_ff
                        End If
                        If dtr("mesVencido").GetType().ToString() <> "System.DBNull" Then
                            a_bol_mesVencido = dtr("mesVencido")
                            m_bol_mesVencido = a_bol_mesVencido
                        End If
                        If dtr("alquiler_numero").GetType().ToString() <> "System.DBNull" Then
                            a_int_alquiler_numero = dtr("alquiler_numero")
                            m_int_alquiler_numero = a_int_alquiler_numero
                        End If
                        If dtr("observaciones").GetType().ToString() <> "System.DBNull" Then
                            a_str_observaciones = dtr("observaciones")
                            m_str_observaciones = a_str_observaciones
                        End If
                        
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing. The Finally block checks IsClosed again,
                ' so the reader is not closed twice.
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then
                        dtr.Close()
                    End If
                End If
                ' The new exception keeps only the original message, prefixed with the class name,
                ' and not the original exception itself.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then
                        dtr.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string on success or the exception message on failure. Errors raised
        ''' while building the command, before the Try, reach the caller as exceptions instead.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' m_db is Nothing after deserialization, so it is rebuilt from the connection string
            ' before use.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim result As Integer
            Dim resErr As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_equ_alquiler")

            cmd.CommandType = CommandType.StoredProcedure
            ' The id is always sent, but every other field goes only when its working a_ value
            ' differs from the m_ copy from load or the last update. The update procedure must therefore give
            ' each optional parameter a default, or SQL Server rejects the call.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            ' Worked case: a record is loaded with alquiler "A" and a caller sets a_str_alquiler
            ' to "B". The call then sends @p_id, @p_alquiler = "B" and @p_id_usuario_Modifico. A
            ' second call with no further edits sends only @p_id and the user id.
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_alquiler <> m_str_alquiler Then m_db.AddInParameter(cmd, "@p_alquiler", DbType.String, a_str_alquiler)
            If a_str_alquiler_codigo <> m_str_alquiler_codigo Then m_db.AddInParameter(cmd, "@p_alquiler_codigo", DbType.String, a_str_alquiler_codigo)
            If a_dat_fechaCompromiso_ff <> m_dat_fechaCompromiso_ff Then m_db.AddInParameter(cmd, "@p_fechaCompromiso_ff", DbType.DateTime, a_dat_fechaCompromiso_ff)
            If a_int_id_documento <> m_int_id_documento Then m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
            If a_int_id_sucursal <> m_int_id_sucursal Then m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            If a_int_id_tercero <> m_int_id_tercero Then m_db.AddInParameter(cmd, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
            If a_int_id_subtipoDocumento <> m_int_id_subtipoDocumento Then m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            If a_dat_fechaFin_ff <> m_dat_fechaFin_ff Then m_db.AddInParameter(cmd, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
            If a_bol_mesVencido <> m_bol_mesVencido Then m_db.AddInParameter(cmd, "@p_mesVencido", DbType.Boolean, a_bol_mesVencido)
            If a_int_alquiler_numero <> m_int_alquiler_numero Then m_db.AddInParameter(cmd, "@p_alquiler_numero", DbType.Int32, a_int_alquiler_numero)
            If a_str_observaciones <> m_str_observaciones Then m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)

            ' The modifying user is sent on every update, even when no field changed.
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                'Ejecutar la consulta
                If p_trn IsNot Nothing Then
                    ' With a transaction, the command runs on that transaction's connection, and
                    ' committing or rolling back stays with the caller.
                    result = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    result = m_db.ExecuteNonQuery(cmd)
                End If
                ' The m_ copies are refreshed only when ExecuteNonQuery did not throw. After a
                ' failure, a retry sends the same changed fields again. A transaction rolled back
                ' later still leaves the copies refreshed.
                m_bol_active = a_bol_active
                m_str_alquiler = a_str_alquiler
                m_str_alquiler_codigo = a_str_alquiler_codigo
                m_dat_fechaCompromiso_ff = a_dat_fechaCompromiso_ff
                m_int_id_documento = a_int_id_documento
                m_int_id_sucursal = a_int_id_sucursal
                m_int_id_tercero = a_int_id_tercero
                m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                m_dat_fechaFin_ff = a_dat_fechaFin_ff
                m_bol_mesVencido = a_bol_mesVencido
                m_int_alquiler_numero = a_int_alquiler_numero
                m_str_observaciones = a_str_observaciones

            Catch ex As Exception
                resErr = ex.Message
            End Try
            Return resErr
        End Function

        ''' <summary>
        ''' Inserts a new row from the a_ fields and sets a_int_id from the id the procedure
        ''' returns. Returns an empty string on success or error text on failure. The m_ copies stay
        ''' as they were, so on an instance built with New(userId), a following f_strActualizar
        ''' sends each field that differs from its declared default.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dtr As SqlDataReader = Nothing
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_equ_alquiler")
            Dim resErr As String = ""

            ' uid and eid are stored before the procedure runs, so they remain on the instance
            ' even when the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            cmd.CommandType = CommandType.StoredProcedure

            ' Neither a_int_id nor a_bol_active is sent, so the procedure decides both the new id
            ' and the initial active state.
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd, "@p_alquiler", DbType.String, a_str_alquiler)
            m_db.AddInParameter(cmd, "@p_alquiler_codigo", DbType.String, a_str_alquiler_codigo)
            m_db.AddInParameter(cmd, "@p_fechaCompromiso_ff", DbType.DateTime, a_dat_fechaCompromiso_ff)
            m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            m_db.AddInParameter(cmd, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
            m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
            m_db.AddInParameter(cmd, "@p_mesVencido", DbType.Boolean, a_bol_mesVencido)
            m_db.AddInParameter(cmd, "@p_alquiler_numero", DbType.Int32, a_int_alquiler_numero)
            m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)

            ' The same user id fills both the creator and the modifier parameter.
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    ' A reader is used instead of ExecuteNonQuery because the procedure returns
                    ' the new id as a result row.
                    dtr = m_db.ExecuteReader(cmd, p_trn)
                Else
                    dtr = m_db.ExecuteReader(cmd)
                End If

                If dtr.Read() Then
                    
                        ' A null id fails the Integer conversion, which lands in the Catch, and
                        ' the message is returned.
                        a_int_id = dtr("id")
                    
                Else
                    ' With no result row, this fixed text is returned and a_int_id keeps its
                    ' previous value.
                    resErr = "No se insertó el registro"
                End If
            Catch ex As Exception
                resErr = ex.Message
            Finally
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then
                        dtr.Close()
                    End If
                End If
            End Try

        Return resErr
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim result As Integer
            Dim resErr As String = ""

            Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_equ_alquiler")

            cmd.CommandType = CommandType.StoredProcedure

            ' Only the id, the flag and the user are sent, so edits in other a_ fields are not
            ' written by this call.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                'Ejecutar la consulta
                If p_trn IsNot Nothing Then
                    result = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    result = m_db.ExecuteNonQuery(cmd)
                End If

            Catch ex As Exception
                ' The error text is prefixed with the class and method name, while f_strActualizar
                ' returns the bare message.
                resErr = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return resErr
        End Function
        ''' <summary>
        ''' Shared form of f_strActivar for callers that hold only the id and the flag as strings.
        ''' It builds its own Database for each call. p_trn is required in the signature, but
        ''' Nothing runs the command without a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String,
                                    ByVal p_bol_active As String,
                                    ByVal p_int_idUsuario As Integer,
                                    ByVal p_trn As DbTransaction) As String

            Dim result As Integer
            Dim resErr As String = ""

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd As DbCommand = db.GetSqlStringCommand("act_equ_alquiler")

            cmd.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so an id that is not numeric throws to the caller instead
            ' of returning error text.
            db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other value, for example "false" or an
            ' empty string, becomes True.
            db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                'Ejecutar la consulta
                If p_trn IsNot Nothing Then
                    result = db.ExecuteNonQuery(cmd, p_trn)
                Else
                    result = db.ExecuteNonQuery(cmd)
                End If

            Catch ex As Exception
                resErr = " - f_strActivarXID : " + ex.Message
            End Try
            Return resErr
        End Function


        Public Shared Function f_dttequ_alquileres(ByVal p_str_filtro As String,
                                            ByVal p_str_orden As String,
                                            ByVal p_str_campos As String,
                                            ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            ' VB's = operator treats Nothing and "" as equal, so a Nothing eid also takes the
            ' unscoped branch.
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_equ_alquileres")
            Else
                cmd = db.GetSqlStringCommand("sel_equ_alquileres_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            ' An empty filter, order or field list is left out entirely, so the procedure falls
            ' back to its own defaults for these parameters. The strings are passed as parameter
            ' values, and how they are applied is up to the procedure.
            If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

            Try
                'Ejecutar la consulta
                result = db.ExecuteDataSet(cmd)
                ' The table is renamed so that callers and bindings can refer to it as
                ' "equ_alquiler", whatever name ExecuteDataSet gave it.
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)
            Catch ex As Exception
                ' Failures are rethrown with the function name prepended, and only the original
                ' message is kept.
                Throw New Exception("f_dttequ_alquileres : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same eid branching as f_dttequ_alquileres, but with no filter, order or field
        ''' parameters. It calls lis_equ_alquileres or its _m variant.
        ''' </summary>
        Public Shared Function f_dttListaequ_alquileres(ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_equ_alquileres")
            Else
                cmd = db.GetSqlStringCommand("lis_equ_alquileres_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            Try
                'Ejecutar la consulta
                result = db.ExecuteDataSet(cmd)
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaequ_alquileres : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Fills the four _aux display strings for the row a_int_id, so it must run after a load or
        ''' an insert. It uses m_db as it is, so on a deserialized instance one of the rebuilding
        ''' methods has to run first.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()


            Dim dts As New DataSet
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_equ_alquiler_aux")
            Dim resErr As String = ""

            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

            Try
                dts = m_db.ExecuteDataSet(cmd)
                ' The fields are written only when exactly one table with exactly one row comes
                ' back. Any other shape leaves the _aux strings unchanged and raises no error.
                If dts.Tables.Count = 1 Then
                    If dts.Tables(0).Rows.Count = 1 Then
                        a_str_documento_aux = dts.Tables(0).Rows(0).Item("documento")
                        a_str_sucursal_aux = dts.Tables(0).Rows(0).Item("sucursal")
                        a_str_tercero_aux = dts.Tables(0).Rows(0).Item("tercero")
                        a_str_subtipoDocumento_aux = dts.Tables(0).Rows(0).Item("subtipoDocumento")
                    End If
                End If
            Catch ex As Exception
                ' Errors are rethrown with the class and method name prefixed, instead of being
                ' returned as text like the write methods do.
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub
        Public Function f_dtt_pagoAlquileres(ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand

            If p_str_eid = "" Then
                ' The command text is passed as a procedure name unchanged, so the database must
                ' hold a procedure with exactly this name.
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (pagoAlquiler)esXalquiler")
            Else
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (pagoAlquiler)esXalquiler_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id_alquiler", DbType.Int32, a_int_id)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                ' Each of the four linked-row queries names its result table "equ_alquiler", the
                ' same name the list methods use.
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)

            Catch ex As Exception
            ' The message prefix reads f_dttpagoAlquiler, so error logs show that text instead of
            ' the method name.
            Throw New Exception(Me.GetType().Name + " - f_dttpagoAlquiler : " + ex.Message)
            End Try

        End Function
        Public Function f_dtt_detalleAlquileres(ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand

            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (detalleAlquiler)esXalquiler")
            Else
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (detalleAlquiler)esXalquiler_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id_alquiler", DbType.Int32, a_int_id)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)

            Catch ex As Exception
            ' The message prefix reads f_dttdetalleAlquiler, which is what appears in error logs.
            Throw New Exception(Me.GetType().Name + " - f_dttdetalleAlquiler : " + ex.Message)
            End Try

        End Function
        Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand

            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (trazabilidad)esXalquiler")
            Else
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (trazabilidad)esXalquiler_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id_alquiler", DbType.Int32, a_int_id)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)

            Catch ex As Exception
            ' The message prefix reads f_dtttrazabilidad, which is what appears in error logs.
            Throw New Exception(Me.GetType().Name + " - f_dtttrazabilidad : " + ex.Message)
            End Try

        End Function
        Public Function f_dtt_itemRentaSapes(ByVal p_str_eid As String) As DataTable

            Dim result As New DataSet
            Dim cmd As DbCommand

            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (itemRentaSap)esXalquiler")
            Else
                cmd = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (itemRentaSap)esXalquiler_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id_alquiler", DbType.Int32, a_int_id)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                result.Tables(0).TableName = "equ_alquiler"
                Return result.Tables(0)

            Catch ex As Exception
            ' The message prefix reads f_dttitemRentaSap, which is what appears in error logs.
            Throw New Exception(Me.GetType().Name + " - f_dttitemRentaSap : " + ex.Message)
            End Try

        End Function
        

        ''' <summary>
        ''' Passes all values as parameters and ignores the instance's a_ fields. It calls
        ''' ins_equ_alquiler_aux with the same parameters as f_strInsertar_equ_alquiler_aux, so both
        ''' methods behave the same way.
        ''' </summary>
        Public Function f_strActualizar_equ_alquiler_aux(ByVal p_str_uid As String,
                                       ByVal p_str_alquiler As String,
                                       ByVal p_str_alquiler_codigo As String,
                                       ByVal p_str_alquiler_documento_documento As String,
                                       ByVal p_str_alquiler_sucursal_sucursal As String,
                                       ByVal p_str_alquiler_sucursal_sucursal_codigo As String,
                                       ByVal p_str_alquiler_tercero_tercero As String,
                                       ByVal p_str_alquiler_tercero_tercero_codigo As String,
                                       ByVal p_str_alquiler_tercero_tercero_nit As String,
                                       ByVal p_str_alquiler_tercero_tercero_nombreCorto As String,
                                       ByVal p_str_alquiler_subtipoDocumento_subtipoDocumento As String,
                                       ByVal p_str_alquiler_subtipoDocumento_subtipoDocumento_codigo As String,
                                       ByVal p_int_alquiler_numero As Integer
                                    ) As String


            Dim result As New DataSet
            Dim resErr As String = ""
            ' m_db is used without the Nothing check that the other write methods make.
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_equ_alquiler_aux")

            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_alquiler", DbType.String, p_str_alquiler)
            m_db.AddInParameter(cmd, "@p_alquiler_codigo", DbType.String, p_str_alquiler_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_documento_documento", DbType.String, p_str_alquiler_documento_documento)
            m_db.AddInParameter(cmd, "@p_alquiler_sucursal_sucursal", DbType.String, p_str_alquiler_sucursal_sucursal)
            m_db.AddInParameter(cmd, "@p_alquiler_sucursal_sucursal_codigo", DbType.String, p_str_alquiler_sucursal_sucursal_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero", DbType.String, p_str_alquiler_tercero_tercero)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_codigo", DbType.String, p_str_alquiler_tercero_tercero_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_nit", DbType.String, p_str_alquiler_tercero_tercero_nit)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_nombreCorto", DbType.String, p_str_alquiler_tercero_tercero_nombreCorto)
            m_db.AddInParameter(cmd, "@p_alquiler_subtipoDocumento_subtipoDocumento", DbType.String, p_str_alquiler_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_alquiler_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_alquiler_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_numero", DbType.Int32, p_int_alquiler_numero)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                ' The v_count column is read from the first row of the last result table returned.
                ' No rows raises an error in Rows(0), which the Catch turns into returned text.
                ' Callers get either the count as text or an exception message, and must tell them
                ' apart by content.
                resErr = result.Tables(result.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path. On failure it is left to the
                ' garbage collector.
                result.Dispose()
            Catch ex As Exception
                resErr = ex.Message
            End Try
            Return resErr
        End Function
        ''' <summary>
        ''' Sends the given descriptive values, including the document, branch, third-party and
        ''' subtype texts and the number, to ins_equ_alquiler_aux, keyed by p_str_uid.
        ''' </summary>
        Public Function f_strInsertar_equ_alquiler_aux(ByVal p_str_uid As String,
                                       ByVal p_str_alquiler As String,
                                       ByVal p_str_alquiler_codigo As String,
                                       ByVal p_str_alquiler_documento_documento As String,
                                       ByVal p_str_alquiler_sucursal_sucursal As String,
                                       ByVal p_str_alquiler_sucursal_sucursal_codigo As String,
                                       ByVal p_str_alquiler_tercero_tercero As String,
                                       ByVal p_str_alquiler_tercero_tercero_codigo As String,
                                       ByVal p_str_alquiler_tercero_tercero_nit As String,
                                       ByVal p_str_alquiler_tercero_tercero_nombreCorto As String,
                                       ByVal p_str_alquiler_subtipoDocumento_subtipoDocumento As String,
                                       ByVal p_str_alquiler_subtipoDocumento_subtipoDocumento_codigo As String,
                                       ByVal p_int_alquiler_numero As Integer
                                      ) As String

            Dim result As New DataSet
            Dim resErr As String = ""
            ' m_db is used as it is, so this method also needs an instance whose m_db is set.
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_equ_alquiler_aux")

            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_alquiler", DbType.String, p_str_alquiler)
            m_db.AddInParameter(cmd, "@p_alquiler_codigo", DbType.String, p_str_alquiler_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_documento_documento", DbType.String, p_str_alquiler_documento_documento)
            m_db.AddInParameter(cmd, "@p_alquiler_sucursal_sucursal", DbType.String, p_str_alquiler_sucursal_sucursal)
            m_db.AddInParameter(cmd, "@p_alquiler_sucursal_sucursal_codigo", DbType.String, p_str_alquiler_sucursal_sucursal_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero", DbType.String, p_str_alquiler_tercero_tercero)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_codigo", DbType.String, p_str_alquiler_tercero_tercero_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_nit", DbType.String, p_str_alquiler_tercero_tercero_nit)
            m_db.AddInParameter(cmd, "@p_alquiler_tercero_tercero_nombreCorto", DbType.String, p_str_alquiler_tercero_tercero_nombreCorto)
            m_db.AddInParameter(cmd, "@p_alquiler_subtipoDocumento_subtipoDocumento", DbType.String, p_str_alquiler_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_alquiler_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_alquiler_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_alquiler_numero", DbType.Int32, p_int_alquiler_numero)

            Try
                'Ejecutar la consulta
                result = m_db.ExecuteDataSet(cmd)
                ' As in the update variant, the last result table's first row supplies v_count,
                ' and an empty result is reported through the Catch as the exception message.
                resErr = result.Tables(result.Tables.Count - 1).Rows(0).Item("v_count")
                result.Dispose()
            Catch ex As Exception
                resErr = ex.Message
            End Try
            Return resErr
        End Function
        
        
    End Class
End Namespace
