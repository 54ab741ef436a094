' Reads and writes equipment-attribute records through stored procedures, using the Enterprise
' Library Database object built from the connection string that conexion supplies. The shared
' functions run stand-alone queries and return the first result table. The instance side keeps
' each column twice: the public a_ fields are what callers edit, and the private m_ fields hold
' the values as loaded. The loading constructor fills both sets, and f_strActualizar sends only
' the pairs that differ. Write methods report failure as a returned message, where an empty string
' means success. Query methods rethrow a new Exception whose message is prefixed with the method
' name.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Instances can be serialized, but m_db is marked NonSerialized, so a deserialized instance
    ''' has no Database. Only f_strInsertar recreates it; every other instance method expects an
    ''' instance that was built by a constructor.
    ''' </summary>
    <Serializable()> _
    Public Class equ_equipoAtributo

        ''' <summary>
        ''' Runs mob_plantillaLevantamiento with five filter values and returns its first result
        ''' table. A new Database is created from the connection string on each call. On failure
        ''' only the original message is kept, prefixed with the method name, because the caught
        ''' exception is not attached as an inner exception.
        ''' </summary>
        Public Shared Function f_dtt_equipoAtributoLevantamientoActivos( _
                p_int_idEquipo As Integer, _
                p_int_idPruebaCheckList As Integer, _
                p_str_seccionCodigo As String, _
                p_str_eid As String, _
                p_int_idSucursal As Integer) As DataTable

            ' This empty DataSet is replaced by the one ExecuteDataSet returns, so it is never
            ' filled itself.
            Dim l_dts_datos As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' GetSqlStringCommand receives a procedure name here. The switch to StoredProcedure on
            ' the next line is what makes the text run as a procedure call instead of a SQL batch.
            l_cmd_comando = l_dtb_bases.GetSqlStringCommand("mob_plantillaLevantamiento")
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idPruebaCheckList", DbType.Int32, p_int_idPruebaCheckList)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_seccionCodigo", DbType.String, p_str_seccionCodigo)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idSucursal", DbType.Int32, p_int_idSucursal)

            Try
                l_dts_datos = l_dtb_bases.ExecuteDataSet(l_cmd_comando)
                ' If the procedure returns no result set, Tables(0) throws. That error is caught
                ' below and rethrown with the method-name prefix.
                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_equipoAtributoLevantamientoActivos: " & ex.Message)
            End Try

        End Function

        Public Shared Function f_dtt_generarHistoriaEquipoAtributo( _
                p_str_idsEquipos As String, _
                p_int_idOT As Integer, _
                p_int_idReporteTecnico As Integer, _
                p_int_idUsuario As Integer _
                ) As DataTable

            Dim l_dts_DatosTMP As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            l_cmd_comando = l_dtb_bases.GetSqlStringCommand("_generarHistoriaEquipoAtributo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idsEquipos", DbType.String, p_str_idsEquipos)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idOT", DbType.Int32, p_int_idOT)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idRT", DbType.Int32, p_int_idReporteTecnico)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)

            Try
                l_dts_DatosTMP = l_dtb_bases.ExecuteDataSet(l_cmd_comando)

                Return l_dts_DatosTMP.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_generarHistoriaEquipoAtributo: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' The equipment id parameter is an Integer despite its str prefix, and it is sent as
        ''' Int32. The first table is renamed equ_equipoAtributo, which matches the table name the
        ''' list functions below give their results.
        ''' </summary>
        Public Shared Function f_dtt_obtenerAtributosXEquipo( _
                p_str_idEquipo As Integer, _
                p_str_eid As String, _
                p_int_idUsuario As Integer _
        ) As DataTable

            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            l_cmd_comando = l_dtb_bases.GetSqlStringCommand("_obtenerAtributosXEquipo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idEquipo", DbType.Int32, p_str_idEquipo)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)

            Try
                Dim l_dts_DatosTMP As DataSet = l_dtb_bases.ExecuteDataSet(l_cmd_comando)
                l_dts_DatosTMP.Tables(0).TableName = "equ_equipoAtributo"

                Return l_dts_DatosTMP.Tables(0)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}: {1}", "f_dtt_obtenerAtributosXEquipo", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Editable current values. They start as 0, empty strings, True, and 1/1/1900 as the unset
        ''' date. Insert sends them as they stand, while update compares each one with its m_ twin.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_equipoAtributo As String = ""
        Public a_str_equipoAtributo_codigo As String = ""
        Public a_dat_fecha_ff As Date = #1/1/1900#
        Public a_int_id_equipo As Integer = 0
        ''' <summary>
        ''' The _aux strings are display texts. Only f_str_enlazarAuxiliares fills them, and neither
        ''' insert nor update writes them back.
        ''' </summary>
        Public a_str_equipo_aux As String = ""
        Public a_int_id_documento_ot As Integer = 0
        Public a_str_documento_ot_aux As String = ""
        Public a_int_id_atributo As Integer = 0
        Public a_str_atributo_aux As String = ""
        Public a_int_id_opcionAtributo As Integer = 0
        Public a_str_opcionAtributo_aux As String = ""
        Public a_int_id_reporteTecnico As Integer = 0
        Public a_str_reporteTecnico_aux As String = ""
        Public a_int_id_pruebaCheckList As Integer = 0
        Public a_str_pruebaCheckList_aux As String = ""
        Public a_int_id_evento As Integer = 0
        Public a_str_evento_aux As String = ""

        ''' <summary>
        ''' Snapshot of the values as loaded. Only the loading constructor sets these fields; update
        ''' and insert do not refresh them. After a successful f_strActualizar, a second call
        ''' therefore still sees the same fields as changed and sends them again.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_equipoAtributo As String = ""
        Private m_str_equipoAtributo_codigo As String = ""
        Private m_dat_fecha_ff As Date = #1/1/1900#
        Private m_int_id_equipo As Integer = 0
        Private m_str_equipo_aux As String = ""
        Private m_int_id_documento_ot As Integer = 0
        Private m_str_documento_ot_aux As String = ""
        Private m_int_id_atributo As Integer = 0
        Private m_str_atributo_aux As String = ""
        Private m_int_id_opcionAtributo As Integer = 0
        Private m_str_opcionAtributo_aux As String = ""
        Private m_int_id_reporteTecnico As Integer = 0
        Private m_str_reporteTecnico_aux As String = ""
        Private m_int_id_pruebaCheckList As Integer = 0
        Private m_str_pruebaCheckList_aux As String = ""
        Private m_int_id_evento As Integer = 0
        Private m_str_evento_aux As String = ""

        ''' <summary>
        ''' uid and eid come from the loading constructor or from f_strInsertar, and the getters
        ''' below only expose them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user on update and activate. Insert sends it as both the creating
        ''' and the modifying user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Shared by all instance methods for building and running commands. It is excluded from
        ''' serialization, so it is Nothing after deserialization.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Constructor for a record that does not exist yet. It reads nothing, so every field keeps
        ''' its default until the caller sets the a_ fields and calls f_strInsertar.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one record by id through reg_equ_equipoAtributo. Only the first row is read, and
        ''' each non-null column is copied into both the a_ and m_ field, so the instance starts
        ''' with no pending changes. If no row comes back, nothing is raised and a_int_id stays 0.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim l_drd_datos As Data.SqlClient.SqlDataReader = Nothing
            Dim l_cmd_comando As DbCommand
            'Lectura de datos
            l_cmd_comando = m_db.GetSqlStringCommand("reg_equ_equipoAtributo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                l_drd_datos = m_db.ExecuteReader(l_cmd_comando)
                If l_drd_datos.Read() Then
                    ' A null column is detected by the runtime type name and leaves the field at
                    ' its default. A column missing from the result throws, which is caught below.
                    If l_drd_datos("id").GetType.ToString <> "System.DBNull" Then
                        ' Assigning an Object straight to an Integer relies on VB implicit
                        ' conversion, which is only allowed with Option Strict Off.
                        Me.a_int_id = l_drd_datos("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If l_drd_datos("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = l_drd_datos("uid")
                    If l_drd_datos("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = l_drd_datos("eid")
                    If l_drd_datos("active").GetType.ToString <> "System.DBNull" Then
                        Me.a_bol_active = l_drd_datos("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If l_drd_datos("equipoAtributo").GetType.ToString <> "System.DBNull" Then
                        Me.a_str_equipoAtributo = l_drd_datos("equipoAtributo")
                        Me.m_str_equipoAtributo = Me.a_str_equipoAtributo
                    End If
                    If l_drd_datos("equipoAtributo_codigo").GetType.ToString <> "System.DBNull" Then
                        Me.a_str_equipoAtributo_codigo = l_drd_datos("equipoAtributo_codigo")
                        Me.m_str_equipoAtributo_codigo = Me.a_str_equipoAtributo_codigo
                    End If
                    If l_drd_datos("fecha_ff").GetType.ToString <> "System.DBNull" Then
                        Me.a_dat_fecha_ff = l_drd_datos("fecha_ff")
                        Me.m_dat_fecha_ff = Me.a_dat_fecha_ff
                    End If
                    If l_drd_datos("id_equipo").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_equipo = l_drd_datos("id_equipo")
                        Me.m_int_id_equipo = Me.a_int_id_equipo
                    End If
                    ' The result column is named with a dot, id_documento.ot, while the write
                    ' procedures take @p_id_documento_ot.
                    If l_drd_datos("id_documento.ot").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_documento_ot = l_drd_datos("id_documento.ot")
                        Me.m_int_id_documento_ot = Me.a_int_id_documento_ot
                    End If
                    If l_drd_datos("id_atributo").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_atributo = l_drd_datos("id_atributo")
                        Me.m_int_id_atributo = Me.a_int_id_atributo
                    End If
                    If l_drd_datos("id_opcionAtributo").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_opcionAtributo = l_drd_datos("id_opcionAtributo")
                        Me.m_int_id_opcionAtributo = Me.a_int_id_opcionAtributo
                    End If
                    If l_drd_datos("id_reporteTecnico").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_reporteTecnico = l_drd_datos("id_reporteTecnico")
                        Me.m_int_id_reporteTecnico = Me.a_int_id_reporteTecnico
                    End If
                    If l_drd_datos("id_pruebaCheckList").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_pruebaCheckList = l_drd_datos("id_pruebaCheckList")
                        Me.m_int_id_pruebaCheckList = Me.a_int_id_pruebaCheckList
                    End If
                    If l_drd_datos("id_evento").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_evento = l_drd_datos("id_evento")
                        Me.m_int_id_evento = Me.a_int_id_evento
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the rethrow. The Finally block checks IsClosed
                ' again, so the reader is never closed twice.
                If l_drd_datos IsNot Nothing Then
                    If l_drd_datos.IsClosed = False Then
                        l_drd_datos.Close()
                    End If
                End If
                ' The message is prefixed with the runtime class name, and the original exception
                ' is not attached.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If l_drd_datos IsNot Nothing Then
                    If l_drd_datos.IsClosed = False Then
                        l_drd_datos.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_resultado As Integer
            Dim l_str_strResultado As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("upd_equ_equipoAtributo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            ' The row to update is chosen by a_int_id, so changing that field retargets the update
            ' to another record.
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            If Me.a_bol_active <> Me.m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If Me.a_str_equipoAtributo <> Me.m_str_equipoAtributo Then m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo", DbType.String, a_str_equipoAtributo)
            If Me.a_str_equipoAtributo_codigo <> Me.m_str_equipoAtributo_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_codigo", DbType.String, a_str_equipoAtributo_codigo)
            If Me.a_dat_fecha_ff <> Me.m_dat_fecha_ff Then m_db.AddInParameter(l_cmd_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            If Me.a_int_id_equipo <> Me.m_int_id_equipo Then m_db.AddInParameter(l_cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            If Me.a_int_id_documento_ot <> Me.m_int_id_documento_ot Then m_db.AddInParameter(l_cmd_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
            If Me.a_int_id_atributo <> Me.m_int_id_atributo Then m_db.AddInParameter(l_cmd_comando, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
            If Me.a_int_id_opcionAtributo <> Me.m_int_id_opcionAtributo Then m_db.AddInParameter(l_cmd_comando, "@p_id_opcionAtributo", DbType.Int32, a_int_id_opcionAtributo)
            If Me.a_int_id_reporteTecnico <> Me.m_int_id_reporteTecnico Then m_db.AddInParameter(l_cmd_comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
            If Me.a_int_id_pruebaCheckList <> Me.m_int_id_pruebaCheckList Then m_db.AddInParameter(l_cmd_comando, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
            If Me.a_int_id_evento <> Me.m_int_id_evento Then m_db.AddInParameter(l_cmd_comando, "@p_id_evento", DbType.Int32, a_int_id_evento)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' Returns an empty string on success or the exception message on failure. The
            ' affected-row count is stored but never checked, so an id that matches no row still
            ' returns an empty string.
            Try
                ' When a transaction is given, the command runs inside it and committing is left
                ' to the caller.
                If p_trn IsNot Nothing Then
                    l_int_resultado = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_resultado = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_strResultado = ex.Message
            End Try
            Return l_str_strResultado
        End Function

        ''' <summary>
        ''' Inserts the a_ values, except id and active, through ins_equ_equipoAtributo. It also
        ''' stores the given uid and eid on the instance and recreates m_db if it is Nothing, for
        ''' example after deserialization. The procedure must return a row with an id column, which
        ''' becomes a_int_id. The m_ snapshot is not updated, so a following f_strActualizar
        ''' compares against the constructor's values.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim l_drd_datos As Data.SqlClient.SqlDataReader = Nothing
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_equ_equipoAtributo")
            Dim l_str_strResultado As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo", DbType.String, a_str_equipoAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_codigo", DbType.String, a_str_equipoAtributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            m_db.AddInParameter(l_cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
            m_db.AddInParameter(l_cmd_comando, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_opcionAtributo", DbType.Int32, a_int_id_opcionAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
            m_db.AddInParameter(l_cmd_comando, "@p_id_evento", DbType.Int32, a_int_id_evento)
            ' The same user id is recorded as both creator and modifier of the new row.
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    l_drd_datos = m_db.ExecuteReader(l_cmd_comando, p_trn)
                Else
                    l_drd_datos = m_db.ExecuteReader(l_cmd_comando)
                End If

                ' Only the first returned row is read. When no row comes back, the fixed Spanish
                ' message becomes the result, which the caller sees as a failure.
                If l_drd_datos.Read() Then
                    a_int_id = l_drd_datos("id")
                Else
                    l_str_strResultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' The exception message is returned rather than thrown. The reader is closed in
                ' Finally on every path.
                l_str_strResultado = ex.Message
            Finally
                If l_drd_datos IsNot Nothing Then
                    If l_drd_datos.IsClosed = False Then
                        l_drd_datos.Close()
                    End If
                End If
            End Try
            Return l_str_strResultado
        End Function

        ''' <summary>
        ''' Sends the current a_bol_active whatever the snapshot holds, so set that field before
        ''' calling. Failures return the message prefixed with the class name and method name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_resultado As Integer
            Dim l_str_strResultado As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("act_equ_equipoAtributo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    l_int_resultado = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_resultado = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_strResultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return l_str_strResultado
        End Function

        ''' <summary>
        ''' Shared form of activation for callers holding text values. CInt runs before the Try, so
        ''' a non-numeric id throws InvalidCastException to the caller instead of returning a
        ''' message. The active flag is False only for exactly "0"; any other text, including "" or
        ''' "false", sends True. The transaction argument is required but may be Nothing, in which
        ''' case the command runs without one.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim l_int_resultado As Integer
            Dim l_str_strResultado As String = ""
            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database
            l_dtb_bases = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            l_cmd_comando = l_dtb_bases.GetSqlStringCommand("act_equ_equipoAtributo")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_dtb_bases.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    l_int_resultado = l_dtb_bases.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_resultado = l_dtb_bases.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_strResultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return l_str_strResultado
        End Function

        Public Shared Function f_dttequ_equipoAtributos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim l_dts_datos As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                l_cmd_comando = l_dtb_bases.GetSqlStringCommand("sel_equ_equipoAtributos")
            Else
                l_cmd_comando = l_dtb_bases.GetSqlStringCommand("sel_equ_equipoAtributos_m")
                l_dtb_bases.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then l_dtb_bases.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_dtb_bases.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_dtb_bases.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                l_dts_datos = l_dtb_bases.ExecuteDataSet(l_cmd_comando)
                l_dts_datos.Tables(0).TableName = "equ_equipoAtributo"
                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttequ_equipoAtributos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid-based choice between lis_equ_equipoAtributos and its _m variant, with no filter
        ''' parameters. The first table is returned under the name equ_equipoAtributo.
        ''' </summary>
        Public Shared Function f_dttListaequ_equipoAtributos(p_str_eid As String) As DataTable
            Dim l_dts_datos As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_dtb_bases As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                l_cmd_comando = l_dtb_bases.GetSqlStringCommand("lis_equ_equipoAtributos")
            Else
                l_cmd_comando = l_dtb_bases.GetSqlStringCommand("lis_equ_equipoAtributos_m")
                l_dtb_bases.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            Try
                l_dts_datos = l_dtb_bases.ExecuteDataSet(l_cmd_comando)
                l_dts_datos.Tables(0).TableName = "equ_equipoAtributo"
                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaequ_equipoAtributos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills the _aux display strings for the record with id a_int_id. They are set only when
        ''' exactly one table with exactly one row comes back; any other shape leaves them unchanged
        ''' without an error. A null column cannot be converted to String, and that
        ''' InvalidCastException is rethrown with the class-name prefix.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_datos As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("reg_equ_equipoAtributo_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            Try
                l_dts_datos = m_db.ExecuteDataSet(l_cmd_comando)
                If l_dts_datos.Tables.Count = 1 Then
                    If l_dts_datos.Tables(0).Rows.Count = 1 Then
                        Me.a_str_equipo_aux = l_dts_datos.Tables(0).Rows(0).Item("equipo")
                        Me.a_str_documento_ot_aux = l_dts_datos.Tables(0).Rows(0).Item("documento_ot")
                        Me.a_str_atributo_aux = l_dts_datos.Tables(0).Rows(0).Item("atributo")
                        Me.a_str_opcionAtributo_aux = l_dts_datos.Tables(0).Rows(0).Item("opcionAtributo")
                        Me.a_str_reporteTecnico_aux = l_dts_datos.Tables(0).Rows(0).Item("reporteTecnico")
                        Me.a_str_pruebaCheckList_aux = l_dts_datos.Tables(0).Rows(0).Item("pruebaCheckList")
                        Me.a_str_evento_aux = l_dts_datos.Tables(0).Rows(0).Item("evento")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Calls ins_equ_equipoAtributo_aux with the same thirteen text parameters as
        ''' f_strInsertar_equ_equipoAtributo_aux below, so the two methods send identical commands.
        ''' It uses no instance field except m_db. It returns v_count from the first row of the last
        ''' result table as text, so with two result sets it reads Tables(1).Rows(0). With no result
        ''' set the index is -1 and throws, and then the exception message is returned in the same
        ''' string.
        ''' </summary>
        Public Function f_strActualizar_equ_equipoAtributo_aux(p_str_uid As String, p_str_equipoAtributo As String, p_str_equipoAtributo_codigo As String, p_str_equipoAtributo_equipo_equipo As String, p_str_equipoAtributo_equipo_equipo_codigo As String, p_str_equipoAtributo_equipo_equipo_serial As String, p_str_equipoAtributo_documento_ot_documento_ot As String, p_str_equipoAtributo_atributo_atributo As String, p_str_equipoAtributo_atributo_atributo_codigo As String, p_str_equipoAtributo_opcionAtributo_opcionAtributo As String, p_str_equipoAtributo_opcionAtributo_opcionAtributo_codigo As String, p_str_equipoAtributo_reporteTecnico_reporteTecnico As String, p_str_equipoAtributo_reporteTecnico_reporteTecnico_codigo As String) As String
            Dim l_dts_datos As New DataSet
            Dim p_str_retorno As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_equ_equipoAtributo_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo", DbType.String, p_str_equipoAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_codigo", DbType.String, p_str_equipoAtributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo", DbType.String, p_str_equipoAtributo_equipo_equipo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo_codigo", DbType.String, p_str_equipoAtributo_equipo_equipo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo_serial", DbType.String, p_str_equipoAtributo_equipo_equipo_serial)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_documento_ot_documento_ot", DbType.String, p_str_equipoAtributo_documento_ot_documento_ot)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_atributo_atributo", DbType.String, p_str_equipoAtributo_atributo_atributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_atributo_atributo_codigo", DbType.String, p_str_equipoAtributo_atributo_atributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_opcionAtributo_opcionAtributo", DbType.String, p_str_equipoAtributo_opcionAtributo_opcionAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_opcionAtributo_opcionAtributo_codigo", DbType.String, p_str_equipoAtributo_opcionAtributo_opcionAtributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_reporteTecnico_reporteTecnico", DbType.String, p_str_equipoAtributo_reporteTecnico_reporteTecnico)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_reporteTecnico_reporteTecnico_codigo", DbType.String, p_str_equipoAtributo_reporteTecnico_reporteTecnico_codigo)
            Try
                l_dts_datos = m_db.ExecuteDataSet(l_cmd_comando)
                p_str_retorno = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on the success path.
                l_dts_datos.Dispose()
            Catch ex As Exception
                p_str_retorno = ex.Message
            End Try
            Return p_str_retorno
        End Function

        ''' <summary>
        ''' Runs the same procedure with the same parameters as the method above. The result is
        ''' v_count from the last table's first row, or the exception message; both come back as
        ''' plain strings, so the caller must tell them apart by content.
        ''' </summary>
        Public Function f_strInsertar_equ_equipoAtributo_aux(p_str_uid As String, p_str_equipoAtributo As String, p_str_equipoAtributo_codigo As String, p_str_equipoAtributo_equipo_equipo As String, p_str_equipoAtributo_equipo_equipo_codigo As String, p_str_equipoAtributo_equipo_equipo_serial As String, p_str_equipoAtributo_documento_ot_documento_ot As String, p_str_equipoAtributo_atributo_atributo As String, p_str_equipoAtributo_atributo_atributo_codigo As String, p_str_equipoAtributo_opcionAtributo_opcionAtributo As String, p_str_equipoAtributo_opcionAtributo_opcionAtributo_codigo As String, p_str_equipoAtributo_reporteTecnico_reporteTecnico As String, p_str_equipoAtributo_reporteTecnico_reporteTecnico_codigo As String) As String
            Dim l_dts_datos As New DataSet
            Dim p_str_retorno As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_equ_equipoAtributo_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo", DbType.String, p_str_equipoAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_codigo", DbType.String, p_str_equipoAtributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo", DbType.String, p_str_equipoAtributo_equipo_equipo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo_codigo", DbType.String, p_str_equipoAtributo_equipo_equipo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_equipo_equipo_serial", DbType.String, p_str_equipoAtributo_equipo_equipo_serial)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_documento_ot_documento_ot", DbType.String, p_str_equipoAtributo_documento_ot_documento_ot)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_atributo_atributo", DbType.String, p_str_equipoAtributo_atributo_atributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_atributo_atributo_codigo", DbType.String, p_str_equipoAtributo_atributo_atributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_opcionAtributo_opcionAtributo", DbType.String, p_str_equipoAtributo_opcionAtributo_opcionAtributo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_opcionAtributo_opcionAtributo_codigo", DbType.String, p_str_equipoAtributo_opcionAtributo_opcionAtributo_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_reporteTecnico_reporteTecnico", DbType.String, p_str_equipoAtributo_reporteTecnico_reporteTecnico)
            m_db.AddInParameter(l_cmd_comando, "@p_equipoAtributo_reporteTecnico_reporteTecnico_codigo", DbType.String, p_str_equipoAtributo_reporteTecnico_reporteTecnico_codigo)
            Try
                l_dts_datos = m_db.ExecuteDataSet(l_cmd_comando)
                p_str_retorno = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Disposal happens only when reading v_count succeeded.
                l_dts_datos.Dispose()
            Catch ex As Exception
                p_str_retorno = ex.Message
            End Try
            Return p_str_retorno
        End Function

    End Class

End Namespace
