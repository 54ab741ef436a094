' Reads and writes one solicitud document through stored procedures, adding contact, reason,
' department, medium, equipment, branch and zone data to what doc_documento holds. Each of these
' values is stored twice: a public a_ field that callers edit and a private m_ copy holding what
' was last loaded. f_strActualizar compares the two so it sends only the values that changed. The
' usual order is to build an instance by id, change a_ fields, and then call f_strActualizar or
' f_strActivar, or else fill a new instance and call f_strInsertar, optionally inside a
' caller-owned DbTransaction. Shared functions list or activate records without an instance. Reads
' wrap failures in new exceptions, while writes return an error message instead of throwing.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos


    ''' <summary>
    ''' Serializable, so every field except m_db travels with an instance, including the m_
    ''' snapshot. Dirty checking in f_strActualizar therefore still works after an instance is
    ''' restored.
    ''' </summary>
    <System.Serializable()> Public Class doc_documento_solicitud
        Inherits doc_documento

#Region " Atributos "
        ''' <summary>
        ''' Public working values that callers read and change. The id constructor loads them,
        ''' f_strInsertar sends all of them, and f_strActualizar sends only those that differ from
        ''' their m_ counterpart.
        ''' </summary>
        Public a_str_documento_solicitud As String
        Public a_str_email As String
        Public a_str_fax As String
        Public a_str_telefono As String
        Public a_str_solicitante As String
        Public a_str_motivoServicio As String
        Public a_bol_solucionTelefonica As Boolean
        Public a_int_id_departamentoSolicitud As Integer
        ''' <summary>
        ''' The _aux strings are descriptive names, not keys. Only f_str_enlazarAuxiliares fills
        ''' them, and neither insert nor update sends them.
        ''' </summary>
        Public a_str_departamentoSolicitud_aux As String
        Public a_int_id_medioSolicitud As Integer
        Public a_str_medioSolicitud_aux As String
        Public a_int_id_equipo As Integer
        Public a_str_equipo_aux As String
        Public a_int_id_sucursal As Integer
        Public a_str_sucursal_aux As String
        Public a_int_id_zona As Integer
        Public a_str_zona_aux As String
        Public a_str_cargo As String
        Public a_str_direccion As String
        ''' <summary>
        ''' Snapshot of the values as last read from the database, one per a_ field above. Only the
        ''' id constructor sets them to loaded values, and no method copies a_ back into them after
        ''' a successful write.
        ''' </summary>
        Private m_str_documento_solicitud As String
        Private m_str_email As String
        Private m_str_fax As String
        Private m_str_telefono As String
        Private m_str_solicitante As String
        Private m_str_motivoServicio As String
        Private m_bol_solucionTelefonica As Boolean
        Private m_int_id_departamentoSolicitud As Integer
        Private m_str_departamentoSolicitud_aux As String
        Private m_int_id_medioSolicitud As Integer
        Private m_str_medioSolicitud_aux As String
        Private m_int_id_equipo As Integer
        Private m_str_equipo_aux As String
        Private m_int_id_sucursal As Integer
        Private m_str_sucursal_aux As String
        Private m_int_id_zona As Integer
        Private m_str_zona_aux As String
        Private m_str_cargo As String
        Private m_str_direccion As String
        ''' <summary>
        ''' uid and eid have no a_ pair and can only be read through their getters. They are filled
        ''' by the id constructor from the row or by f_strInsertar from its arguments, and are empty
        ''' otherwise.
        ''' </summary>
        Private m_str_uid As String
        Private m_str_eid As String
        ''' <summary>
        ''' User id sent as the modifying user by update, activate and insert. Insert also sends it
        ''' as the creating user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer
        ''' <summary>
        ''' Marked NonSerialized, so a deserialized instance has Nothing here. f_strInsertar,
        ''' f_strActualizar, f_strActivar and f_str_enlazarAuxiliares recreate it when it is Nothing.
        ''' </summary>
        <System.NonSerialized()> Private m_db As Database
#End Region

#Region " Constructor "

        ''' <summary>
        ''' f_dtt_obtenerMisSolicitudes
        ''' </summary>
        ''' <returns>Retorna un DataTable </returns>
        ''' <remarks>Retorna las solicitudes del usuario</remarks>
        Public Shared Function f_dtt_obtenerMisSolicitudes(ByVal p_int_idUsuario As Integer) As DataTable
            ' Shared, so it builds its own Database from the connection string instead of using an
            ' instance's m_db.
            Dim dst As New DataSet()
            Dim cmdTmp As DbCommand
            Dim dtbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            ' GetSqlStringCommand receives only the procedure name, and the next line switches the
            ' command to StoredProcedure so the name is run as a procedure call. The same pattern
            ' is used by every command in this class.
            cmdTmp = dtbConexion.GetSqlStringCommand("a_sel_SolicitudesXUsuario")
            cmdTmp.CommandType = CommandType.StoredProcedure

            dtbConexion.AddInParameter(cmdTmp, "@p_id_usuario", DbType.Int32, p_int_idUsuario)

            Try
                dst = dtbConexion.ExecuteDataSet(cmdTmp)
                ' Only the first result set is returned. If the procedure returns no table,
                ' Tables(0) throws, and the catch below wraps that error like any other.
                Dim dtt_documento_solicitud As DataTable = dst.Tables(0)
                Return dtt_documento_solicitud

            Catch ex As Exception
                ' The new exception keeps only the message, prefixed with the procedure name, so
                ' callers can tell which query failed.
                Throw New Exception("a_sel_SolicitudesXUsuario " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Funcion Get para la propiedad: m_str_uid 
        ''' </summary>
        ''' <remarks>Tipo: string </remarks>

        Public Function f_str_getUid() As String
            ' Returns an empty string until the id constructor or f_strInsertar has set it.
            Return Me.m_str_uid
        End Function

        ''' <summary>
        ''' Funcion Get para la propiedad: m_str_eid 
        ''' </summary>
        ''' <remarks>Tipo: string </remarks>

        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        ''' <summary>
        ''' Funcion Get para la propiedad: m_int_id_usuario_modifico 
        ''' </summary>
        ''' <remarks>Tipo: Integer </remarks>

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function
        ''' <summary>
        ''' doc_documento_solicitud
        ''' </summary>
        ''' <remarks>Rutina de inicializacion de parametros</remarks>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

            ' The base constructor receives the user id, and the subclass fields are then reset so
            ' each a_ value equals its m_ value. On a fresh instance, f_strActualizar therefore
            ' adds none of the optional subclass parameters.
            MyBase.New(p_int_idUsuarioModifico)

            Me.a_str_documento_solicitud = ""
            Me.a_str_email = ""
            Me.a_str_fax = ""
            Me.a_str_telefono = ""
            Me.a_str_solicitante = ""
            Me.a_str_motivoServicio = ""
            Me.a_bol_solucionTelefonica = False
            Me.a_int_id_departamentoSolicitud = 0
            Me.a_str_departamentoSolicitud_aux = ""
            Me.a_int_id_medioSolicitud = 0
            Me.a_str_medioSolicitud_aux = ""
            Me.a_int_id_equipo = 0
            Me.a_str_equipo_aux = ""
            Me.a_int_id_sucursal = 0
            Me.a_str_sucursal_aux = ""
            Me.a_int_id_zona = 0
            Me.a_str_zona_aux = ""
            Me.a_str_cargo = ""
            Me.a_str_direccion = ""
            Me.m_str_documento_solicitud = ""
            Me.m_str_email = ""
            Me.m_str_fax = ""
            Me.m_str_telefono = ""
            Me.m_str_solicitante = ""
            Me.m_str_motivoServicio = ""
            Me.m_bol_solucionTelefonica = False
            Me.m_int_id_departamentoSolicitud = 0
            Me.m_str_departamentoSolicitud_aux = ""
            Me.m_int_id_medioSolicitud = 0
            Me.m_str_medioSolicitud_aux = ""
            Me.m_int_id_equipo = 0
            Me.m_str_equipo_aux = ""
            Me.m_int_id_sucursal = 0
            Me.m_str_sucursal_aux = ""
            Me.m_int_id_zona = 0
            Me.m_str_zona_aux = ""
            Me.m_str_cargo = ""
            Me.m_str_direccion = ""
            Me.m_str_uid = ""
            Me.m_str_eid = ""
            ' The user id is zeroed with the other fields and only set from the argument two lines
            ' below. Moving that assignment above this block would lose it.
            Me.m_int_id_usuario_modifico = 0
            ' Each instance creates its own Database once here. The write methods reuse it and
            ' recreate it only when it is Nothing.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub
        ''' <summary>
        ''' doc_documento_solicitud
        ''' </summary>
        ''' <remarks>Rutina de inicializacion de parametros por ID</remarks>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            ' Same reset as the other constructor, followed by loading the record with this id. If
            ' no row is found, the instance keeps the reset values and no error is raised.
            MyBase.New(p_id, p_int_idUsuarioModifico)

            Me.a_str_documento_solicitud = ""
            Me.a_str_email = ""
            Me.a_str_fax = ""
            Me.a_str_telefono = ""
            Me.a_str_solicitante = ""
            Me.a_str_motivoServicio = ""
            Me.a_bol_solucionTelefonica = False
            Me.a_int_id_departamentoSolicitud = 0
            Me.a_str_departamentoSolicitud_aux = ""
            Me.a_int_id_medioSolicitud = 0
            Me.a_str_medioSolicitud_aux = ""
            Me.a_int_id_equipo = 0
            Me.a_str_equipo_aux = ""
            Me.a_int_id_sucursal = 0
            Me.a_str_sucursal_aux = ""
            Me.a_int_id_zona = 0
            Me.a_str_zona_aux = ""
            Me.a_str_cargo = ""
            Me.a_str_direccion = ""
            Me.m_str_documento_solicitud = ""
            Me.m_str_email = ""
            Me.m_str_fax = ""
            Me.m_str_telefono = ""
            Me.m_str_solicitante = ""
            Me.m_str_motivoServicio = ""
            Me.m_bol_solucionTelefonica = False
            Me.m_int_id_departamentoSolicitud = 0
            Me.m_str_departamentoSolicitud_aux = ""
            Me.m_int_id_medioSolicitud = 0
            Me.m_str_medioSolicitud_aux = ""
            Me.m_int_id_equipo = 0
            Me.m_str_equipo_aux = ""
            Me.m_int_id_sucursal = 0
            Me.m_str_sucursal_aux = ""
            Me.m_int_id_zona = 0
            Me.m_str_zona_aux = ""
            Me.m_str_cargo = ""
            Me.m_str_direccion = ""
            Me.m_str_uid = ""
            Me.m_str_eid = ""
            Me.m_int_id_usuario_modifico = 0
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim drd_resultado As SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand

            ' The reg_ procedure is expected to return one row whose columns are read by name
            ' below. A missing column makes Item throw, which ends up in the catch.
            cmdInsertar = m_db.GetSqlStringCommand("reg_doc_documento_solicitud")
            cmdInsertar.CommandType = CommandType.StoredProcedure


            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(cmdInsertar, "@p_id", DbType.Int32, p_id)

            Try
                drd_resultado = m_db.ExecuteReader(cmdInsertar)

                ' Only the first row is read. Extra rows are ignored, and if there is no row every
                ' field keeps its default.
                If drd_resultado.Read Then
                    ' DBNull is detected by comparing the value's type name as text. A null column
                    ' leaves both the a_ and m_ value at the default set above, so the pair still
                    ' compares equal.
                    If Not drd_resultado.Item("id").GetType().ToString() = "System.DBNull" Then
                        ' Every loaded value is written to both the a_ and m_ field, so right
                        ' after loading nothing counts as changed. Of the inherited fields, this
                        ' reader fills only id and active.
                        Me.a_int_id = CType(drd_resultado.Item("id"), Integer)
                        Me.m_int_id = Me.a_int_id
                    End If
                    If Not drd_resultado.Item("uid").GetType().ToString() = "System.DBNull" Then
                        Me.m_str_uid = CType(drd_resultado.Item("uid"), String)
                    End If
                    If Not drd_resultado.Item("eid").GetType().ToString() = "System.DBNull" Then
                        Me.m_str_eid = CType(drd_resultado.Item("eid"), String)
                    End If
                    If Not drd_resultado.Item("active").GetType().ToString() = "System.DBNull" Then
                        Me.a_bol_active = CType(drd_resultado.Item("active"), Boolean)
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    ' This column name contains a dot, unlike the other columns, and must match
                    ' the procedure's result exactly.
                    If Not drd_resultado.Item("documento.solicitud").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_documento_solicitud = CType(drd_resultado.Item("documento.solicitud"), String)
                        Me.m_str_documento_solicitud = Me.a_str_documento_solicitud
                    End If
                    If Not drd_resultado.Item("email").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_email = CType(drd_resultado.Item("email"), String)
                        Me.m_str_email = Me.a_str_email
                    End If
                    If Not drd_resultado.Item("fax").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_fax = CType(drd_resultado.Item("fax"), String)
                        Me.m_str_fax = Me.a_str_fax
                    End If
                    If Not drd_resultado.Item("telefono").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_telefono = CType(drd_resultado.Item("telefono"), String)
                        Me.m_str_telefono = Me.a_str_telefono
                    End If
                    If Not drd_resultado.Item("solicitante").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_solicitante = CType(drd_resultado.Item("solicitante"), String)
                        Me.m_str_solicitante = Me.a_str_solicitante
                    End If
                    If Not drd_resultado.Item("motivoServicio").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_motivoServicio = CType(drd_resultado.Item("motivoServicio"), String)
                        Me.m_str_motivoServicio = Me.a_str_motivoServicio
                    End If
                    If Not drd_resultado.Item("solucionTelefonica").GetType().ToString() = "System.DBNull" Then
                        Me.a_bol_solucionTelefonica = CType(drd_resultado.Item("solucionTelefonica"), Boolean)
                        Me.m_bol_solucionTelefonica = Me.a_bol_solucionTelefonica
                    End If
                    If Not drd_resultado.Item("id_departamentoSolicitud").GetType().ToString() = "System.DBNull" Then
                        Me.a_int_id_departamentoSolicitud = CType(drd_resultado.Item("id_departamentoSolicitud"), Integer)
                        Me.m_int_id_departamentoSolicitud = Me.a_int_id_departamentoSolicitud
                    End If
                    If Not drd_resultado.Item("id_medioSolicitud").GetType().ToString() = "System.DBNull" Then
                        Me.a_int_id_medioSolicitud = CType(drd_resultado.Item("id_medioSolicitud"), Integer)
                        Me.m_int_id_medioSolicitud = Me.a_int_id_medioSolicitud
                    End If
                    If Not drd_resultado.Item("id_equipo").GetType().ToString() = "System.DBNull" Then
                        Me.a_int_id_equipo = CType(drd_resultado.Item("id_equipo"), Integer)
                        Me.m_int_id_equipo = Me.a_int_id_equipo
                    End If
                    If Not drd_resultado.Item("id_sucursal").GetType().ToString() = "System.DBNull" Then
                        Me.a_int_id_sucursal = CType(drd_resultado.Item("id_sucursal"), Integer)
                        Me.m_int_id_sucursal = Me.a_int_id_sucursal
                    End If
                    If Not drd_resultado.Item("id_zona").GetType().ToString() = "System.DBNull" Then
                        Me.a_int_id_zona = CType(drd_resultado.Item("id_zona"), Integer)
                        Me.m_int_id_zona = Me.a_int_id_zona
                    End If
                    If Not drd_resultado.Item("cargo").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_cargo = CType(drd_resultado.Item("cargo"), String)
                        Me.m_str_cargo = Me.a_str_cargo
                    End If
                    If Not drd_resultado.Item("direccion").GetType().ToString() = "System.DBNull" Then
                        Me.a_str_direccion = CType(drd_resultado.Item("direccion"), String)
                        Me.m_str_direccion = Me.a_str_direccion
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here and again in Finally, which also runs after the catch.
                ' The IsClosed check stops the second Close from acting twice.
                If Not drd_resultado Is Nothing Then
                    If Not drd_resultado.IsClosed Then
                        drd_resultado.Close()
                    End If
                End If
                ' The original error is rethrown as a new exception whose message starts with the
                ' class name and "New".
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not drd_resultado Is Nothing Then
                    If Not drd_resultado.IsClosed Then
                        drd_resultado.Close()
                    End If
                End If
            End Try
        End Sub

#End Region

#Region " Metodos "
        ''' <summary>
        ''' f_strActualizar
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        ''' <remarks>Ejecuta la accion actualizar</remarks>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Returns an empty string on success or the exception message on failure. A failed
            ' update is seen only through this string, never as an exception.
            Dim mensaje As String = ""
            Dim varResultado As Integer
            Dim cmdActualizar As DbCommand


            ' m_db is Nothing after deserialization, because it is NonSerialized, so it is rebuilt
            ' before use.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            cmdActualizar = m_db.GetSqlStringCommand("upd_doc_documento_solicitud")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' The id comes from a_int_id, the working copy, not from m_int_id.
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, Me.a_int_id)
            ' Each subclass parameter is added only when its a_ value differs from its m_
            ' snapshot. Example: loaded email "a@x" changed to "b@x" adds @p_email, while an
            ' untouched fax adds nothing. VB string equality treats Nothing as equal to "", so
            ' setting a loaded empty string to Nothing adds no parameter.
            If Not Me.a_bol_active = Me.m_bol_active Then
                m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Not Me.a_str_documento_solicitud = Me.m_str_documento_solicitud Then
                m_db.AddInParameter(cmdActualizar, "@p_documento_solicitud", DbType.String, Me.a_str_documento_solicitud)
            End If
            If Not Me.a_str_email = Me.m_str_email Then
                m_db.AddInParameter(cmdActualizar, "@p_email", DbType.String, Me.a_str_email)
            End If
            If Not Me.a_str_fax = Me.m_str_fax Then
                m_db.AddInParameter(cmdActualizar, "@p_fax", DbType.String, Me.a_str_fax)
            End If
            If Not Me.a_str_telefono = Me.m_str_telefono Then
                m_db.AddInParameter(cmdActualizar, "@p_telefono", DbType.String, Me.a_str_telefono)
            End If
            If Not Me.a_str_solicitante = Me.m_str_solicitante Then
                m_db.AddInParameter(cmdActualizar, "@p_solicitante", DbType.String, Me.a_str_solicitante)
            End If
            If Not Me.a_str_motivoServicio = Me.m_str_motivoServicio Then
                m_db.AddInParameter(cmdActualizar, "@p_motivoServicio", DbType.String, Me.a_str_motivoServicio)
            End If
            If Not Me.a_bol_solucionTelefonica = Me.m_bol_solucionTelefonica Then
                m_db.AddInParameter(cmdActualizar, "@p_solucionTelefonica", DbType.Boolean, Me.a_bol_solucionTelefonica)
            End If
            If Not Me.a_int_id_departamentoSolicitud = Me.m_int_id_departamentoSolicitud Then
                m_db.AddInParameter(cmdActualizar, "@p_id_departamentoSolicitud", DbType.Int32, Me.a_int_id_departamentoSolicitud)
            End If
            If Not Me.a_int_id_medioSolicitud = Me.m_int_id_medioSolicitud Then
                m_db.AddInParameter(cmdActualizar, "@p_id_medioSolicitud", DbType.Int32, Me.a_int_id_medioSolicitud)
            End If
            If Not Me.a_int_id_equipo = Me.m_int_id_equipo Then
                m_db.AddInParameter(cmdActualizar, "@p_id_equipo", DbType.Int32, Me.a_int_id_equipo)
            End If
            If Not Me.a_int_id_sucursal = Me.m_int_id_sucursal Then
                m_db.AddInParameter(cmdActualizar, "@p_id_sucursal", DbType.Int32, Me.a_int_id_sucursal)
            End If
            If Not Me.a_int_id_zona = Me.m_int_id_zona Then
                m_db.AddInParameter(cmdActualizar, "@p_id_zona", DbType.Int32, Me.a_int_id_zona)
            End If
            If Not Me.a_str_cargo = Me.m_str_cargo Then
                m_db.AddInParameter(cmdActualizar, "@p_cargo", DbType.String, Me.a_str_cargo)
            End If
            If Not Me.a_str_direccion = Me.m_str_direccion Then
                m_db.AddInParameter(cmdActualizar, "@p_direccion", DbType.String, Me.a_str_direccion)
            End If
            ' Always sent, whatever changed. The parameter name here is capitalised differently
            ' from the one used by insert and activate.
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            ' The inherited document fields are always sent with their current a_ values, with no
            ' comparison to a snapshot.
            m_db.AddInParameter(cmdActualizar, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            m_db.AddInParameter(cmdActualizar, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            m_db.AddInParameter(cmdActualizar, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            m_db.AddInParameter(cmdActualizar, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            m_db.AddInParameter(cmdActualizar, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            m_db.AddInParameter(cmdActualizar, "@p_iva", DbType.Double, Me.a_dbl_iva)
            m_db.AddInParameter(cmdActualizar, "@p_total", DbType.Double, Me.a_dbl_total)
            m_db.AddInParameter(cmdActualizar, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(cmdActualizar, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            m_db.AddInParameter(cmdActualizar, "@p_trm", DbType.Double, Me.a_dbl_trm)
            m_db.AddInParameter(cmdActualizar, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            m_db.AddInParameter(cmdActualizar, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            m_db.AddInParameter(cmdActualizar, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            m_db.AddInParameter(cmdActualizar, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            m_db.AddInParameter(cmdActualizar, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            m_db.AddInParameter(cmdActualizar, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            m_db.AddInParameter(cmdActualizar, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            m_db.AddInParameter(cmdActualizar, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            m_db.AddInParameter(cmdActualizar, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            m_db.AddInParameter(cmdActualizar, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            m_db.AddInParameter(cmdActualizar, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmdActualizar, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            m_db.AddInParameter(cmdActualizar, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            m_db.AddInParameter(cmdActualizar, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            m_db.AddInParameter(cmdActualizar, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            m_db.AddInParameter(cmdActualizar, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            m_db.AddInParameter(cmdActualizar, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)

            Try
                ' When a transaction is given, the command runs on that transaction's connection,
                ' and committing or rolling back is left to the caller. Otherwise Database opens
                ' and closes its own connection.
                If Not p_trn Is Nothing Then
                    varResultado = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    varResultado = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                ' The returned message carries no class or method prefix, unlike f_strActivar's.
                mensaje = ex.Message
            End Try
            ' The m_ snapshot is not refreshed, so calling this again on the same instance adds
            ' the same changed parameters again.
            Return mensaje
        End Function

        ''' <summary>
        ''' f_strInsertar
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        ''' <remarks>Ejecuta la accion insertar</remarks>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' Rebuilds m_db when it is Nothing, as after deserialization.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim drd_resultado As SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand
            cmdInsertar = m_db.GetSqlStringCommand("ins_doc_documento_solicitud")
            Dim v_str_retorno As String = ""
            ' uid and eid are stored before the command runs. The getters return them even when
            ' the insert then fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, Me.m_str_eid)
            ' Every subclass field is sent here regardless of the m_ snapshot, so defaults such as
            ' "" and 0 are written for fields the caller never set.
            m_db.AddInParameter(cmdInsertar, "@p_documento_solicitud", DbType.String, Me.a_str_documento_solicitud)
            m_db.AddInParameter(cmdInsertar, "@p_email", DbType.String, Me.a_str_email)
            m_db.AddInParameter(cmdInsertar, "@p_fax", DbType.String, Me.a_str_fax)
            m_db.AddInParameter(cmdInsertar, "@p_telefono", DbType.String, Me.a_str_telefono)
            m_db.AddInParameter(cmdInsertar, "@p_solicitante", DbType.String, Me.a_str_solicitante)
            m_db.AddInParameter(cmdInsertar, "@p_motivoServicio", DbType.String, Me.a_str_motivoServicio)
            m_db.AddInParameter(cmdInsertar, "@p_solucionTelefonica", DbType.Boolean, Me.a_bol_solucionTelefonica)
            m_db.AddInParameter(cmdInsertar, "@p_id_departamentoSolicitud", DbType.Int32, Me.a_int_id_departamentoSolicitud)
            m_db.AddInParameter(cmdInsertar, "@p_id_medioSolicitud", DbType.Int32, Me.a_int_id_medioSolicitud)
            m_db.AddInParameter(cmdInsertar, "@p_id_equipo", DbType.Int32, Me.a_int_id_equipo)
            m_db.AddInParameter(cmdInsertar, "@p_id_sucursal", DbType.Int32, Me.a_int_id_sucursal)
            m_db.AddInParameter(cmdInsertar, "@p_id_zona", DbType.Int32, Me.a_int_id_zona)
            m_db.AddInParameter(cmdInsertar, "@p_cargo", DbType.String, Me.a_str_cargo)
            m_db.AddInParameter(cmdInsertar, "@p_direccion", DbType.String, Me.a_str_direccion)

            m_db.AddInParameter(cmdInsertar, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            m_db.AddInParameter(cmdInsertar, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            m_db.AddInParameter(cmdInsertar, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            m_db.AddInParameter(cmdInsertar, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            m_db.AddInParameter(cmdInsertar, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            m_db.AddInParameter(cmdInsertar, "@p_iva", DbType.Double, Me.a_dbl_iva)
            m_db.AddInParameter(cmdInsertar, "@p_total", DbType.Double, Me.a_dbl_total)
            m_db.AddInParameter(cmdInsertar, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(cmdInsertar, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            m_db.AddInParameter(cmdInsertar, "@p_trm", DbType.Double, Me.a_dbl_trm)
            m_db.AddInParameter(cmdInsertar, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            m_db.AddInParameter(cmdInsertar, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            m_db.AddInParameter(cmdInsertar, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            m_db.AddInParameter(cmdInsertar, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            m_db.AddInParameter(cmdInsertar, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            m_db.AddInParameter(cmdInsertar, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            m_db.AddInParameter(cmdInsertar, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            m_db.AddInParameter(cmdInsertar, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            m_db.AddInParameter(cmdInsertar, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            m_db.AddInParameter(cmdInsertar, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            m_db.AddInParameter(cmdInsertar, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmdInsertar, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            m_db.AddInParameter(cmdInsertar, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            m_db.AddInParameter(cmdInsertar, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            m_db.AddInParameter(cmdInsertar, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            m_db.AddInParameter(cmdInsertar, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            m_db.AddInParameter(cmdInsertar, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)
            ' The same stored user id is sent both as creator and as modifier of the new record.
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            ' The finished command and the optional transaction go to f_str_crearDocumento,
            ' inherited from the base class, and its string result is returned unchanged. The m_
            ' snapshot is left as it was.
            Return f_str_crearDocumento(cmdInsertar, p_trn)

        End Function


        ''' <summary>
        ''' f_strActivar
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        ''' <remarks>Activa o inactiva el registro actual</remarks>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Returns an empty string on success or a message prefixed with the class and method
            ' name on failure.
            Dim mensaje As String = ""
            Dim varResultado As Integer
            Dim cmdActivar As DbCommand
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            cmdActivar = m_db.GetSqlStringCommand("act_doc_documento_solicitud")
            cmdActivar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActivar, "@p_id", DbType.Int32, Me.a_int_id)
            ' Sends the current a_bol_active without comparing it to m_bol_active, so the
            ' procedure always receives the active flag, even when it did not change.
            m_db.AddInParameter(cmdActivar, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmdActivar, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    varResultado = m_db.ExecuteNonQuery(cmdActivar, p_trn)
                Else
                    varResultado = m_db.ExecuteNonQuery(cmdActivar)
                End If
            Catch ex As Exception
                mensaje = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try

            Return mensaje
        End Function

        ''' <summary>
        ''' f_strActivarXID
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        ''' <remarks>Activa o inactiva el registro por ID</remarks>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            ' Shared counterpart of f_strActivar that needs no loaded instance. The id and flag
            ' arrive as strings, and p_trn may be Nothing.
            Dim mensaje As String = ""
            Dim varResultado As Integer
            Dim dtbConexion As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmdTmp As DbCommand

            cmdTmp = dtbConexion.GetSqlStringCommand("act_doc_documento_solicitud")
            cmdTmp.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric id such as "abc" raises an exception to
            ' the caller instead of being returned as a message.
            dtbConexion.AddInParameter(cmdTmp, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other text, including "", "false" or
            ' "1", sends True.
            dtbConexion.AddInParameter(cmdTmp, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            dtbConexion.AddInParameter(cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    varResultado = dtbConexion.ExecuteNonQuery(cmdTmp, p_trn)
                Else
                    varResultado = dtbConexion.ExecuteNonQuery(cmdTmp)
                End If
            Catch ex As Exception
                ' The message starts with the method name, without a class name.
                mensaje = " - f_strActivarXID : " & ex.Message
            End Try

            Return mensaje
        End Function


#End Region

#Region " Operaciones Sobre la clase "

        ''' <summary>
        ''' f_dttdoc_documento_solicitudes
        ''' </summary>
        ''' <returns>Retorna un DataTable </returns>
        ''' <remarks>Retorna los registros en forma tabular</remarks>
        Public Shared Function f_dttdoc_documento_solicitudes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            ' Shared listing. An empty eid picks the unscoped procedure, and a non-empty eid picks
            ' the _m procedure and passes it as @p_eid. Because VB string equality treats Nothing
            ' as "", a Nothing eid also selects the unscoped procedure.
            Dim dst As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_doc_documento_solicitudes")
            Else
                cmd = db.GetSqlStringCommand("sel_doc_documento_solicitudes_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are each added only when non-empty, so the procedure
            ' must accept any of them being absent.
            If p_str_filtro <> "" Then
                db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If p_str_orden <> "" Then
                db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            End If

            If p_str_campos <> "" Then
                db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                dst = db.ExecuteDataSet(cmd)
                ' The table is renamed with a dot in its name. The listing function below uses an
                ' underscore instead, so code that looks tables up by name must use the matching
                ' one.
                dst.Tables(0).TableName = "doc_documento.solicitud"
                Return dst.Tables(0)
            Catch ex As Exception
                ' Errors are rethrown with a method-name prefix rather than returned, unlike the
                ' write methods.
                Throw New Exception("f_dttdoc_documento.solicitudes : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' f_dttListadoc_documento_solicitudes
        ''' </summary>
        ''' <returns>Retorna un DataTable </returns>
        ''' <remarks>Retorna los registros en forma tabular</remarks>
        Public Shared Function f_dttListadoc_documento_solicitudes(ByVal p_str_eid As String) As DataTable
            ' Same eid-based choice between the plain and _m procedure as the function above, with
            ' no filter, order or field arguments.
            Dim dst As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_doc_documento_solicitudes")
            Else
                cmd = db.GetSqlStringCommand("lis_doc_documento_solicitudes_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure

            Try
                dst = db.ExecuteDataSet(cmd)
                dst.Tables(0).TableName = "doc_documento_solicitud"
                Return dst.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documento.solicitudes : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' f_str_enlazarAuxiliares
        ''' </summary>
        ''' <remarks>Carga las descripciones auxiliares del registro actual</remarks>
        Public Sub f_str_enlazarAuxiliares()
            ' Fills the five descriptive _aux strings for the record whose id is in a_int_id.
            ' Nothing else on the instance changes.
            Dim dst As New DataSet
            Dim cmd As DbCommand
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            cmd = m_db.GetSqlStringCommand("reg_doc_documento_solicitud_aux")
            cmd.CommandType = CommandType.StoredProcedure

            ' Looks up by a_int_id, the working id, so it works on a loaded instance or after the
            ' caller sets the id.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

            Try
                dst = m_db.ExecuteDataSet(cmd)
                ' The fields change only when exactly one table with exactly one row comes back.
                ' With zero or several rows, the previous _aux values stay as they were.
                If dst.Tables.Count = 1 AndAlso dst.Tables(0).Rows.Count = 1 Then
                    ' CType of a DBNull column to String throws, so a null description ends up in
                    ' the catch below. Any strings already assigned before the failing column keep
                    ' their new values.
                    Me.a_str_departamentoSolicitud_aux = CType(dst.Tables(0).Rows(0).Item("departamentoSolicitud"), String)
                    Me.a_str_medioSolicitud_aux = CType(dst.Tables(0).Rows(0).Item("medioSolicitud"), String)
                    Me.a_str_equipo_aux = CType(dst.Tables(0).Rows(0).Item("equipo"), String)
                    Me.a_str_sucursal_aux = CType(dst.Tables(0).Rows(0).Item("sucursal"), String)
                    Me.a_str_zona_aux = CType(dst.Tables(0).Rows(0).Item("zona"), String)
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' f_strActualizar_doc_documento_solicitud_aux
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        Public Function f_strActualizar_doc_documento_solicitud_aux(ByVal p_str_uid As String, ByVal p_str_documento_solicitud As String, ByVal p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud As String, ByVal p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo As String, ByVal p_str_documento_solicitud_medioSolicitud_medioSolicitud As String, ByVal p_str_documento_solicitud_medioSolicitud_medioSolicitud_codigo As String, ByVal p_str_documento_solicitud_equipo_equipo As String, ByVal p_str_documento_solicitud_equipo_equipo_codigo As String, ByVal p_str_documento_solicitud_equipo_equipo_serial As String, ByVal p_str_documento_solicitud_sucursal_sucursal As String, ByVal p_str_documento_solicitud_sucursal_sucursal_codigo As String, ByVal p_str_documento_solicitud_zona_zona As String, ByVal p_str_documento_solicitud_zona_zona_codigo As String) As String
            ' Sends uid, the document text, and the name and code of the department, medium,
            ' branch and zone, plus the equipment's name, code and serial. It uses m_db directly,
            ' so m_db must already be set, as it is after either constructor.
            Dim dst As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand
            cmd = m_db.GetSqlStringCommand("ins_doc_documento_solicitud_aux")
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_documento_solicitud", DbType.String, p_str_documento_solicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_departamentoSolicitud_departamentoSolicitud", DbType.String, p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo", DbType.String, p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_medioSolicitud_medioSolicitud", DbType.String, p_str_documento_solicitud_medioSolicitud_medioSolicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_medioSolicitud_medioSolicitud_codigo", DbType.String, p_str_documento_solicitud_medioSolicitud_medioSolicitud_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo", DbType.String, p_str_documento_solicitud_equipo_equipo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo_codigo", DbType.String, p_str_documento_solicitud_equipo_equipo_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo_serial", DbType.String, p_str_documento_solicitud_equipo_equipo_serial)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_sucursal_sucursal", DbType.String, p_str_documento_solicitud_sucursal_sucursal)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_sucursal_sucursal_codigo", DbType.String, p_str_documento_solicitud_sucursal_sucursal_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_zona_zona", DbType.String, p_str_documento_solicitud_zona_zona)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_zona_zona_codigo", DbType.String, p_str_documento_solicitud_zona_zona_codigo)

            Try
                dst = m_db.ExecuteDataSet(cmd)
                ' The result is the v_count column of the first row of the last table returned.
                ' Example: with two result sets, Tables.Count - 1 = 1 selects the second. No table
                ' or no row throws and is caught below.
                v_str_resultado = CType(dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count"), String)
                dst.Dispose()
            Catch ex As Exception
                ' Any failure returns the exception text in place of the count, so the caller
                ' receives either the count as text or an error message in the same string.
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function


        ''' <summary>
        ''' f_strInsertar_doc_documento_solicitud_aux
        ''' </summary>
        ''' <returns>Retorna un string </returns>
        Public Function f_strInsertar_doc_documento_solicitud_aux(ByVal p_str_uid As String, ByVal p_str_documento_solicitud As String, ByVal p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud As String, ByVal p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo As String, ByVal p_str_documento_solicitud_medioSolicitud_medioSolicitud As String, ByVal p_str_documento_solicitud_medioSolicitud_medioSolicitud_codigo As String, ByVal p_str_documento_solicitud_equipo_equipo As String, ByVal p_str_documento_solicitud_equipo_equipo_codigo As String, ByVal p_str_documento_solicitud_equipo_equipo_serial As String, ByVal p_str_documento_solicitud_sucursal_sucursal As String, ByVal p_str_documento_solicitud_sucursal_sucursal_codigo As String, ByVal p_str_documento_solicitud_zona_zona As String, ByVal p_str_documento_solicitud_zona_zona_codigo As String) As String
            ' Builds the same command as f_strActualizar_doc_documento_solicitud_aux, for the same
            ' procedure and with the same parameters, and likewise needs m_db to be set
            ' beforehand.
            Dim dst As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand
            cmd = m_db.GetSqlStringCommand("ins_doc_documento_solicitud_aux")
            cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_documento_solicitud", DbType.String, p_str_documento_solicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_departamentoSolicitud_departamentoSolicitud", DbType.String, p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo", DbType.String, p_str_documento_solicitud_departamentoSolicitud_departamentoSolicitud_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_medioSolicitud_medioSolicitud", DbType.String, p_str_documento_solicitud_medioSolicitud_medioSolicitud)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_medioSolicitud_medioSolicitud_codigo", DbType.String, p_str_documento_solicitud_medioSolicitud_medioSolicitud_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo", DbType.String, p_str_documento_solicitud_equipo_equipo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo_codigo", DbType.String, p_str_documento_solicitud_equipo_equipo_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_equipo_equipo_serial", DbType.String, p_str_documento_solicitud_equipo_equipo_serial)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_sucursal_sucursal", DbType.String, p_str_documento_solicitud_sucursal_sucursal)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_sucursal_sucursal_codigo", DbType.String, p_str_documento_solicitud_sucursal_sucursal_codigo)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_zona_zona", DbType.String, p_str_documento_solicitud_zona_zona)
            m_db.AddInParameter(cmd, "@p_documento_solicitud_zona_zona_codigo", DbType.String, p_str_documento_solicitud_zona_zona_codigo)

            Try
                dst = m_db.ExecuteDataSet(cmd)
                ' The count is read the same way, from v_count in the first row of the last table.
                ' A missing table or row makes the exception message the return value.
                v_str_resultado = CType(dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count"), String)
                dst.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function


#End Region


    End Class

End Namespace
