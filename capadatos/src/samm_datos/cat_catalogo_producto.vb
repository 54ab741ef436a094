Imports System.Data.SqlClient

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Producto del catálogo (cat_catalogo.producto), hijo de cat_catalogo con el mismo id. El
    ''' nombre del producto tiene su a_ público y su m_ cargado; la actualización envía el nombre sólo
    ''' cuando cambió, y los campos de cat_catalogo siempre.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo_producto
        Inherits cat_catalogo

        Public a_str_catalogo_producto As String = ""

        ''' <summary>
        ''' The product name as read by the loading constructor. Neither update nor insert refreshes
        ''' it, so after a successful update a second call sends the same changed name again.
        ''' </summary>
        Private m_str_catalogo_producto As String = ""

        ''' <summary>
        ''' Audit codes, filled from the uid and eid columns on load or from the arguments of
        ''' f_strInsertar. Only the insert sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id given to the constructor. It is sent as the modifier on update and as both
        ''' creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' This field is excluded from serialization and set only in constructors. A deserialized
        ''' object therefore holds Nothing here until f_strInsertar rebuilds it.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        Public Sub New()
            ' The parameterless form records user 0 as the modifier.
            Me.New(0)
        End Sub

        Public Sub New(p_int_idUsuarioModifico As Integer)
            MyBase.New(p_int_idUsuarioModifico)
            ' Each instance builds its own Database object from the SAMM connection string read
            ' through conexion.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            MyBase.New(p_id, p_int_idUsuarioModifico)
            Dim _drd_datos As SqlDataReader = Nothing
            Dim _cmd_comando As Common.DbCommand
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' The procedure name is passed as command text. Setting CommandType to StoredProcedure
            ' on the next line is what makes it run as a procedure call.
            _cmd_comando = m_db.GetSqlStringCommand("reg_cat_catalogo_producto")
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                _drd_datos = m_db.ExecuteReader(_cmd_comando)
                ' No exception is raised when no row matches p_id. Every field keeps its default
                ' and a_int_id stays 0, which is how a missing record shows.
                If _drd_datos.Read Then
                    ' A NULL column is detected by the runtime type name of its value and skipped.
                    ' The a_ and m_ fields are set together, so the loaded state counts as
                    ' unchanged.
                    If _drd_datos("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = _drd_datos("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If _drd_datos("uid").GetType().ToString() <> "System.DBNull" Then Me.m_str_uid = _drd_datos("uid")
                    If _drd_datos("eid").GetType().ToString() <> "System.DBNull" Then Me.m_str_eid = _drd_datos("eid")
                    If _drd_datos("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = _drd_datos("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If _drd_datos("catalogo.producto").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_catalogo_producto = _drd_datos("catalogo.producto")
                        Me.m_str_catalogo_producto = Me.a_str_catalogo_producto
                    End If
                End If
            Catch ex As Exception
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
                ' The caught exception is replaced by a new one that carries only its message,
                ' prefixed with the runtime type name, so a subclass shows its own name.
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Devuelve "" o el texto del error.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim _int_numeroFilasActualizadas As Integer
            Dim _str_MensajeError As String = ""
            Dim _cmd_comando As Common.DbCommand
            _cmd_comando = m_db.GetSqlStringCommand("upd_cat_catalogo_producto")
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' Active and the product name are sent only when the a_ value differs from the loaded
            ' m_ copy. For example, a name loaded as "Tornillo" and set to "Tornillo M6" adds
            ' @p_catalogo_producto, while an untouched name is left out of the call.
            If Not Me.a_bol_active = Me.m_bol_active Then m_db.AddInParameter(_cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            If Not Me.a_str_catalogo_producto = Me.m_str_catalogo_producto Then m_db.AddInParameter(_cmd_comando, "@p_catalogo_producto", DbType.String, Me.a_str_catalogo_producto)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' The catalogue fields inherited from cat_catalogo are sent on every update with their
            ' current a_ values, whether or not they changed since loading.
            m_db.AddInParameter(_cmd_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            m_db.AddInParameter(_cmd_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            m_db.AddInParameter(_cmd_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            m_db.AddInParameter(_cmd_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            m_db.AddInParameter(_cmd_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            m_db.AddInParameter(_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            m_db.AddInParameter(_cmd_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            m_db.AddInParameter(_cmd_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            m_db.AddInParameter(_cmd_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            m_db.AddInParameter(_cmd_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            m_db.AddInParameter(_cmd_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)

            Try
                ' With a transaction, the command runs on that transaction's connection, so it
                ' commits or rolls back together with the caller's other work.
                If p_trn IsNot Nothing Then
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando, p_trn)
                Else
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando)
                End If
            Catch ex As Exception
                ' Failures are returned as the exception message instead of being thrown. The
                ' affected row count is not checked, so an id that matches no row still returns an
                ' empty string.
                _str_MensajeError = ex.Message
            End Try
            Return _str_MensajeError
        End Function

        ''' <summary>
        ''' Inserta el producto y su fila de cat_catalogo; deja el id nuevo en a_int_id. Devuelve "",
        ''' "No se insertó el registro" o el texto del error.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            ' Rebuilds the connection object that serialization drops, before the command is
            ' created from it.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim _drd_datos As SqlDataReader = Nothing
            Dim _cmd_comando As Common.DbCommand
            Dim _str_error As String = ""
            ' uid and eid are stored on the object before execution, so they stay set even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            _cmd_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_producto")
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(_cmd_comando, "@p_eid", DbType.String, m_str_eid)

            ' a_bol_active is not sent on insert. The name and the same eleven catalogue fields
            ' used by the update are sent as they stand.
            m_db.AddInParameter(_cmd_comando, "@p_catalogo_producto", DbType.String, Me.a_str_catalogo_producto)

            m_db.AddInParameter(_cmd_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            m_db.AddInParameter(_cmd_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            m_db.AddInParameter(_cmd_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            m_db.AddInParameter(_cmd_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            m_db.AddInParameter(_cmd_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            m_db.AddInParameter(_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            m_db.AddInParameter(_cmd_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            m_db.AddInParameter(_cmd_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            m_db.AddInParameter(_cmd_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            m_db.AddInParameter(_cmd_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            m_db.AddInParameter(_cmd_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    _drd_datos = m_db.ExecuteReader(_cmd_comando, p_trn)
                Else
                    _drd_datos = m_db.ExecuteReader(_cmd_comando)
                End If
                ' The procedure must return the new id in column "id" of its first row. No row
                ' gives the text message rather than an exception, and a_int_id then keeps its
                ' earlier value.
                If _drd_datos.Read Then
                    ' The m_ copies are not updated here, so every a_ field that differs from its
                    ' default counts as changed for the next f_strActualizar. A NULL id fails the
                    ' conversion and comes back as the exception message.
                    Me.a_int_id = _drd_datos("id")
                Else
                    _str_error = "No se insertó el registro"
                End If
            Catch ex As Exception
                _str_error = ex.Message
            Finally
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
            End Try
            Return _str_error
        End Function

    End Class
End Namespace
