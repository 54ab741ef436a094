' Maps one hour-meter cycle row to an object and moves it through stored procedures. A constructor
' loads the row by id; f_strInsertar, f_strActualizar and f_strActivar write it back; shared
' methods return lists; the auxiliary methods read the linked equipment name and traceability rows
' and post rows to a temporary table keyed by a uid. The loading constructor copies each non-null
' column into both the public field and its private snapshot, and f_strActualizar later sends only
' the columns whose public value differs from that snapshot. The user id given to either
' constructor is what every instance write reports as modifier, and also as creator on insert.
' Instance write methods return an empty string on success or the exception text on failure, while
' the loading constructor and the list methods wrap the error and rethrow it.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Record for one hour-meter cycle. Callers edit the public a_ fields, while the private m_
    ''' fields keep the values last read by the loading constructor. f_strActualizar compares the
    ''' two to decide which columns to send. The Database handle is not serialized, so after
    ''' deserialization f_strInsertar, f_strActualizar and f_strActivar recreate it, and every other
    ''' instance method uses m_db directly.
    ''' </summary>
    <System.Serializable()>
    Public Class equ_cicloHorometro
        'Campos de la tabla
        Public a_int_id As Int32 = 0
        ''' <summary>
        ''' f_strActivar always sends this value and f_strActualizar sends it only when changed;
        ''' f_strInsertar does not pass it, so the stored value of a new row is decided by the
        ''' procedure.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_cicloHorometro As String = ""
        Public a_str_cicloHorometro_codigo As String = ""
        Public a_int_id_equipo As Int32 = 0
        ''' <summary>
        ''' Not read by the loading constructor and not sent by any write; only
        ''' f_str_enlazarAuxiliares fills it, from the equipo column of reg_equ_cicloHorometro_aux.
        ''' </summary>
        Public a_str_equipo_aux As String = ""
        Public a_dbl_horometroInicial As Double = 0
        Public a_dbl_horometroFinal As Double = 0
        Public a_bol_afectarProyeccion As Boolean = False
        Public a_int_Nciclo As Int32 = 0
        Public a_bol_reparacionMayor As Boolean = False
        Public a_bol_reiniciarHorometro As Boolean = False

        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_cicloHorometro As String = ""
        Private m_str_cicloHorometro_codigo As String = ""
        Private m_int_id_equipo As Int32 = 0
        Private m_str_equipo_aux As String = ""
        Private m_dbl_horometroInicial As Double = 0
        Private m_dbl_horometroFinal As Double = 0
        Private m_bol_afectarProyeccion As Boolean = False
        Private m_int_Nciclo As Int32 = 0
        Private m_bol_reparacionMayor As Boolean = False
        Private m_bol_reiniciarHorometro As Boolean = False
        ''' <summary>
        ''' Holds the uid column read on load, or the argument given to f_strInsertar; there is no
        ''' public twin, and the value is exposed only through f_str_getUid, as eid is through
        ''' f_str_getEid.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Dim m_int_id_usuario_modifico As Int32 = 0
        <NonSerialized()>
        Dim m_db As Database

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
        ''' Builds an empty record meant for insertion. It reads no row; it only creates the
        ''' Database handle and keeps the user id that later writes report.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the row with id p_id through reg_equ_cicloHorometro and reads only its first
        ''' result row. If no row comes back, no error is raised and every field keeps its default.
        ''' On any failure the reader is closed and a new exception is thrown whose message starts
        ''' with the class name, so the original exception type is not kept.
        ''' </summary>
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' Starts as Nothing so that the Catch and Finally blocks can tell whether
            ' ExecuteReader ever returned a reader.
            Dim l_drd_datos As SqlDataReader = Nothing
            ' The command text is the procedure name; switching CommandType to StoredProcedure is
            ' what makes it run as a procedure call rather than as SQL text.
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("reg_equ_cicloHorometro")
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(l_com_comando, "@p_id", DbType.Int32, p_id)

            Try
                'Asignar los datos a los campos
                l_drd_datos = m_db.ExecuteReader(l_com_comando)
                ' Read returns False when the id matches nothing, and the caller can tell only
                ' because a_int_id and the other fields still hold their defaults.
                If l_drd_datos.Read Then
                    'Omita el campo si el tipo de columna
                    'en la tabla es timestamp, de lo contrario genera error de lectura

                    If l_drd_datos("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = CType(l_drd_datos("id"), Int32)
                        m_int_id = a_int_id
                    End If
                    ' uid and eid are kept only in private fields; they are never compared and
                    ' never sent by f_strActualizar.
                    If l_drd_datos("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = CType(l_drd_datos("uid"), String)
                    End If
                    If l_drd_datos("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = CType(l_drd_datos("eid"), String)
                    End If
                    If l_drd_datos("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = CType(l_drd_datos("active"), Boolean)
                        m_bol_active = a_bol_active
                    End If
                    If l_drd_datos("cicloHorometro").GetType().ToString <> "System.DBNull" Then
                        a_str_cicloHorometro = CType(l_drd_datos("cicloHorometro"), String)
                        m_str_cicloHorometro = a_str_cicloHorometro
                    End If
                    If l_drd_datos("cicloHorometro_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_cicloHorometro_codigo = CType(l_drd_datos("cicloHorometro_codigo"), String)
                        m_str_cicloHorometro_codigo = a_str_cicloHorometro_codigo
                    End If
                    If l_drd_datos("id_equipo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_equipo = CType(l_drd_datos("id_equipo"), Int32)
                        m_int_id_equipo = a_int_id_equipo
                    End If
                    If l_drd_datos("horometroInicial").GetType().ToString <> "System.DBNull" Then
                        ' CType converts any numeric column type to Double, so a decimal or
                        ' integer column loads the same way; a non-numeric value throws and is
                        ' rethrown by the Catch below.
                        a_dbl_horometroInicial = CType(l_drd_datos("horometroInicial"), Double)
                        m_dbl_horometroInicial = a_dbl_horometroInicial
                    End If
                    If l_drd_datos("horometroFinal").GetType().ToString <> "System.DBNull" Then
                        a_dbl_horometroFinal = CType(l_drd_datos("horometroFinal"), Double)
                        m_dbl_horometroFinal = a_dbl_horometroFinal
                    End If
                    If l_drd_datos("afectarProyeccion").GetType().ToString <> "System.DBNull" Then
                        a_bol_afectarProyeccion = CType(l_drd_datos("afectarProyeccion"), Boolean)
                        m_bol_afectarProyeccion = a_bol_afectarProyeccion
                    End If
                    If l_drd_datos("Nciclo").GetType().ToString <> "System.DBNull" Then
                        a_int_Nciclo = CType(l_drd_datos("Nciclo"), Int32)
                        m_int_Nciclo = a_int_Nciclo
                    End If
                    If l_drd_datos("reparacionMayor").GetType().ToString <> "System.DBNull" Then
                        a_bol_reparacionMayor = CType(l_drd_datos("reparacionMayor"), Boolean)
                        m_bol_reparacionMayor = a_bol_reparacionMayor
                    End If
                    If l_drd_datos("reiniciarHorometro").GetType().ToString <> "System.DBNull" Then
                        a_bol_reiniciarHorometro = CType(l_drd_datos("reiniciarHorometro"), Boolean)
                        m_bol_reiniciarHorometro = a_bol_reiniciarHorometro
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed before the rethrow; the Finally block then runs as well,
                ' and its IsClosed check stops a second Close.
                If Not l_drd_datos Is Nothing Then
                    If Not l_drd_datos.IsClosed Then
                        l_drd_datos.Close()
                    End If
                End If
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not l_drd_datos Is Nothing Then
                    If Not l_drd_datos.IsClosed Then
                        l_drd_datos.Close()
                    End If
                End If
            End Try
        End Sub

        '''<Metodo>Actualizar</Metodo>
        '''<Resumen>Actualiza el objeto en la base de datos</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' The row count is never examined, so an update that matches no row, such as a_int_id
            ' still 0 on an object that was never loaded or inserted, still returns an empty
            ' string.
            Dim l_int_filasAfectadas As Integer
            Dim l_str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("upd_equ_cicloHorometro")
            l_com_comando.CommandType = CommandType.StoredProcedure
            ' The id is always sent because it selects the row; every other column is optional,
            ' and the procedure's own parameter defaults decide what an omitted parameter means.
            m_db.AddInParameter(l_com_comando, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(l_com_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_cicloHorometro <> m_str_cicloHorometro Then
                m_db.AddInParameter(l_com_comando, "@p_cicloHorometro", DbType.String, a_str_cicloHorometro)
            End If
            If a_str_cicloHorometro_codigo <> m_str_cicloHorometro_codigo Then
                m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_codigo", DbType.String, a_str_cicloHorometro_codigo)
            End If
            If a_int_id_equipo <> m_int_id_equipo Then
                m_db.AddInParameter(l_com_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            End If
            ' The Double comparison is exact: 100.0 against 100.0 is omitted, while 100.0 against
            ' 100.05 is sent.
            If a_dbl_horometroInicial <> m_dbl_horometroInicial Then
                m_db.AddInParameter(l_com_comando, "@p_horometroInicial", DbType.Double, a_dbl_horometroInicial)
            End If
            If a_dbl_horometroFinal <> m_dbl_horometroFinal Then
                m_db.AddInParameter(l_com_comando, "@p_horometroFinal", DbType.Double, a_dbl_horometroFinal)
            End If
            If a_bol_afectarProyeccion <> m_bol_afectarProyeccion Then
                m_db.AddInParameter(l_com_comando, "@p_afectarProyeccion", DbType.Boolean, a_bol_afectarProyeccion)
            End If
            If a_int_Nciclo <> m_int_Nciclo Then
                m_db.AddInParameter(l_com_comando, "@p_Nciclo", DbType.Int32, a_int_Nciclo)
            End If
            If a_bol_reparacionMayor <> m_bol_reparacionMayor Then
                m_db.AddInParameter(l_com_comando, "@p_reparacionMayor", DbType.Boolean, a_bol_reparacionMayor)
            End If
            If a_bol_reiniciarHorometro <> m_bol_reiniciarHorometro Then
                m_db.AddInParameter(l_com_comando, "@p_reiniciarHorometro", DbType.Boolean, a_bol_reiniciarHorometro)
            End If
            ' The modifying user is always sent, even when no column has changed; in that case the
            ' procedure receives only the id and the user.
            m_db.AddInParameter(l_com_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' With a transaction the command runs on that transaction's connection; with Nothing
            ' it runs on its own connection and commits independently.
            Try
                If Not p_trn Is Nothing Then
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_com_comando, p_trn)
                Else
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_com_comando)
                End If
            Catch ex As Exception
                l_str_resultado = ex.Message
            End Try
            Return l_str_resultado
        End Function

        '''<Metodo>Insertar</Metodo>
        '''<Resumen>Inserta el objeto en la base de datos</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim l_drd_datos As SqlDataReader = Nothing
            ' The reader is declared before the Try so that Finally can close it whether or not
            ' execution succeeded.
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_cicloHorometro")
            Dim l_str_resultado As String = ""

            ' uid and eid are stored before the procedure runs, so f_str_getUid and f_str_getEid
            ' return the new values even if the insert then fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_com_comando, "@p_eid", DbType.String, m_str_eid)
            ' Every column is sent whatever the snapshot holds; only id, which the database
            ' assigns, and active are left out.
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro", DbType.String, a_str_cicloHorometro)
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_codigo", DbType.String, a_str_cicloHorometro_codigo)
            m_db.AddInParameter(l_com_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            m_db.AddInParameter(l_com_comando, "@p_horometroInicial", DbType.Double, a_dbl_horometroInicial)
            m_db.AddInParameter(l_com_comando, "@p_horometroFinal", DbType.Double, a_dbl_horometroFinal)
            m_db.AddInParameter(l_com_comando, "@p_afectarProyeccion", DbType.Boolean, a_bol_afectarProyeccion)
            m_db.AddInParameter(l_com_comando, "@p_Nciclo", DbType.Int32, a_int_Nciclo)
            m_db.AddInParameter(l_com_comando, "@p_reparacionMayor", DbType.Boolean, a_bol_reparacionMayor)
            m_db.AddInParameter(l_com_comando, "@p_reiniciarHorometro", DbType.Boolean, a_bol_reiniciarHorometro)
            ' The same user id fills both the creator and the modifier, because a new row has had
            ' no other editor.
            m_db.AddInParameter(l_com_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_com_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    l_drd_datos = m_db.ExecuteReader(l_com_comando, p_trn)
                Else
                    l_drd_datos = m_db.ExecuteReader(l_com_comando)
                End If

                ' The procedure is expected to return the new row's id in a column named id.
                ' Reading it into a_int_id lets a later f_strActualizar or f_strActivar target
                ' that row; if no row comes back, a fixed Spanish message is returned instead.
                If l_drd_datos.Read Then
                    ' The snapshot fields are left at their earlier values, so after an insert on
                    ' a fresh object a later f_strActualizar still sends every field that differs
                    ' from its default.
                    a_int_id = CType(l_drd_datos("id"), Int32)
                Else
                    l_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                l_str_resultado = ex.Message
            Finally
                If Not l_drd_datos Is Nothing Then
                    If Not l_drd_datos.IsClosed Then
                        l_drd_datos.Close()
                    End If
                End If
            End Try
            Return l_str_resultado
        End Function

        '''<Metodo>Activar</Metodo>
        '''<Resumen>Activa el objeto en la base de datos</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Sends the current a_bol_active whatever the snapshot holds, so to deactivate a row
            ' the caller sets a_bol_active to False and then calls this method.
            Dim l_int_filasAfectadas As Integer
            Dim l_str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("act_equ_cicloHorometro")
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_com_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_com_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_com_comando, p_trn)
                Else
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_com_comando)
                End If
            Catch ex As Exception
                ' The error text is prefixed with the class and method name, unlike
                ' f_strActualizar, which returns the bare message.
                l_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return l_str_resultado
        End Function
        '''<Metodo>Activar XID</Metodo>
        '''<Resumen>Activa el  objeto en la base de datos</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
            Dim l_int_filasAfectadas As Integer
            Dim l_str_resultado As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_com_comando As DbCommand = db.GetSqlStringCommand("act_equ_cicloHorometro")
            l_com_comando.CommandType = CommandType.StoredProcedure
            db.AddInParameter(l_com_comando, "@p_id", DbType.Int32, CType(p_int_id, Int32))
            ' Only the exact text "0" gives False; "1", "false" and an empty string all give True.
            db.AddInParameter(l_com_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(l_com_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    l_int_filasAfectadas = db.ExecuteNonQuery(l_com_comando, p_trn)
                Else
                    l_int_filasAfectadas = db.ExecuteNonQuery(l_com_comando)
                End If
            Catch ex As Exception
                ' The prefix has no class name because the method is Shared and has no Me to read
                ' it from.
                l_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return l_str_resultado
        End Function

        '''<Metodo>Obtener un Datatable equ_cicloHorometros</Metodo>
        '''<Resumen>Devuelve en un objeto DataTable todequ_cicloHorometros</Resumen>
        '''<Parametros> filtro, orden y campos
        ''' </Parametros>
        '''<Retorno>Función que devuelve un objeto DataTable</Retorno>
        Public Shared Function f_dttequ_cicloHorometros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

            Dim dts_dataset As New DataSet
            Dim l_com_comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_com_comando = db.GetSqlStringCommand("sel_equ_cicloHorometros")
            Else
                l_com_comando = db.GetSqlStringCommand("sel_equ_cicloHorometros_m")
                db.AddInParameter(l_com_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_com_comando.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then
                db.AddInParameter(l_com_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(l_com_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(l_com_comando, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dts_dataset = db.ExecuteDataSet(l_com_comando)
                ' Only the first result set is returned, renamed equ_cicloHorometro; if the
                ' procedure returns no result set, Tables(0) throws and the error is rethrown with
                ' the method prefix.
                dts_dataset.Tables(0).TableName = "equ_cicloHorometro"
                Return dts_dataset.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttequ_cicloHorometros : " + ex.Message)
            End Try
        End Function
        '''<Metodo>Obtener un Datatable equ_cicloHorometros</Metodo>
        '''<Resumen>Devuelve en un objeto DataTable todequ_cicloHorometros</Resumen>
        '''<Parametros> p_str_eid
        ''' </Parametros>
        '''<Retorno>Función que devuelve un objeto DataTable</Retorno>
        Public Shared Function f_dttListaequ_cicloHorometros(ByVal p_str_eid As String) As DataTable
            Dim dts_dataset As New DataSet
            Dim l_com_comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_com_comando = db.GetSqlStringCommand("lis_equ_cicloHorometros")
            Else
                l_com_comando = db.GetSqlStringCommand("lis_equ_cicloHorometros_m")
                db.AddInParameter(l_com_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_com_comando.CommandType = CommandType.StoredProcedure
            Try
                dts_dataset = db.ExecuteDataSet(l_com_comando)
                dts_dataset.Tables(0).TableName = "equ_cicloHorometro"
                Return dts_dataset.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaequ_cicloHorometros : " + ex.Message)
            End Try
        End Function

        'Auxiliares

        '''<Metodo>Enlace de Auxiliares</Metodo>
        '''<Resumen>Enlaza los campos de las tablas auxiliares con la tabla padre</Resumen>
        '''<Parametros> N/A
        ''' </Parametros>
        '''<Retorno>N/A</Retorno>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts_datos As New DataSet
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("reg_equ_cicloHorometro_aux")
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(l_com_comando)
                ' The name is copied only when exactly one table with exactly one row comes back;
                ' zero or several rows leave a_str_equipo_aux unchanged, and a NULL equipo fails
                ' the cast and is rethrown.
                If dts_datos.Tables.Count = 1 Then
                    If dts_datos.Tables(0).Rows.Count = 1 Then
                        a_str_equipo_aux = CType(dts_datos.Tables(0).Rows(0)("equipo"), String)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        '''<Metodo>Obtener un Datatable de trazabilidades</Metodo>
        '''<Resumen>Devuelve en un objeto DataTable de todas las trazabilidades</Resumen>
        '''<Parametros> p_str_eid
        ''' </Parametros>
        '''<Retorno>Función que devuelve un objeto DataTable</Retorno>
        Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
            Dim dts_dataset As New DataSet
            Dim l_com_comando As DbCommand
            If p_str_eid = "" Then
                l_com_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXcicloHorometro")
            Else
                l_com_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXcicloHorometro_m")
                m_db.AddInParameter(l_com_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_id_cicloHorometro", DbType.Int32, a_int_id)
            Try
                dts_dataset = m_db.ExecuteDataSet(l_com_comando)
                dts_dataset.Tables(0).TableName = "equ_cicloHorometro"
                Return dts_dataset.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dtttrazabilidad : " + ex.Message)
            End Try
        End Function

        '''<Metodo>Actualizar</Metodo>
        '''<Resumen>Actualizar los datos en la tabla temporal</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Function f_strActualizar_equ_cicloHorometro_aux(
            ByVal p_str_uid As String,
            ByVal p_str_cicloHorometro As String,
            ByVal p_str_cicloHorometro_codigo As String,
            ByVal p_str_cicloHorometro_equipo_equipo As String,
            ByVal p_str_cicloHorometro_equipo_equipo_codigo As String,
            ByVal p_str_cicloHorometro_equipo_equipo_serial As String
            ) As String

            Dim dts_datos As New DataSet
            Dim l_str_resultado As String = ""
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_cicloHorometro_aux")
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro", DbType.String, p_str_cicloHorometro)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_codigo", DbType.String, p_str_cicloHorometro_codigo)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo", DbType.String, p_str_cicloHorometro_equipo_equipo)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo_codigo", DbType.String, p_str_cicloHorometro_equipo_equipo_codigo)
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo_serial", DbType.String, p_str_cicloHorometro_equipo_equipo_serial)

            Try
                dts_datos = m_db.ExecuteDataSet(l_com_comando)
                ' Tables.Count - 1 selects the last result set, so any earlier result sets the
                ' procedure returns are skipped.
                l_str_resultado = CType(dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0)("v_count"), String)
                dts_datos.Dispose()
            Catch ex As Exception
                l_str_resultado = ex.Message
            End Try
            Return l_str_resultado
        End Function
        '''<Metodo>Insertar</Metodo>
        '''<Resumen>Inserta los datos en la tabla temporal</Resumen>
        '''<Parametros> N/A 
        ''' </Parametros>
        '''<Retorno>Función que devuelve un valor de tipo cadena</Retorno>
        Public Function f_strInsertar_equ_cicloHorometro_aux(
            ByVal p_str_uid As String,
            ByVal p_str_cicloHorometro As String,
            ByVal p_str_cicloHorometro_codigo As String,
            ByVal p_str_cicloHorometro_equipo_equipo As String,
            ByVal p_str_cicloHorometro_equipo_equipo_codigo As String,
            ByVal p_str_cicloHorometro_equipo_equipo_serial As String
            ) As String

            Dim dts_datos As New DataSet
            Dim l_str_resultado As String = ""
            Dim l_com_comando As DbCommand = m_db.GetSqlStringCommand("ins_equ_cicloHorometro_aux")
            l_com_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_com_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro", DbType.String, p_str_cicloHorometro)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_codigo", DbType.String, p_str_cicloHorometro_codigo)

            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo", DbType.String, p_str_cicloHorometro_equipo_equipo)
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo_codigo", DbType.String, p_str_cicloHorometro_equipo_equipo_codigo)
            m_db.AddInParameter(l_com_comando, "@p_cicloHorometro_equipo_equipo_serial", DbType.String, p_str_cicloHorometro_equipo_equipo_serial)
            Try
                dts_datos = m_db.ExecuteDataSet(l_com_comando)
                ' A NULL v_count fails the String conversion and is returned as the exception
                ' message rather than as a count.
                l_str_resultado = CType(dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0)("v_count"), String)
                dts_datos.Dispose()
            Catch ex As Exception
                l_str_resultado = ex.Message
            End Try
            Return l_str_resultado
        End Function

    End Class
End Namespace
