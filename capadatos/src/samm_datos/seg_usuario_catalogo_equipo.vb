Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Public a_ fields hold the working values. Private m_ fields keep the values as loaded by the
    ''' constructor, and f_strActualizar compares the two to decide which columns to send.
    ''' </summary>
    <Serializable()> _
    Public Class seg_usuario_catalogo_equipo

        'Definición de campos
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_usuario_catalogo_equipo As String = ""
        Public a_int_id_usuario As Integer = 0
        Public a_str_usuario_aux As String = ""
        Public a_int_id_tipoServicio As Integer = 0
        Public a_str_tipoServicio_aux As String = ""
        Public a_int_id_catalogo_equipo As Integer = 0
        Public a_str_catalogo_equipo_aux As String = ""

        'Definición de campos privados
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' On an instance created with only the modifying user these keep their defaults.
        ''' f_strActualizar then sends any field whose a_ value differs from 0, "" or True. For
        ''' example a_int_id_usuario = 5 is sent, while a_bol_active left True is not.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_usuario_catalogo_equipo As String = ""
        Private m_int_id_usuario As Integer = 0
        Private m_str_usuario_aux As String = ""
        Private m_int_id_tipoServicio As Integer = 0
        Private m_str_tipoServicio_aux As String = ""
        Private m_int_id_catalogo_equipo As Integer = 0
        Private m_str_catalogo_equipo_aux As String = ""
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' m_db is not serialized and is Nothing after deserialization. f_strInsertar,
        ''' f_strActualizar, f_strActivar, f_str_enlazarAuxiliares, f_str_actualizarXusuario and
        ''' f_str_actualizarXcatalogo_equipo recreate it; the _aux methods use it directly.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database


        ''' <summary>
        ''' Actualiza la lista de técnicos para un usuario y un id_tipoServicio dado.
        ''' </summary>
        ''' <param name="p_int_idfamilia">cat_catalogo_equipo_id_familia</param>
        Public Function f_str_actualizarXusuarioXtipoServicio(ByVal catalogo_equipo As Integer(,), _
                                                ByVal p_int_idusuario As Integer, ByVal p_int_idfamilia As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Runs without a transaction: every deactivation, activation and insert commits on its
            ' own, so a failure partway leaves the links partly updated. An empty eid selects the
            ' procedure without the eid parameter.
            Dim dt As DataTable = Me.f_dttseg_usuario_catalogo_equipos("id_usuario = " & p_int_idusuario & " and [cat_catalogo_equipo_id_familia]=" & p_int_idfamilia, "", "", "")
            Dim dr As DataRow
            Dim str_resultado As String = ""
            ' f_strActivar sends the current a_bol_active, so setting it to False first makes this
            ' loop deactivate every existing link. The loop below sets it back to True only for
            ' matches.
            a_bol_active = False
            For Each dr In dt.Rows
                a_int_id = dr("id")
                str_resultado = str_resultado & Me.f_strActivar()
            Next
            Dim intAux As Integer


            ' catalogo_equipo is a 2 x n array: row 0 holds the equipment id, row 1 the service
            ' type id, and GetLongLength(1) is n. For example {{10, 11}, {3, 3}} gives the pairs
            ' (10, 3) and (11, 3). With n = 0 the loop does not run, and every existing link for
            ' the user and family is left inactive.
            For intAux = 0 To catalogo_equipo.GetLongLength(1) - 1 Step 1
                ' a_bol_active serves both as the found flag for this pair and as the value
                ' f_strActivar sends.
                a_bol_active = False

                For Each dr In dt.Rows
                    ' dt is read once before any change and is not refreshed after inserts, so its
                    ' active column is stale. A pair repeated in the input that had no row is
                    ' inserted once per repetition.
                    If catalogo_equipo(0, intAux) = dr("id_catalogo.equipo") And catalogo_equipo(1, intAux) = dr("id_tipoServicio") Then
                        a_bol_active = True

                        a_int_id = dr("id")
                        str_resultado = str_resultado & Me.f_strActivar()
                        Exit For
                    End If
                Next

                If a_bol_active = False Then
                    a_int_id_usuario = p_int_idusuario
                    a_int_id_catalogo_equipo = catalogo_equipo(0, intAux)
                    a_int_id_tipoServicio = catalogo_equipo(1, intAux)
                    'crear el registro.
                    str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid)
                End If
            Next

            ' The results of f_strActivar and f_strInsertar are collected, so an empty string
            ' means every step ran without error.
            Return str_resultado
        End Function


        ''' <summary>
        ''' Actualiza la lista de técnicos para una id_catalogo_equipo y id_tipoServicio dado.
        ''' </summary>
        Public Function f_str_actualizarXequipoXtipoServicio(ByVal tecnicos As Integer(,), _
                                                ByVal p_int_idModeloEquipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Selects every link of the equipment item, for all users and service types, and
            ' deactivates all of them first. Only pairs listed in tecnicos end up active.
            Dim dt As DataTable = Me.f_dttseg_usuario_catalogo_equipos("[id_catalogo.equipo]=" & p_int_idModeloEquipo, "", "", "")
            Dim dr As DataRow
            Dim str_resultado As String = ""
            a_bol_active = False
            For Each dr In dt.Rows
                a_int_id = dr("id")
                str_resultado = str_resultado & Me.f_strActivar()
            Next
            Dim intAux As Integer


            ' tecnicos is a 2 x n array: row 0 holds the user id and row 1 the service type id,
            ' matched as a pair against the existing rows.
            For intAux = 0 To tecnicos.GetLongLength(1) - 1 Step 1
                a_bol_active = False

                For Each dr In dt.Rows
                    If tecnicos(0, intAux) = dr("id_usuario") And tecnicos(1, intAux) = dr("id_tipoServicio") Then
                        a_bol_active = True

                        a_int_id = dr("id")
                        str_resultado = str_resultado & Me.f_strActivar()
                        Exit For
                    End If
                Next

                If a_bol_active = False Then
                    a_int_id_usuario = tecnicos(0, intAux)
                    a_int_id_catalogo_equipo = p_int_idModeloEquipo
                    a_int_id_tipoServicio = tecnicos(1, intAux)
                    'crear el registro.
                    str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid)
                End If
            Next

            Return str_resultado
        End Function
        ''' <summary>
        ''' Retorna el codigo único identificador
        ''' </summary>
        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function
        ''' <summary>
        '''Retorna el identificador de empresa 
        ''' </summary>
        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' Creates a record object with no data loaded. a_int_id must be set before
            ' f_strActivar or f_strActualizar can target an existing row.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        'Carga un objeto de la clase cargando sus datos desde la base de datos en base a su identificador
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim drd As SqlClient.SqlDataReader = Nothing
            Dim dbcmd As DbCommand

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Cargar los valores de configuración que deben ser leidos de la base de datos.
            dbcmd = m_db.GetSqlStringCommand("reg_seg_usuario_catalogo_equipo")
            ' The command text is the stored procedure name, run as a procedure call once
            ' CommandType is set.
            dbcmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_id)

            Try
                drd = m_db.ExecuteReader(dbcmd)
                ' When no row is found, no exception is raised and every field keeps its default,
                ' so a_int_id stays 0. A DBNull column also keeps its default, with the a_ and m_
                ' values left equal, so f_strActualizar will not send it.
                If drd.Read Then
                    'Recuperar id (integer )
                    If drd("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = drd("id")
                        m_int_id = a_int_id
                    End If
                    'Recuperar uid (uniqueidentifier )
                    If drd("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = drd("uid")
                    End If
                    'Recuperar eid (uniqueidentifier )
                    If drd("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = drd("eid")
                    End If
                    'Recuperar active (bit )
                    If drd("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = drd("active")
                        m_bol_active = a_bol_active
                    End If
                    'Recuperar usuario_catalogo.equipo (nvarchar )
                    If drd("usuario_catalogo.equipo").GetType.ToString <> "System.DBNull" Then
                        a_str_usuario_catalogo_equipo = drd("usuario_catalogo.equipo")
                        m_str_usuario_catalogo_equipo = a_str_usuario_catalogo_equipo
                    End If
                    'Recuperar id_usuario (int )
                    If drd("id_usuario").GetType.ToString <> "System.DBNull" Then
                        a_int_id_usuario = drd("id_usuario")
                        m_int_id_usuario = a_int_id_usuario
                    End If
                    'Recuperar id_tipoServicio (int )
                    If drd("id_tipoServicio").GetType.ToString <> "System.DBNull" Then
                        a_int_id_tipoServicio = drd("id_tipoServicio")
                        m_int_id_tipoServicio = a_int_id_tipoServicio
                    End If
                    'Recuperar id_catalogo.equipo (int )
                    If drd("id_catalogo.equipo").GetType.ToString <> "System.DBNull" Then
                        a_int_id_catalogo_equipo = drd("id_catalogo.equipo")
                        m_int_id_catalogo_equipo = a_int_id_catalogo_equipo
                    End If
                End If
            Catch ex As Exception
                If Not drd Is Nothing Then
                    If Not drd.IsClosed Then
                        drd.Close()
                    End If
                End If
                ' The message is prefixed with the class name and "New"; the original exception is
                ' not attached as the inner exception.
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
            Finally
                If Not drd Is Nothing Then
                    If Not drd.IsClosed Then
                        drd.Close()
                    End If
                End If
            End Try
        End Sub

        'Actualiza un registro en la base de datos
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim dbcmd As DbCommand
            Dim int_resultado As Integer
            Dim str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("upd_seg_usuario_catalogo_equipo")
            dbcmd.CommandType = CommandType.StoredProcedure

            'Creación de parámetros
            m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)
            ' Only fields whose public value differs from the loaded value are sent; @p_id and the
            ' modifying user are always sent. The m_ fields are not refreshed after a successful
            ' call, so calling again resends the same fields.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, a_bol_active)
            End If
            'usuario_catalogo.equipo (nvarchar)
            If a_str_usuario_catalogo_equipo <> m_str_usuario_catalogo_equipo Then
                m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo", DbType.String, a_str_usuario_catalogo_equipo)
            End If
            'id_usuario (int)
            If a_int_id_usuario <> m_int_id_usuario Then
                m_db.AddInParameter(dbcmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            End If
            'id_tipoServicio (int)
            If a_int_id_tipoServicio <> m_int_id_tipoServicio Then
                m_db.AddInParameter(dbcmd, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
            End If
            'id_catalogo.equipo (int)
            If a_int_id_catalogo_equipo <> m_int_id_catalogo_equipo Then
                m_db.AddInParameter(dbcmd, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
            End If
            m_db.AddInParameter(dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


            'Ejecución del comando
            Try
                If Not p_trn Is Nothing Then
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd, p_trn)
                Else
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd)
                End If

            Catch ex As Exception
                ' Errors come back as the message text; an empty string means the command ran
                ' without an exception.
                str_resultado = ex.Message
            End Try

            Return str_resultado
        End Function

        ''' <summary>
        ''' Inserta un registro del objeto en la base de datos
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim drd As SqlClient.SqlDataReader = Nothing
            Dim dbcmd As DbCommand
            Dim str_resultado As String = ""

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo")
            ' uid and eid are stored on the object before the insert runs, so they hold the new
            ' values even when the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            dbcmd.CommandType = CommandType.StoredProcedure

            'Creación de parámetros
            m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, m_str_eid)
            'usuario_catalogo.equipo (nvarchar)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo", DbType.String, a_str_usuario_catalogo_equipo)
            'id_usuario (int)
            m_db.AddInParameter(dbcmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            'id_tipoServicio (int)
            m_db.AddInParameter(dbcmd, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
            'id_catalogo.equipo (int)
            m_db.AddInParameter(dbcmd, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
            ' The creating and modifying user are both the user given to the constructor.
            m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecución del comando
            Try
                If Not p_trn Is Nothing Then
                    'Ejecuta el comando en la base de datos
                    drd = m_db.ExecuteReader(dbcmd, p_trn)
                Else
                    'Ejecuta el comando en la base de datos
                    drd = m_db.ExecuteReader(dbcmd)
                End If

                ' The procedure must return a row with an id column. That id becomes a_int_id,
                ' while m_int_id keeps its earlier value. An empty result is reported as text, not
                ' as an exception.
                If drd.Read Then
                    'Recuperar el identificador del registro afectado por la inserción
                    a_int_id = drd("id")
                Else
                    str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_resultado = ex.Message
            Finally
                If Not drd Is Nothing Then
                    If Not drd.IsClosed Then
                        drd.Close()
                    End If
                End If
            End Try
            Return str_resultado
        End Function

        ''' <summary>
        ''' Activa un registro en la base de datos
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim dbcmd As DbCommand
            Dim int_resultado As Integer
            Dim str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("act_seg_usuario_catalogo_equipo")
            dbcmd.CommandType = CommandType.StoredProcedure

            'Creación de parámetros
            m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)
            ' The same procedure both activates and deactivates, so callers set a_bol_active
            ' before calling.
            m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                'Ejecuta el comando en la base de datos
                If Not p_trn Is Nothing Then
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd, p_trn)
                Else
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd)
                End If
            Catch ex As Exception
                str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
            End Try

            Return str_resultado
        End Function

        ''' <summary>
        ''' Activa un registro en la base de datos
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            ' p_int_id is converted with CInt before the Try, so a non-numeric value throws
            ' instead of being returned as text. A new Database object is created for each call.
            Dim dbcmd As DbCommand
            Dim int_resultado As Integer
            Dim str_resultado As String = ""
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("act_seg_usuario_catalogo_equipo")
            dbcmd.CommandType = CommandType.StoredProcedure

            'Creación de parámetros
            m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only "0" means inactive; any other text, including "" and "false", activates the
            ' record.
            m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                'Ejecuta el comando en la base de datos
                If Not p_trn Is Nothing Then
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd, p_trn)
                Else
                    'Ejecuta el comando en la base de datos
                    int_resultado = m_db.ExecuteNonQuery(dbcmd)
                End If
            Catch ex As Exception
                str_resultado = " - f_strActivarXID : " & ex.Message
            End Try

            Return str_resultado
        End Function

        'Retorna una tabla en base a un filtro
        Public Shared Function f_dttseg_usuario_catalogo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            ' Empty filter, order or field strings leave the matching parameter off the command.
            ' Only the first result table is returned, and errors are rethrown with the method
            ' name prefixed.
            Dim ds As DataSet = New DataSet
            Dim dbcommand As DbCommand
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            'Recupera el comando a ejecutar
            If p_str_eid = "" Then
                ' An empty eid selects the procedure without @p_eid; any other value selects the
                ' _m procedure and passes it.
                dbcommand = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo_equipos")
            Else
                dbcommand = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo_equipos_m")
                m_db.AddInParameter(dbcommand, "@p_eid", DbType.String, p_str_eid)
            End If

            dbcommand.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                m_db.AddInParameter(dbcommand, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                m_db.AddInParameter(dbcommand, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                m_db.AddInParameter(dbcommand, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                ds = m_db.ExecuteDataSet(dbcommand)
                ' This table is named with a dot, while f_dttListaseg_usuario_catalogo_equipos
                ' names its table with an underscore. Lookups by name must use the matching one.
                ds.Tables(0).TableName = "seg_usuario_catalogo.equipo"
                'Retorna el objeto del tipo datatable
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttseg_usuario_catalogo.equipos : " & ex.Message)
            End Try
        End Function

        'Recupera un datatable de objetos
        Public Shared Function f_dttListaseg_usuario_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            Dim ds As DataSet = New DataSet
            Dim dbcommand As DbCommand
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            'Recupera el comando a ejecutar
            If p_str_eid = "" Then
                dbcommand = m_db.GetSqlStringCommand("lis_seg_usuario_catalogo_equipos")
            Else
                dbcommand = m_db.GetSqlStringCommand("lis_seg_usuario_catalogo_equipos_m")
                m_db.AddInParameter(dbcommand, "@p_eid", DbType.String, p_str_eid)
            End If

            dbcommand.CommandType = CommandType.StoredProcedure

            Try
                ds = m_db.ExecuteDataSet(dbcommand)
                ds.Tables(0).TableName = "seg_usuario_catalogo_equipo"
                Return ds.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaseg_usuario_catalogo.equipos : " & ex.Message)
            End Try
        End Function
        'Enlaza las tablas auxiliares que requiere la fila en la base de datos
        Public Sub f_str_enlazarAuxiliares()
            Dim dbcmd As DbCommand
            Dim ds As DataSet = New DataSet
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("reg_seg_usuario_catalogo_equipo_aux")
            dbcmd.CommandType = CommandType.StoredProcedure

            'Creación de parámetros
            m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)

            Try
                'Ejecuta el comando en la base de datos
                ds = m_db.ExecuteDataSet(dbcmd)

                ' The auxiliary text fields are set only when exactly one table with one row comes
                ' back; otherwise they keep their previous values. A DBNull in any of the three
                ' columns cannot be converted to String and surfaces as the wrapped exception.
                If ds.Tables.Count = 1 Then
                    If (ds.Tables(0).Rows.Count = 1) Then
                        'Asignación de campos auxuliares
                        'Valor de campo (varchar) 
                        a_str_usuario_aux = ds.Tables(0).Rows(0)("usuario")
                        'Valor de campo (varchar) 
                        a_str_tipoServicio_aux = ds.Tables(0).Rows(0)("tipoServicio")
                        'Valor de campo (varchar) 
                        a_str_catalogo_equipo_aux = ds.Tables(0).Rows(0)("catalogo_equipo")
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try

        End Sub
        'Actualiza un registro de enlace de tablas auxiliares de la tabla (Usuarios, TipoServicios, familias o equipos) A través de la ejecución en lote 
        Public Function f_strActualizar_seg_usuario_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario_codigo As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo As String, ByVal p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
            ' Calls the same procedure, with the same parameters, as
            ' f_strInsertar_seg_usuario_catalogo_equipo_aux.
            Dim dbcmd As DbCommand
            Dim ds As DataSet = New DataSet
            Dim int_resultado As Integer = 1
            Dim str_resultado As String = ""

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo_aux")
            dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_usuario_usuario", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_usuario_usuario_codigo", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario_codigo)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo)

            ' The result is v_count from the first row of the last table. On any failure,
            ' including an empty result, the error message is returned instead, so a non-empty
            ' string does not by itself mean success.
            Try
                'Ejecuta el comando en la base de datos
                ds = m_db.ExecuteDataSet(dbcmd)
                'Retorna el último registro de la inserción invocando a una función adicional
                str_resultado = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()
            Catch ex As Exception
                str_resultado = ex.Message
            End Try
            Return str_resultado
        End Function

        'Inserta un registro de enlace de tablas auxiliares de la tabla (Usuarios, TipoServicios, familias o equipos) A través de la ejecución en lote 
        Public Function f_strInsertar_seg_usuario_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario_codigo As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo As String, ByVal p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
            Dim dbcmd As DbCommand
            Dim ds As DataSet = New DataSet
            Dim int_resultado As Integer = 1
            Dim str_resultado As String = ""

            'Recupera el comando a ejecutar
            dbcmd = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo_aux")
            dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_usuario_usuario", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_usuario_usuario_codigo", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario_codigo)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo)
            m_db.AddInParameter(dbcmd, "@p_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo)

            Try
                'Ejecuta el comando en la base de datos
                ds = m_db.ExecuteDataSet(dbcmd)
                'Retorna el último registro de la inserción invocando a una función adicional
                str_resultado = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
                ds.Dispose()

            Catch ex As Exception
                str_resultado = ex.Message
            End Try

            Return str_resultado
        End Function


        ''' <summary>
        ''' Links the user to the given equipment ids inside one transaction. All current links are
        ''' deactivated, listed ones reactivated and missing ones inserted. The connection is closed
        ''' and disposed whether the transaction commits or not.
        ''' </summary>
        Public Function f_str_actualizarXusuario(ByVal catalogo_equipo As Integer(), ByVal p_int_idusuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim cnx As Common.DbConnection
            Dim trn As Common.DbTransaction
            Dim str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If


            'Abre la conexión con la base de datos
            cnx = m_db.CreateConnection
            Using cnx
                'Abre la conexión con la base de datos
                cnx.Open()
                'Cargar catalogo_equipoes existentes
                Dim dt As DataTable
                'Crear transacción
                trn = cnx.BeginTransaction
                Try
                    ' The current links are read through a separate Database object with no
                    ' transaction, so this read is not part of trn. The field list must keep id
                    ' and [id_catalogo.equipo], the two columns the loops read. The brackets are
                    ' needed because the column name contains a dot.
                    dt = Me.f_dttseg_usuario_catalogo_equipos("[id_usuario]=" & p_int_idusuario, "", "id,[id_catalogo.equipo],active", p_str_eid)
                    'Inactivar los que ya tengan active = false
                    Dim dr As DataRow
                    a_bol_active = False
                    For Each dr In dt.Rows
                        a_int_id = dr("id")
                        ' f_strActivar and f_strInsertar report failures as returned text rather
                        ' than exceptions, so a failed step is appended to the result and the
                        ' transaction is rolled back instead of committed when the result is not
                        ' empty. Rollback also runs when an exception escapes this block.
                        str_resultado = str_resultado & Me.f_strActivar(trn)
                    Next
                    'Recorre los catalogo_equipoes que se desea asociar al perfil, si uno de estos no está en la lista agregarlo.
                    Dim int_idCatalogo_equipo As Integer

                    ' An empty array leaves every existing link of the user inactive and inserts
                    ' nothing.
                    For Each int_idCatalogo_equipo In catalogo_equipo
                        a_bol_active = False
                        For Each dr In dt.Rows
                            'si está en la lista actualizar active = 1
                            If int_idCatalogo_equipo = (dr("id_catalogo.equipo")) Then
                                a_bol_active = True
                                a_int_id = dr("id")
                                str_resultado = str_resultado & Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        If a_bol_active = False Then
                            ' a_int_id_tipoServicio and a_str_usuario_catalogo_equipo are not set
                            ' here, so the insert sends whatever values the object already holds,
                            ' 0 and "" on a fresh instance.
                            a_int_id_usuario = p_int_idusuario
                            a_int_id_catalogo_equipo = int_idCatalogo_equipo

                            'crear el registro.
                            str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    If str_resultado <> "" Then
                        trn.Rollback()
                    Else
                        'Confirmación y cierre de la transacción
                        trn.Commit()
                    End If
                Catch ex As Exception
                    ' The original message is appended only when Rollback succeeds; when Rollback
                    ' itself fails, its type and message are appended instead.
                    Try
                        'Asigna el mensaje de error
                        trn.Rollback()
                        str_resultado &= ex.Message
                    Catch exr As Exception
                        str_resultado &= "Rollback Exception Type: " & exr.GetType().ToString()
                        str_resultado &= " - Message: " & exr.Message
                    End Try
                Finally
                    'Cierre de conexión
                    cnx.Close()
                End Try
            End Using

            'Retorna la cadena de salida
            Return str_resultado

        End Function


        ''' <summary>
        ''' Links one equipment item to the given users, matching by user id only and stopping at
        ''' the first row. a_int_id_tipoServicio is not set, so inserts use the value the object
        ''' already holds.
        ''' </summary>
        Public Function f_str_actualizarXcatalogo_equipo(ByVal usuario As Integer(), ByVal p_int_idcatalogo_equipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim cnx As Common.DbConnection
            Dim trn As Common.DbTransaction
            Dim str_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If


            'Abre la conexión con la base de datos
            cnx = m_db.CreateConnection
            Using cnx
                'Abre la conexión con la base de datos
                cnx.Open()
                'Cargar usuarioes existentes
                Dim dt As DataTable
                'Crear transacción
                trn = cnx.BeginTransaction
                Try
                    ' The field list must keep id and [id_usuario], the columns the loops read;
                    ' this read also runs outside trn.
                    dt = Me.f_dttseg_usuario_catalogo_equipos("[id_catalogo.equipo]=" & p_int_idcatalogo_equipo, "", "id,[id_usuario],active", p_str_eid)
                    'Inactivar los que ya tengan active = false
                    Dim dr As DataRow
                    a_bol_active = False
                    For Each dr In dt.Rows
                        a_int_id = dr("id")
                        str_resultado = str_resultado & Me.f_strActivar(trn)
                    Next
                    'Recorre los usuarioes que se desea asociar al perfil, si uno de estos no está en la lista agregarlo.
                    Dim int_idusuario As Integer

                    For Each int_idusuario In usuario
                        a_bol_active = False
                        For Each dr In dt.Rows
                            'si está en la lista actualizar active = 1
                            If int_idusuario = (dr("id_usuario")) Then
                                a_bol_active = True
                                a_int_id = dr("id")
                                str_resultado = str_resultado & Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        If a_bol_active = False Then
                            a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                            a_int_id_usuario = int_idusuario

                            'crear el registro.
                            str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    If str_resultado <> "" Then
                        trn.Rollback()
                    Else
                        'Confirmación y cierre de la transacción
                        trn.Commit()
                    End If
                Catch ex As Exception
                    Try
                        'Asigna el mensaje de error
                        trn.Rollback()
                        str_resultado &= ex.Message
                    Catch exr As Exception
                        str_resultado &= "Rollback Exception Type: " & exr.GetType().ToString()
                        str_resultado &= " - Message: " & exr.Message
                    End Try
                Finally
                    'Cierre de conexión
                    cnx.Close()
                End Try
            End Using

            'Retorna la cadena de salida
            Return str_resultado

        End Function

    End Class

End Namespace
