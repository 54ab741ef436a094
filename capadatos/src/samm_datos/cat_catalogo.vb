' Loads one catalog item row into an object and runs the stored procedures for that item, using
' Enterprise Library Database objects built from conexion. Shared functions open their own
' Database per call and return the first table of the result. Instance methods use the m_db field
' that either constructor sets. The loading constructor copies each column into a public a_ field
' and a protected m_ field. Callers then edit the a_ fields, and f_strActualizar sends only those
' that now differ. Query methods rethrow failures as a new Exception, while write methods return
' an empty string on success and the error text on failure.
Namespace capadatos.samm_datos
    ''' <summary>
    ''' The class is marked Serializable and m_db is NonSerialized, so a deserialized copy keeps
    ''' every a_ and m_ value and every key but has m_db set to Nothing.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo
        '--- atributos de la tabla
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' The a_ fields are the working values that callers read and edit. Every a_ field except
        ''' the four _aux strings has an m_ twin, and f_strActualizar compares each pair before the
        ''' update.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_catalogo As String = ""
        Public a_str_catalogo_codigo As String = ""
        Public a_str_codigoInventario As String = ""
        Public a_dbl_precioVenta As Double = 0
        Public a_int_tiempoConsecucion As Integer = 0
        Public a_bol_esNacional As Boolean = True
        Public a_int_id_familia As Integer = 0
        ''' <summary>
        ''' The _aux strings have no m_ twin and neither insert nor update sends them. Only
        ''' f_str_enlazarAuxiliares fills them, from the columns familia, subTipoCatalogo, unidad
        ''' and impuesto.
        ''' </summary>
        Public a_str_familia_aux As String = ""
        Public a_int_id_subTipoCatalogo As Integer = 0
        Public a_str_subTipoCatalogo_aux As String = ""
        Public a_int_id_unidad As Integer = 0
        Public a_str_unidad_aux As String = ""
        Public a_int_id_impuesto As Integer = 0
        Public a_str_impuesto_aux As String = ""
        Public a_str_descripcion As String = ""
        Public a_bol_bloquearCostear As Boolean = False

        ''' <summary>
        ''' Each call builds a new cat_subtipoCatalogo from the current a_int_id_subTipoCatalogo and
        ''' this object's user id, then returns that object's a_int_id_tipoCatalogo. Nothing is
        ''' cached, so the result follows later edits to the subtype id, and a subtype id of 0 is
        ''' passed on unchanged.
        ''' </summary>
        Public Function a_int_id_tipoCatalogo() As Integer
            Dim o_subtipoCatalogo As New cat_subtipoCatalogo(Me.a_int_id_subTipoCatalogo, f_int_getIdUsuarioModifico)
            Return o_subtipoCatalogo.a_int_id_tipoCatalogo
        End Function

        Public Shared Function f_dtt_resumenCatalogoXFamilia(ByVal p_int_idFamilia As Integer, ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                dbc_comando = db_conexion.GetSqlStringCommand("a_sel_gen_numCatalogoXFamilia")
            Else
                dbc_comando = db_conexion.GetSqlStringCommand("a_sel_gen_numCatalogoXFamilia_m")
                db_conexion.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' CommandType is set after the eid branch. Parameters added before this line stay on
            ' the command, so the order of the two steps does not change what is sent.
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            db_conexion.AddInParameter(dbc_comando, "@p_idFamilia", DbType.String, p_int_idFamilia)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                ' Only the first result table is returned, renamed cat_catalogo so callers can
                ' find it by that name. Any further result sets from the procedure are not
                ' returned.
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                ' The new exception carries only the original message, prefixed with a function
                ' label. The original exception object is not attached.
                Throw New Exception("f_dtt_resumenCatalogo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Shared overload that looks up one catalog item in one price list through
        ''' sel_cat_catalogo_ListaDePrecios. An instance method with the same name takes a single
        ''' String, and VB chooses between the two by argument list. This overload does not rename
        ''' the table, so it keeps the default name from the data set fill.
        ''' </summary>
        Public Shared Function f_dtt_catalogo_listaPrecios(p_int_idCatalogo As Integer, p_int_id_listaPrecios As Integer) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("sel_cat_catalogo_ListaDePrecios")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            ' Both ids are sent as DbType.String parameters even though they are Integers here.
            db_conexion.AddInParameter(dbc_comando, "@p_id_cat_catalogo", DbType.String, p_int_idCatalogo)
            db_conexion.AddInParameter(dbc_comando, "@p_id_listaPrecio", DbType.String, p_int_id_listaPrecios)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                ' The generic "error : " prefix does not name this function, so the text alone
                ' does not show which query failed.
                Throw New Exception("error : " & ex.Message)
            End Try
        End Function


        Public Shared Function f_dtt_movimientosElemento(p_int_idCatalogo As Integer) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("_movimientosElemento")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            db_conexion.AddInParameter(dbc_comando, "@p_id", DbType.String, p_int_idCatalogo)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("error : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Deletes the stock rows in cat_catalogo_bodega for the id given in p_int_id, not for this
        ''' instance's a_int_id. It opens its own Database instead of m_db, so it works even when
        ''' m_db is Nothing. It returns "" on success and throws on failure, unlike the other write
        ''' methods, which return the error text.
        ''' </summary>
        Public Function f_str_eliminarExistencias(p_int_id As Integer) As String
            Dim dst_contenedor As New DataSet
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Try
                ' The Integer is joined straight into the text command. For p_int_id = 15 the
                ' statement sent is "delete from cat_catalogo_bodega where id_catalogo=15", and a
                ' value of 0 removes only rows whose id_catalogo is 0.
                dst_contenedor = db_conexion.ExecuteDataSet(CommandType.Text, "delete from cat_catalogo_bodega where id_catalogo=" & p_int_id)
                Return ""
            Catch ex As Exception
                Throw New Exception("f_dtt_resumenEquipo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns rows from mob_repuestosSugeridos for the id in p_int_idOT. Only the first table
        ''' is returned, not renamed, and failures are rethrown with the generic "error : " prefix.
        ''' </summary>
        Public Shared Function f_dtt_repuestosSugeridos(p_int_idOT As Integer) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("mob_repuestosSugeridos")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            db_conexion.AddInParameter(dbc_comando, "@p_idOT", DbType.String, p_int_idOT)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("error : " & ex.Message)
            End Try
        End Function

        '######################################################################
        '######################################################################
        '################# Funciones de Configuracion #########################
        '######################################################################
        '######################################################################

#Region "Catalogos"

        ''' <summary>
        ''' Retorna los catalogos, que esten configurados para el tipo de servicio
        ''' </summary>
        Public Shared Function f_dtt_catalogosXTipoServicio(p_int_idTipoServicio As Integer, p_int_idTercero As Integer) As DataTable
            ' Numeric overload. Both ids go to _catalogosXTipoServicio as Int64 parameters,
            ' widened from Integer. The String overload calls the same procedure with only
            ' @p_codTipoServicio, so the procedure receives either the two ids or the code, never
            ' both.
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("_catalogosXTipoServicio")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            ' An id of 0 is still sent as 0, not left out, so any filtering on zero is up to the
            ' procedure.
            db_conexion.AddInParameter(dbc_comando, "@p_idTipoServicio", DbType.Int64, p_int_idTipoServicio)
            db_conexion.AddInParameter(dbc_comando, "@p_idTercero", DbType.Int64, p_int_idTercero)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                ' The table is renamed cat_catalogo in both overloads, so callers get the same
                ' table name whichever overload they use.
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_catalogosXTipoServicio : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Retorna los catalogos, que esten configurados para el tipo de servicio
        ''' </summary>
        Public Shared Function f_dtt_catalogosXTipoServicio(p_str_codTipoServicio As String) As DataTable
            ' String overload. It sends only the service type code, with no third-party id. An
            ' empty string is still sent as a parameter value, not omitted as some selects in this
            ' class do.
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("_catalogosXTipoServicio")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            db_conexion.AddInParameter(dbc_comando, "@p_codTipoServicio", DbType.String, p_str_codTipoServicio)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_catalogosXTipoServicio : " & ex.Message)
            End Try
        End Function

#End Region

        '######################################################################
        '######################################################################
        '################# Funciones de Inventarios ###########################
        '######################################################################
        '######################################################################

#Region "Inventario"

        ''' <summary>
        ''' Returns the inventory rows for one catalog id from a_sel_cat_obtenerInventario. This is
        ''' the only query here that names its table cat_inventario instead of cat_catalogo, so
        ''' consumers must look for that name.
        ''' </summary>
        Public Shared Function f_dtt_obtenerInventario(p_int_idCatalogo As Integer) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            dbc_comando = db_conexion.GetSqlStringCommand("a_sel_cat_obtenerInventario")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            db_conexion.AddInParameter(dbc_comando, "@p_idCatalogo", DbType.String, p_int_idCatalogo)

            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_inventario"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_obtenerInventario : " & ex.Message)
            End Try
        End Function

#End Region

        '################## Fin Inventarios ###################################

#Region " Variables "
        '--- conexion a la base de datos
        <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        '--- valores originales
        Protected m_int_id As Integer = 0
        ''' <summary>
        ''' The m_ fields hold the values as last loaded. Only the loading constructor writes them,
        ''' and only f_strActualizar reads them. After an insert, activation or update they still
        ''' hold the loaded values, or the declared defaults on an object built with the user-only
        ''' constructor.
        ''' </summary>
        Protected m_bol_active As Boolean = True
        Protected m_str_catalogo As String = ""
        Protected m_str_catalogo_codigo As String = ""
        Protected m_str_codigoInventario As String = ""
        Protected m_dbl_precioVenta As Double = 0
        Protected m_int_tiempoConsecucion As Integer = 0
        Protected m_bol_esNacional As Boolean = True
        Protected m_int_id_familia As Integer = 0
        Protected m_str_familia_aux As String = ""
        Protected m_int_id_subTipoCatalogo As Integer = 0
        Protected m_str_subTipoCatalogo_aux As String = ""
        Protected m_int_id_unidad As Integer = 0
        Protected m_str_unidad_aux As String = ""
        Protected m_int_id_impuesto As Integer = 0
        Protected m_str_impuesto_aux As String = ""
        Protected m_str_descripcion As String = ""
        Protected m_bol_bloquearCostear As Boolean = False
        '--- control de llaves
        Private m_str_uid As String = ""
        ''' <summary>
        ''' The private uid and eid come from the loaded row or from the arguments of f_strInsertar,
        ''' and are exposed only through the getters. f_strActualizar never sends them, so changing
        ''' them requires a new insert.
        ''' </summary>
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id given to either constructor. It is sent as the modifying user on update and
        ''' activation and as both creating and modifying user on insert. a_int_id_tipoCatalogo also
        ''' passes it to cat_subtipoCatalogo.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
#End Region

#Region "Métodos Get and Set"

        ''' <summary>
        ''' There are no setters for the key fields, so uid and eid change only through the loading
        ''' constructor or f_strInsertar.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        ''' <summary>
        ''' The same value is used for every user parameter this instance sends, so all changes made
        ''' through one object are recorded under one user.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

#End Region

#Region "Métodos Generador"

        ''' <summary>
        ''' Constructor for a new item. It creates m_db and stores the user, and leaves every field
        ''' at its declared default: active and esNacional True, ids and numbers 0, strings empty.
        ''' f_strInsertar sends that state for any field the caller does not set.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loading constructor. It runs reg_cat_catalogo for p_id and, if a row comes back, copies
        ''' each non-null column into both its a_ and m_ field. An object loaded this way therefore
        ''' has no pending changes.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dtr_lector As SqlClient.SqlDataReader = Nothing
            Dim dbc_comando As System.Data.Common.DbCommand
            'Aquí la llamada al procedimiento almacenado, cuyo nombre se construye, según ../capadatos/sam_datos.xml
            dbc_comando = Me.m_db.GetSqlStringCommand("reg_cat_catalogo")
            ' The command text is a procedure name, so CommandType must be StoredProcedure before
            ' execution, or the name would run as plain SQL text.
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
            'Aquí los parámetros con que cuenta el procedimiento almacenado, según reg_cat_catalogo.sql

            Me.m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
            'Aquí el bloque de instrucciones que asignan los valores del
            'resultado de la consulta de los datos de la fila a las  
            'variables miembro de la clase
            Try
                ' The reader stays open until the Finally block closes it, so every column is read
                ' from the single current row.
                dtr_lector = Me.m_db.ExecuteReader(dbc_comando)
                'Aquí el control de llaves + columnas

                If dtr_lector.Read Then
                    ' Null columns are detected by the type name "System.DBNull". A null column is
                    ' skipped and leaves both fields at their defaults. For example, a null
                    ' precioVenta keeps a_ and m_ at 0, so f_strActualizar sends it only if a
                    ' caller later changes it.
                    If dtr_lector("id").GetType().ToString <> "System.DBNull" Then
                        ' If no row matches p_id, Read returns False, no exception occurs and
                        ' a_int_id stays 0. That 0 is the only sign the load found nothing.
                        Me.a_int_id = CInt(dtr_lector("id"))
                        Me.m_int_id = Me.a_int_id
                    End If

                    If dtr_lector("uid").GetType().ToString <> "System.DBNull" Then
                        ' uid and eid go only into their private fields. They have no a_ copy, so
                        ' callers cannot edit them.
                        Me.m_str_uid = CStr(dtr_lector("uid"))
                    End If

                    If dtr_lector("eid").GetType().ToString <> "System.DBNull" Then
                        Me.m_str_eid = CStr(dtr_lector("eid"))
                    End If

                    'Aquí valores de las columnas 
                    If dtr_lector("active").GetType().ToString <> "System.DBNull" Then
                        ' CBool on the active column requires a value VB can convert to Boolean. A
                        ' value that cannot be converted lands in the Catch block and is rethrown
                        ' wrapped.
                        Me.a_bol_active = CBool(dtr_lector("active"))
                        Me.m_bol_active = Me.a_bol_active
                    End If

                    If dtr_lector("catalogo").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_catalogo = CStr(dtr_lector("catalogo"))
                        Me.m_str_catalogo = Me.a_str_catalogo
                    End If

                    If dtr_lector("catalogo_codigo").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_catalogo_codigo = CStr(dtr_lector("catalogo_codigo"))
                        Me.m_str_catalogo_codigo = Me.a_str_catalogo_codigo
                    End If

                    If dtr_lector("codigoInventario").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_codigoInventario = CStr(dtr_lector("codigoInventario"))
                        Me.m_str_codigoInventario = Me.a_str_codigoInventario
                    End If

                    If dtr_lector("precioVenta").GetType().ToString <> "System.DBNull" Then
                        ' precioVenta is stored as a Double in both fields. f_strActualizar later
                        ' compares them with an exact <>, so any difference in the Double value
                        ' counts as a change.
                        Me.a_dbl_precioVenta = CDbl(dtr_lector("precioVenta"))
                        Me.m_dbl_precioVenta = Me.a_dbl_precioVenta
                    End If

                    If dtr_lector("tiempoConsecucion").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_tiempoConsecucion = CInt(dtr_lector("tiempoConsecucion"))
                        Me.m_int_tiempoConsecucion = Me.a_int_tiempoConsecucion
                    End If

                    If dtr_lector("esNacional").GetType().ToString <> "System.DBNull" Then
                        Me.a_bol_esNacional = CBool(dtr_lector("esNacional"))
                        Me.m_bol_esNacional = Me.a_bol_esNacional
                    End If

                    If dtr_lector("id_familia").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_familia = CInt(dtr_lector("id_familia"))
                        Me.m_int_id_familia = Me.a_int_id_familia
                    End If

                    If dtr_lector("id_subTipoCatalogo").GetType().ToString <> "System.DBNull" Then
                        ' The subtype id loaded here is the one a_int_id_tipoCatalogo later uses
                        ' to build cat_subtipoCatalogo.
                        Me.a_int_id_subTipoCatalogo = CInt(dtr_lector("id_subTipoCatalogo"))
                        Me.m_int_id_subTipoCatalogo = Me.a_int_id_subTipoCatalogo
                    End If

                    If dtr_lector("id_unidad").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_unidad = CInt(dtr_lector("id_unidad"))
                        Me.m_int_id_unidad = Me.a_int_id_unidad
                    End If

                    If dtr_lector("id_impuesto").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_impuesto = CInt(dtr_lector("id_impuesto"))
                        Me.m_int_id_impuesto = Me.a_int_id_impuesto
                    End If

                    If dtr_lector("descripcion").GetType().ToString <> "System.DBNull" Then
                        ' The descripcion column is copied as text with no trimming, so whitespace
                        ' from the row counts when f_strActualizar compares it later.
                        Me.a_str_descripcion = CStr(dtr_lector("descripcion"))
                        Me.m_str_descripcion = Me.a_str_descripcion
                    End If

                    If dtr_lector("bloquearCostear").GetType().ToString <> "System.DBNull" Then
                        Me.a_bol_bloquearCostear = CBool(dtr_lector("bloquearCostear"))
                        Me.m_bol_bloquearCostear = Me.a_bol_bloquearCostear
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the rethrow. The Finally block then runs too, and
                ' its IsClosed check stops a second Close.
                If Not dtr_lector Is Nothing Then
                    If dtr_lector.IsClosed = False Then dtr_lector.Close()
                End If
                ' The prefix uses the runtime type name, so an instance of a derived class reports
                ' that class's name in the message.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                ' This path closes the reader after a normal read or when no row was found.
                If Not dtr_lector Is Nothing Then
                    If dtr_lector.IsClosed = False Then dtr_lector.Close()
                End If
            End Try
        End Sub
#End Region

#Region " Métodos Públicos "


#Region " Actualizar "

        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim int_num_filas_afectadas As Integer
            Dim str_consulta As String = ""
            ' It uses m_db directly. An instance built by either constructor has one, but a
            ' deserialized copy has m_db set to Nothing here.
            Dim dbc_comando As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("upd_cat_catalogo")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            '--- parámetros del procedimiento almacenado
            Me.m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' Each check compares with <>, including the strings, which VB compares by value. For
            ' example, "" versus "A" counts as a change and "A" versus "A" does not.
            If Me.a_bol_active <> Me.m_bol_active Then Me.m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            If Me.a_str_catalogo <> Me.m_str_catalogo Then Me.m_db.AddInParameter(dbc_comando, "@p_catalogo", DbType.String, Me.a_str_catalogo)
            If Me.a_str_catalogo_codigo <> Me.m_str_catalogo_codigo Then Me.m_db.AddInParameter(dbc_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            If Me.a_str_codigoInventario <> Me.m_str_codigoInventario Then Me.m_db.AddInParameter(dbc_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            If Me.a_dbl_precioVenta <> Me.m_dbl_precioVenta Then Me.m_db.AddInParameter(dbc_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            If Me.a_int_tiempoConsecucion <> Me.m_int_tiempoConsecucion Then Me.m_db.AddInParameter(dbc_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            If Me.a_bol_esNacional <> Me.m_bol_esNacional Then Me.m_db.AddInParameter(dbc_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            If Me.a_int_id_familia <> Me.m_int_id_familia Then Me.m_db.AddInParameter(dbc_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            If Me.a_int_id_subTipoCatalogo <> Me.m_int_id_subTipoCatalogo Then Me.m_db.AddInParameter(dbc_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            If Me.a_int_id_unidad <> Me.m_int_id_unidad Then Me.m_db.AddInParameter(dbc_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            If Me.a_int_id_impuesto <> Me.m_int_id_impuesto Then Me.m_db.AddInParameter(dbc_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            If Me.a_str_descripcion <> Me.m_str_descripcion Then Me.m_db.AddInParameter(dbc_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            ' The m_ twins are not refreshed after the call. A second update without reloading
            ' therefore sends the same changed parameters again.
            If Me.a_bol_bloquearCostear <> Me.m_bol_bloquearCostear Then Me.m_db.AddInParameter(dbc_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)

            ' The id and the user are always sent, so even with no changed fields the procedure
            ' runs with just those two parameters.
            Me.m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            '--- ejecucion del procedimiento almacenado
            Try
                ' When p_trn is given, the command runs inside that transaction, and committing or
                ' rolling back remains the caller's job. Otherwise it runs on its own.
                If Not p_trn Is Nothing Then
                    int_num_filas_afectadas = Me.m_db.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_num_filas_afectadas = Me.m_db.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                ' Errors become the returned text instead of an exception, so callers must check
                ' for a non-empty string.
                str_consulta = ex.Message
            End Try
            f_strActualizar = str_consulta
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Stores p_str_uid and p_str_eid, sends every editable field plus both user ids to
        ''' ins_cat_catalogo, and reads the new id from the first returned row. It returns "" on
        ''' success, "No se insertó el registro" when no row comes back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            ' This is the only method that rebuilds m_db when it is Nothing, as it is after
            ' deserialization.
            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dtr_lector As SqlClient.SqlDataReader = Nothing
            Dim dbc_comando As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo")
            Dim str_consulta As String = ""

            ' uid and eid are stored before execution, so the getters return the new values even
            ' if the insert then fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid

            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            '--- parámetros del procedimiento almacenado
            Me.m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, Me.m_str_uid)
            Me.m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, Me.m_str_eid)
            ' active is not sent on insert, so the initial active state of the new row is up to
            ' the procedure, not this object.
            Me.m_db.AddInParameter(dbc_comando, "@p_catalogo", DbType.String, Me.a_str_catalogo)
            Me.m_db.AddInParameter(dbc_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            Me.m_db.AddInParameter(dbc_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            Me.m_db.AddInParameter(dbc_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            Me.m_db.AddInParameter(dbc_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            Me.m_db.AddInParameter(dbc_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            Me.m_db.AddInParameter(dbc_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            Me.m_db.AddInParameter(dbc_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            Me.m_db.AddInParameter(dbc_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            Me.m_db.AddInParameter(dbc_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            Me.m_db.AddInParameter(dbc_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            Me.m_db.AddInParameter(dbc_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)

            ' The same user id fills both the creating and the modifying user.
            Me.m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            '--- ejecucion del procedimiento almacenado
            Try
                If Not p_trn Is Nothing Then
                    dtr_lector = Me.m_db.ExecuteReader(dbc_comando, p_trn)
                Else
                    dtr_lector = Me.m_db.ExecuteReader(dbc_comando)
                End If

                ' A row with an id means success. An empty result sets the fixed message, and any
                ' exception sets its message instead.
                If dtr_lector.Read Then
                    ' Only a_int_id is updated, so all m_ fields still hold their defaults. A
                    ' later f_strActualizar on this same object sends every field that differs
                    ' from its default. For example, a_str_catalogo "X" compared with an m_ value
                    ' of "" sends @p_catalogo.
                    Me.a_int_id = CInt(dtr_lector("id"))
                Else
                    str_consulta = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_consulta = ex.Message
            Finally
                ' The reader is closed in every outcome, including after a failed Read or a
                ' conversion error on the id column.
                If Not dtr_lector Is Nothing Then
                    If dtr_lector.IsClosed = False Then dtr_lector.Close()
                End If
            End Try
            f_strInsertar = str_consulta
        End Function

#End Region

#Region " Activar "

        ''' <summary>
        ''' Sends act_cat_catalogo with the id, the current a_bol_active and the user. It returns ""
        ''' on success or a message prefixed with the type name and method.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim int_num_filas_afectadas As Integer
            Dim str_consulta As String = ""
            Dim dbc_comando As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("act_cat_catalogo")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            '--- parámetros del procedimiento almacenado
            Me.m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' The flag is sent as it stands, without comparing it to m_bol_active. m_bol_active is
            ' not updated afterwards, so a later f_strActualizar that compares against it sends
            ' @p_active again whenever the two differ.
            Me.m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)

            Me.m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    int_num_filas_afectadas = Me.m_db.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_num_filas_afectadas = Me.m_db.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                ' The type name and method label in the message let callers tell an activation
                ' failure from other write errors.
                str_consulta = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try

            f_strActivar = str_consulta
        End Function

        ''' <summary>
        ''' Shared version of the activation, taking the id and flag as strings and building its own
        ''' Database. CInt on the id runs before the Try block, so a non-numeric id throws instead
        ''' of returning an error string. The transaction argument is required but may be Nothing.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim int_num_filas_afectadas As Integer
            Dim str_consulta As String = ""
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbc_comando As System.Data.Common.DbCommand = db_conexion.GetSqlStringCommand("act_cat_catalogo")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure

            '--- parámetros del procedimiento almacenado
            db_conexion.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False. For example, "0" sends False, while "1", "",
            ' "false" or "no" all send True.
            db_conexion.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db_conexion.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                ' A Nothing transaction runs the command on its own, and a transaction runs it
                ' inside that transaction, as in the instance methods.
                If Not p_trn Is Nothing Then
                    int_num_filas_afectadas = db_conexion.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_num_filas_afectadas = db_conexion.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                ' There is no instance here, so the message carries only the method label.
                str_consulta = " - f_strActivarXID : " + ex.Message
            End Try

            f_strActivarXID = str_consulta
        End Function

#End Region

#Region " Seleccionar "

        Public Shared Function f_dttcat_catalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                dbc_comando = db_conexion.GetSqlStringCommand("sel_cat_catalogos")
            Else
                dbc_comando = db_conexion.GetSqlStringCommand("sel_cat_catalogos_m")
                db_conexion.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            ' Each of filter, order and fields is added only when not empty. Passing "" leaves
            ' that parameter off the command entirely, so the procedure's own default applies.
            If p_str_filtro <> "" Then db_conexion.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db_conexion.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db_conexion.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcat_catalogos : " & ex.Message)
            End Try
        End Function

        Public Shared Function f_dttListacat_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            Dim db_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                dbc_comando = db_conexion.GetSqlStringCommand("lis_cat_catalogos")
            Else
                dbc_comando = db_conexion.GetSqlStringCommand("lis_cat_catalogos_m")
                db_conexion.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            Try
                dst_contenedor = db_conexion.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_catalogos : " & ex.Message)
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Fills the four _aux names from reg_cat_catalogo_aux for the current a_int_id. It changes
        ''' nothing when the result is not exactly one table with exactly one row, and rethrows any
        ''' failure wrapped with the type and method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_aux")
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            ' The id is read when the command is built, so a_int_id must be set, by loading or
            ' inserting, before the call. An id of 0 simply asks the procedure for item 0.
            m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                ' Two tables, zero rows or several rows all leave the previous _aux values
                ' untouched, with no error.
                If dst_contenedor.Tables.Count = 1 Then
                    If dst_contenedor.Tables(0).Rows.Count = 1 Then
                        ' Each column value is converted implicitly to String. A null column would
                        ' fail that conversion and reach the Catch block as a wrapped exception,
                        ' possibly after some names have already been assigned.
                        Me.a_str_familia_aux = dst_contenedor.Tables(0).Rows(0)("familia")
                        Me.a_str_subTipoCatalogo_aux = dst_contenedor.Tables(0).Rows(0)("subTipoCatalogo")
                        Me.a_str_unidad_aux = dst_contenedor.Tables(0).Rows(0)("unidad")
                        Me.a_str_impuesto_aux = dst_contenedor.Tables(0).Rows(0)("impuesto")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        Public Function f_dtt_pendienteDocumentos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            ' @p_id_catalogo is added after the optional @p_eid, and the same order holds in every
            ' per-item query below.
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                ' Failures are rethrown with the type name and a method label, and only the
                ' message text is kept.
                Throw New Exception(Me.GetType.Name + " - f_dttpendienteDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for fixed-visit rows, using sel_cnt_visitaFija_catalogosXcatalogo or its
        ''' _m variant. Like every per-item query, its table is renamed cat_catalogo even though the
        ''' rows come from another area.
        ''' </summary>
        Public Function f_dtt_visitaFija_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttvisitaFija_catalogo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for expense detail rows, using sel_gas_detalleGastosXcatalogo or its _m
        ''' variant. It uses the same eid switch and current-id parameter as the other per-item
        ''' queries.
        ''' </summary>
        Public Function f_dtt_detalleGastos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_gas_detalleGastosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_gas_detalleGastosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdetalleGasto : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for event rows linked to the item, using
        ''' sel_dis_evento_catalogosXcatalogo or its _m variant.
        ''' </summary>
        Public Function f_dtt_evento_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_dis_evento_catalogosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_dis_evento_catalogosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttevento_catalogo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for the item's warehouse rows, using sel_cat_catalogo_bodegasXcatalogo or
        ''' its _m variant. It is the read-side counterpart of the bodega write methods further
        ''' down.
        ''' </summary>
        Public Function f_dtt_catalogo_bodegas(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_bodegasXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_bodegasXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttcatalogo_bodega : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item price list query, using sel_cat_catalogo_listaPreciosXcatalogo or its _m
        ''' variant. It has the same name as the shared two-id overload but takes only an eid and
        ''' uses this object's id.
        ''' </summary>
        Public Function f_dtt_catalogo_listaPrecios(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_listaPreciosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_listaPreciosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttcatalogo_listaPrecio : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for work rows linked to the item, using sel_dis_obra_catalogosXcatalogo
        ''' or its _m variant.
        ''' </summary>
        Public Function f_dtt_obra_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_dis_obra_catalogosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_dis_obra_catalogosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttobra_catalogo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for detail rows from sel_cat_detalleTempariosXcatalogo or its _m variant.
        ''' Failures are reported with the label f_dttdetalleTempario.
        ''' </summary>
        Public Function f_dtt_detalleTemparios(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdetalleTempario : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for contract rows linked to the item, using
        ''' sel_cnt_contrato_catalogosXcatalogo or its _m variant.
        ''' </summary>
        Public Function f_dtt_contrato_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_cnt_contrato_catalogosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_cnt_contrato_catalogosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttcontrato_catalogo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for license rows linked to the item, using sel_lic_licenciasXcatalogo or
        ''' its _m variant.
        ''' </summary>
        Public Function f_dtt_licencias(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_lic_licenciasXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_lic_licenciasXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttlicencia : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for document item rows, using sel_doc_itemDocumentosXcatalogo or its _m
        ''' variant.
        ''' </summary>
        Public Function f_dtt_itemDocumentos(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttitemDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Per-item query for parameter rows, using sel_lic_catalogo_parametrosXcatalogo or its _m
        ''' variant. It is the last of the per-item queries and follows the same eid switch and
        ''' current-id rule.
        ''' </summary>
        Public Function f_dtt_catalogo_parametros(ByVal p_str_eid As String) As DataTable
            Dim dst_contenedor As New DataSet
            Dim dbc_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                dbc_comando = m_db.GetSqlStringCommand("sel_lic_catalogo_parametrosXcatalogo")
            Else
                dbc_comando = m_db.GetSqlStringCommand("sel_lic_catalogo_parametrosXcatalogo_m")
                m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_comando.CommandType = System.Data.CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id)
            Try
                dst_contenedor = m_db.ExecuteDataSet(dbc_comando)
                dst_contenedor.Tables(0).TableName = "cat_catalogo"
                Return dst_contenedor.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttcatalogo_parametro : " & ex.Message)
            End Try
        End Function

#End Region

#Region " Métodos para Procedimientos Almacenados "

#Region " Actualizar "

        ''' <summary>
        ''' Sends all eleven string arguments to ins_cat_catalogo_aux, the same procedure with the
        ''' same parameters as f_strInsertar_cat_catalogo_aux, so the two methods issue identical
        ''' calls. No instance field is read except m_db.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_aux(ByVal p_str_uid As String, ByVal p_str_catalogo As String, ByVal p_str_catalogo_codigo As String, ByVal p_str_catalogo_familia_familia As String, ByVal p_str_catalogo_familia_familia_codigo As String, ByVal p_str_catalogo_subtipoCatalogo_subtipoCatalogo As String, ByVal p_str_catalogo_subtipoCatalogo_subtipoCatalogo_codigo As String, ByVal p_str_catalogo_unidad_unidad As String, ByVal p_str_catalogo_unidad_unidad_codigo As String, ByVal p_str_catalogo_impuesto_impuesto As String, ByVal p_str_catalogo_impuesto_impuesto_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo", DbType.String, p_str_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_codigo", DbType.String, p_str_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_familia_familia", DbType.String, p_str_catalogo_familia_familia)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_familia_familia_codigo", DbType.String, p_str_catalogo_familia_familia_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_subtipoCatalogo_subtipoCatalogo", DbType.String, p_str_catalogo_subtipoCatalogo_subtipoCatalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_subtipoCatalogo_subtipoCatalogo_codigo", DbType.String, p_str_catalogo_subtipoCatalogo_subtipoCatalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_unidad_unidad", DbType.String, p_str_catalogo_unidad_unidad)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_unidad_unidad_codigo", DbType.String, p_str_catalogo_unidad_unidad_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_impuesto_impuesto", DbType.String, p_str_catalogo_impuesto_impuesto)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_impuesto_impuesto_codigo", DbType.String, p_str_catalogo_impuesto_impuesto_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                ' The result is the v_count column of the first row of the last table. If the
                ' procedure returns two result sets, Tables.Count is 2 and index 1 is read. An
                ' empty last table throws an index error that is caught, so its message is
                ' returned instead. Callers can tell a count from an error only by the content of
                ' the string.
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                ' The data set is disposed only on the success path. After an error it is simply
                ' left for collection.
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Sends the same eleven values to ins_cat_catalogo_aux, and the result or error text comes
        ''' back as a string, read from v_count as in the update variant.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_aux(ByVal p_str_uid As String, ByVal p_str_catalogo As String, ByVal p_str_catalogo_codigo As String, ByVal p_str_catalogo_familia_familia As String, ByVal p_str_catalogo_familia_familia_codigo As String, ByVal p_str_catalogo_subtipoCatalogo_subtipoCatalogo As String, ByVal p_str_catalogo_subtipoCatalogo_subtipoCatalogo_codigo As String, ByVal p_str_catalogo_unidad_unidad As String, ByVal p_str_catalogo_unidad_unidad_codigo As String, ByVal p_str_catalogo_impuesto_impuesto As String, ByVal p_str_catalogo_impuesto_impuesto_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo", DbType.String, p_str_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_codigo", DbType.String, p_str_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_familia_familia", DbType.String, p_str_catalogo_familia_familia)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_familia_familia_codigo", DbType.String, p_str_catalogo_familia_familia_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_subtipoCatalogo_subtipoCatalogo", DbType.String, p_str_catalogo_subtipoCatalogo_subtipoCatalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_subtipoCatalogo_subtipoCatalogo_codigo", DbType.String, p_str_catalogo_subtipoCatalogo_subtipoCatalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_unidad_unidad", DbType.String, p_str_catalogo_unidad_unidad)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_unidad_unidad_codigo", DbType.String, p_str_catalogo_unidad_unidad_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_impuesto_impuesto", DbType.String, p_str_catalogo_impuesto_impuesto)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_impuesto_impuesto_codigo", DbType.String, p_str_catalogo_impuesto_impuesto_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Actualizar "

        ''' <summary>
        ''' Sends all seventeen arguments to ins_cat_catalogo_bodega, the same procedure used by
        ''' f_strInsertar_cat_catalogo_bodega. Every value comes from the arguments, including the
        ''' catalog id, so this object's own a_int_id is not used.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_bodega(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_catalogo_bodega As String, ByVal p_dbl_disponible As Double, ByVal p_dbl_existencia As Double, ByVal p_dbl_reservado As Double, ByVal p_dbl_existenciaMinima As Double, ByVal p_dbl_enOrdenes As Double, ByVal p_str_localizacion As String, ByVal p_dbl_costo As Double, ByVal p_dbl_existenciaMaxima As Double, ByVal p_int_id_catalogo As Integer, ByVal p_int_id_bodega As Integer) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_id", DbType.Int32, p_int_id)
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_eid", DbType.String, p_str_eid)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The creation date goes as a String, so its format is whatever the caller built. It
            ' is not checked here.
            Me.m_db.AddInParameter(dbCmmand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega", DbType.String, p_str_catalogo_bodega)
            Me.m_db.AddInParameter(dbCmmand, "@p_disponible", DbType.Double, p_dbl_disponible)
            Me.m_db.AddInParameter(dbCmmand, "@p_existencia", DbType.Double, p_dbl_existencia)
            Me.m_db.AddInParameter(dbCmmand, "@p_reservado", DbType.Double, p_dbl_reservado)
            Me.m_db.AddInParameter(dbCmmand, "@p_existenciaMinima", DbType.Double, p_dbl_existenciaMinima)
            Me.m_db.AddInParameter(dbCmmand, "@p_enOrdenes", DbType.Double, p_dbl_enOrdenes)
            Me.m_db.AddInParameter(dbCmmand, "@p_localizacion", DbType.String, p_str_localizacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_costo", DbType.Double, p_dbl_costo)
            Me.m_db.AddInParameter(dbCmmand, "@p_existenciaMaxima", DbType.Double, p_dbl_existenciaMaxima)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_bodega", DbType.Int32, p_int_id_bodega)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                ' The string returned is v_count from the first row of the last table, or the text
                ' of any exception, including the one raised when that table has no rows.
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Sends the seventeen stock values for one item and warehouse pair to
        ''' ins_cat_catalogo_bodega. The quantities go as Doubles and the ids as Int32, and the
        ''' result string follows the same v_count rule.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_bodega(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_catalogo_bodega As String, ByVal p_dbl_disponible As Double, ByVal p_dbl_existencia As Double, ByVal p_dbl_reservado As Double, ByVal p_dbl_existenciaMinima As Double, ByVal p_dbl_enOrdenes As Double, ByVal p_str_localizacion As String, ByVal p_dbl_costo As Double, ByVal p_dbl_existenciaMaxima As Double, ByVal p_int_id_catalogo As Integer, ByVal p_int_id_bodega As Integer) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_id", DbType.Int32, p_int_id)
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_eid", DbType.String, p_str_eid)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            Me.m_db.AddInParameter(dbCmmand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega", DbType.String, p_str_catalogo_bodega)
            Me.m_db.AddInParameter(dbCmmand, "@p_disponible", DbType.Double, p_dbl_disponible)
            Me.m_db.AddInParameter(dbCmmand, "@p_existencia", DbType.Double, p_dbl_existencia)
            Me.m_db.AddInParameter(dbCmmand, "@p_reservado", DbType.Double, p_dbl_reservado)
            Me.m_db.AddInParameter(dbCmmand, "@p_existenciaMinima", DbType.Double, p_dbl_existenciaMinima)
            Me.m_db.AddInParameter(dbCmmand, "@p_enOrdenes", DbType.Double, p_dbl_enOrdenes)
            Me.m_db.AddInParameter(dbCmmand, "@p_localizacion", DbType.String, p_str_localizacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_costo", DbType.Double, p_dbl_costo)
            Me.m_db.AddInParameter(dbCmmand, "@p_existenciaMaxima", DbType.Double, p_dbl_existenciaMaxima)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_bodega", DbType.Int32, p_int_id_bodega)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                ' Same reading of v_count as the other procedure wrappers: last table, first row.
                ' An empty result becomes an error message in the returned string.
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Actualizar "

        ''' <summary>
        ''' Sends the uid and the item and warehouse names and codes to ins_cat_catalogo_bodega_aux,
        ''' identical to the insert variant below. It returns v_count or the error text.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_bodega_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_bodega_catalogo_catalogo As String, ByVal p_str_catalogo_bodega_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_bodega_bodega_bodega As String, ByVal p_str_catalogo_bodega_bodega_bodega_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_catalogo_catalogo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_bodega_bodega", DbType.String, p_str_catalogo_bodega_bodega_bodega)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_bodega_bodega_codigo", DbType.String, p_str_catalogo_bodega_bodega_bodega_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                ' As in the other wrappers, the count comes back as a String, so numeric callers
                ' must convert it themselves.
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Sends the uid plus the item and warehouse name and code strings to
        ''' ins_cat_catalogo_bodega_aux, and returns v_count or the exception message.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_bodega_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_bodega_catalogo_catalogo As String, ByVal p_str_catalogo_bodega_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_bodega_bodega_bodega As String, ByVal p_str_catalogo_bodega_bodega_bodega_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_catalogo_catalogo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_bodega_bodega", DbType.String, p_str_catalogo_bodega_bodega_bodega)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_bodega_bodega_bodega_codigo", DbType.String, p_str_catalogo_bodega_bodega_bodega_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Actualizar "

        ''' <summary>
        ''' Sends one price row, with id, keys, users, creation date text, price and both foreign
        ''' ids, to ins_cat_catalogo_listaPrecio, the same call as
        ''' f_strInsertar_cat_catalogo_listaPrecio.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_listaPrecio(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_catalogo_listaPrecio As String, ByVal p_dbl_PrecioVenta As Double, ByVal p_int_id_catalogo As Integer, ByVal p_int_id_listaPrecio As Integer) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_id", DbType.Int32, p_int_id)
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_eid", DbType.String, p_str_eid)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            Me.m_db.AddInParameter(dbCmmand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio", DbType.String, p_str_catalogo_listaPrecio)
            ' The price goes as a Double under @p_PrecioVenta. It is independent of
            ' a_dbl_precioVenta, which this method never reads.
            Me.m_db.AddInParameter(dbCmmand, "@p_PrecioVenta", DbType.Double, p_dbl_PrecioVenta)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_listaPrecio", DbType.Int32, p_int_id_listaPrecio)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Sends one item and price list pair with its price to ins_cat_catalogo_listaPrecio, and
        ''' returns v_count from the last result table or the exception message.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_listaPrecio(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_catalogo_listaPrecio As String, ByVal p_dbl_PrecioVenta As Double, ByVal p_int_id_catalogo As Integer, ByVal p_int_id_listaPrecio As Integer) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_id", DbType.Int32, p_int_id)
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_eid", DbType.String, p_str_eid)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            Me.m_db.AddInParameter(dbCmmand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio", DbType.String, p_str_catalogo_listaPrecio)
            Me.m_db.AddInParameter(dbCmmand, "@p_PrecioVenta", DbType.Double, p_dbl_PrecioVenta)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_id_listaPrecio", DbType.Int32, p_int_id_listaPrecio)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Actualizar "

        ''' <summary>
        ''' Sends the uid and the item and price list names and codes to
        ''' ins_cat_catalogo_listaPrecio_aux, identical to the insert variant that follows.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_listaPrecio_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_catalogo_catalogo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#Region " Insertar "

        ''' <summary>
        ''' Sends the uid plus the item and price list name and code strings to
        ''' ins_cat_catalogo_listaPrecio_aux, and returns v_count from the last table's first row or
        ''' the text of any exception.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_listaPrecio_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
            Dim strRetorno As String = ""
            Dim dstConsulta As DataSet = New DataSet
            Dim dbCmmand As System.Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio_aux")
            dbCmmand.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbCmmand, "@p_uid", DbType.String, p_str_uid)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_catalogo_catalogo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo_codigo)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio)
            Me.m_db.AddInParameter(dbCmmand, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo)
            Try
                dstConsulta = Me.m_db.ExecuteDataSet(dbCmmand)
                strRetorno = dstConsulta.Tables(dstConsulta.Tables.Count - 1).Rows(0).Item("v_count")
                dstConsulta.Dispose()
            Catch ex As Exception
                strRetorno = ex.Message
            End Try
            Return strRetorno
        End Function

#End Region

#End Region

    End Class
End Namespace
