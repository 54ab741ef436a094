' Each instance holds one row that links a tipoCatalogo to a listaPrecio with a percentage, and
' every read and write goes through a named stored procedure on an Enterprise Library Database.
' The loading constructor copies each column into a public a_ field and its private m_ twin.
' f_strActualizar later sends only the fields whose a_ value differs from that snapshot. Instance
' writes report failure as returned text, while the loading constructor, f_str_enlazarAuxiliares
' and the shared list queries throw. The two sync methods open one transaction and call
' f_strActivar and f_strInsertar many times, rewriting the a_ fields before each call.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos


    ''' <summary>
    ''' Serialization skips m_db, so a deserialized instance starts with m_db Nothing. Most methods
    ''' recreate it on demand, but f_str_enlazarAuxiliares and the two _aux functions use it
    ''' directly and need a constructor to have set it.
    ''' </summary>
    <Serializable()> _
    Public Class cat_tipoCatalogo_listaPrecio

        'Declaracion de variables públicas
        Public a_int_id As Int32 = 0
        Public a_bol_active As Boolean = True
        Public a_str_tipoCatalogo_listaPrecio As String = ""
        Public a_dbl_porcentaje As Double = 0
        Public a_int_id_tipoCatalogo As Int32 = 0
        ''' <summary>
        ''' Display text for the linked records. Only f_str_enlazarAuxiliares fills these two
        ''' fields, and no write method sends them.
        ''' </summary>
        Public a_str_tipoCatalogo_aux As String = ""
        Public a_int_id_listaPrecio As Int32 = 0
        Public a_str_listaPrecio_aux As String = ""

        'Declaracion de variables privadas
        Private m_int_id As Int32 = 0
        ''' <summary>
        ''' This snapshot is written only by the loading constructor. f_strActualizar compares each
        ''' a_ field against its m_ twin, so on an object built without loading, any a_ value that
        ''' differs from the defaults counts as changed.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_tipoCatalogo_listaPrecio As String = ""
        Private m_dbl_porcentaje As Double = 0
        Private m_int_id_tipoCatalogo As Int32 = 0
        Private m_str_tipoCatalogo_aux As String = ""
        Private m_int_id_listaPrecio As Int32 = 0
        Private m_str_listaPrecio_aux As String = ""
        ''' <summary>
        ''' uid and eid come from the loaded row or from the arguments of f_strInsertar. Outside
        ''' code can read them only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id given to either constructor. It is sent as the modifying user on every
        ''' write, and on insert as the creating user too.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0
        <NonSerialized()> Private m_db As Database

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
        ''' Builds an object without touching the database. All a_ fields keep their defaults, so
        ''' a_int_id is 0 until f_strInsertar sets it.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Int32)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one row by id. If the procedure returns no row, no error is raised and every field
        ''' keeps its default, so the caller gets an object whose a_int_id is 0.
        ''' </summary>
        Public Sub New(p_id As Int32, p_int_idUsuarioModifico As Int32)
            Dim dbDataReader As SqlDataReader = Nothing
            Dim dbCommand As Common.DbCommand

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' The command text is the procedure name; it only runs as a procedure because
            ' CommandType is set to StoredProcedure on the next line.
            dbCommand = m_db.GetSqlStringCommand("reg_cat_tipoCatalogo_listaPrecio")
            dbCommand.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)

            Try
                dbDataReader = m_db.ExecuteReader(dbCommand)
                ' Only the first row is read; any further rows are ignored.
                If dbDataReader.Read() Then

                    ' A NULL column is detected by the name of the value's type and leaves the
                    ' field at its default, so a NULL porcentaje stays 0. Non-null values are
                    ' converted implicitly into the field's type.
                    If dbDataReader.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = dbDataReader.Item("id")
                        m_int_id = a_int_id
                    End If
                    If dbDataReader.Item("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dbDataReader.Item("uid")
                    End If
                    If dbDataReader.Item("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dbDataReader.Item("eid")
                    End If
                    If dbDataReader.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dbDataReader.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If dbDataReader.Item("tipoCatalogo_listaPrecio").GetType().ToString() <> "System.DBNull" Then
                        a_str_tipoCatalogo_listaPrecio = dbDataReader.Item("tipoCatalogo_listaPrecio")
                        m_str_tipoCatalogo_listaPrecio = a_str_tipoCatalogo_listaPrecio
                    End If
                    If dbDataReader.Item("porcentaje").GetType().ToString() <> "System.DBNull" Then
                        a_dbl_porcentaje = dbDataReader.Item("porcentaje")
                        m_dbl_porcentaje = a_dbl_porcentaje
                    End If
                    If dbDataReader.Item("id_tipoCatalogo").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_tipoCatalogo = dbDataReader.Item("id_tipoCatalogo")
                        m_int_id_tipoCatalogo = a_int_id_tipoCatalogo
                    End If
                    If dbDataReader.Item("id_listaPrecio").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_listaPrecio = dbDataReader.Item("id_listaPrecio")
                        m_int_id_listaPrecio = a_int_id_listaPrecio
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the exception is rewrapped. Finally then finds it
                ' already closed, and the IsClosed check skips a second Close. The new exception
                ' carries only the message, prefixed with the class name, and not the original
                ' exception.
                If dbDataReader IsNot Nothing Then
                    If Not dbDataReader.IsClosed Then
                        dbDataReader.Close()
                    End If
                End If
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If dbDataReader IsNot Nothing Then
                    If Not dbDataReader.IsClosed Then
                        dbDataReader.Close()
                    End If
                End If
            End Try
        End Sub

        '/*******************************************************************************************/
        '/*  Nombre: f_strActualizar                                                                 /*
        '/*  Descripción: Retorna un string que si esta vacio indica que se actualizo el registro   /*
        '                  en la tabla dbo.cat_tipoCatalogo_listaPrecio                                              /*
        '/*******************************************************************************************/
        Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
            ' Builds the update from @p_id, the changed fields and the user id. For example, if
            ' porcentaje loaded as 10 and the caller sets a_dbl_porcentaje to 12, only @p_id,
            ' @p_porcentaje=12 and @p_id_usuario_Modifico are sent. Fields left out fall back to
            ' whatever the procedure does with missing parameters. The m_ snapshot is not
            ' refreshed afterwards, so a second call sends the same differences again.
            Dim intR As Int32
            Dim str_result As String = ""

            ' Recreates the connection wrapper when the object has lost it, for example after
            ' deserialization.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("upd_cat_tipoCatalogo_listaPrecio")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
            ' Each field is compared exactly, so a Double that differs only in its last bit still
            ' counts as a change.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_tipoCatalogo_listaPrecio <> m_str_tipoCatalogo_listaPrecio Then
                m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio", DbType.String, a_str_tipoCatalogo_listaPrecio)
            End If
            If a_dbl_porcentaje <> m_dbl_porcentaje Then
                m_db.AddInParameter(dbCommand, "@p_porcentaje", DbType.Double, a_dbl_porcentaje)
            End If
            If a_int_id_tipoCatalogo <> m_int_id_tipoCatalogo Then
                m_db.AddInParameter(dbCommand, "@p_id_tipoCatalogo", DbType.Int32, a_int_id_tipoCatalogo)
            End If
            If a_int_id_listaPrecio <> m_int_id_listaPrecio Then
                m_db.AddInParameter(dbCommand, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)
            End If

            m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' The affected-row count in intR is never checked, so an update that matches no row
            ' still returns an empty string.
            Try
                ' With a transaction the command runs on that transaction's connection, so it
                ' commits or rolls back with the caller's other work.
                If p_trn IsNot Nothing Then
                    intR = m_db.ExecuteNonQuery(dbCommand, p_trn)
                Else
                    intR = m_db.ExecuteNonQuery(dbCommand)
                End If
            Catch ex As Exception
                ' The result is only the exception text, without the class or method prefix that
                ' f_strActivar adds.
                str_result = ex.Message
            End Try
            Return str_result
        End Function

        '/*******************************************************************************************/
        '/*  Nombre: f_strInsertar                                                                   /*
        '/*  Descripción: Retorna un string que si esta vacio indica que se inserto el registro     /*
        '                  en la tabla dbo.cat_tipoCatalogo_listaPrecio                                              /*
        '/*******************************************************************************************/
        Public Function f_strInsertar(p_str_uid As String,
                                      p_str_eid As String,
                                      Optional p_trn As Common.DbTransaction = Nothing) As String
            ' Creates the row from the current a_ values, whatever they are at call time. The sync
            ' methods rely on this when they set only the two id fields before calling it.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dbDataReader As SqlDataReader = Nothing
            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio")
            Dim str_result As String = ""

            ' uid and eid are stored before the procedure runs, so they remain on the object even
            ' if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)
            ' active is not sent, so its value on a new row is left to the procedure. The same
            ' user id goes out as both creator and modifier.
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio", DbType.String, a_str_tipoCatalogo_listaPrecio)
            m_db.AddInParameter(dbCommand, "@p_porcentaje", DbType.Double, a_dbl_porcentaje)
            m_db.AddInParameter(dbCommand, "@p_id_tipoCatalogo", DbType.Int32, a_int_id_tipoCatalogo)
            m_db.AddInParameter(dbCommand, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)
            m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    dbDataReader = m_db.ExecuteReader(dbCommand, p_trn)
                Else
                    dbDataReader = m_db.ExecuteReader(dbCommand)
                End If
                ' The procedure must return the new row with an id column. An empty result
                ' produces the fixed error text instead of an exception.
                If dbDataReader.Read Then
                    a_int_id = dbDataReader.Item("id")
                Else
                    str_result = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_result = ex.Message
            Finally
                If dbDataReader IsNot Nothing Then
                    If Not dbDataReader.IsClosed Then
                        dbDataReader.Close()
                    End If
                End If
            End Try

            Return str_result
        End Function

        '/*******************************************************************************************/
        '/*  Nombre: f_strActivar                                                                    /*
        '/*  Descripción: Retorna un string que si esta vacio indica que se activo o inactivo el     /*
        '/*  registro en la tabla dbo.cat_tipoCatalogo_listaPrecio                                                               /*
        '/*******************************************************************************************/
        Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
            ' Unlike f_strActualizar, this always sends a_bol_active, whether or not it changed.
            ' It is therefore the call used to set the flag explicitly.
            Dim intR As Int32
            Dim str_result As String = ""

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("act_cat_tipoCatalogo_listaPrecio")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    intR = m_db.ExecuteNonQuery(dbCommand, p_trn)
                Else
                    intR = m_db.ExecuteNonQuery(dbCommand)
                End If
            Catch ex As Exception
                ' The error text gets the class and method name in front, so a caller joining
                ' several results can tell which step failed.
                str_result = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return str_result
        End Function

        '/*******************************************************************************************/
        '/*  Nombre: f_strActivarXID                                                                 /*
        '/*  Descripción: Retorna un string que si esta vacio indica que se activo o inactivo el     /*
        '                  registro en la tabla dbo.cat_tipoCatalogo_listaPrecio                              /*
        '/*******************************************************************************************/
        Public Shared Function f_strActivarXID(p_int_id As String,
                                               p_bol_active As String,
                                               p_int_idUsuario As Int32,
                                               p_trn As Common.DbTransaction) As String
            ' Shared variant that takes id and flag as strings. p_trn must be passed but may be
            ' Nothing, in which case the command runs without a transaction.
            Dim intR As Int32
            Dim str_result As String = ""

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)


            Dim dbCommand As Common.DbCommand = db.GetSqlStringCommand("act_cat_tipoCatalogo_listaPrecio")
            dbCommand.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try block, so a non-numeric id throws instead of being returned
            ' as text.
            db.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False. Any other text, including "" or "false",
            ' gives True.
            db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn IsNot Nothing Then
                    intR = db.ExecuteNonQuery(dbCommand, p_trn)
                Else
                    intR = db.ExecuteNonQuery(dbCommand)
                End If
            Catch ex As Exception
                ' Unlike f_strActivar, this prefix has no class name.
                str_result = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_result
        End Function

        '/*******************************************************************************************/
        '/*  Nombre: f_dttcat_tipoCatalogo_listaPrecios                                                         /*
        '/*  Descripción: Retorna un datatable de dbo.cat_tipoCatalogo_listaPrecios                       /*
        '/*******************************************************************************************/
        Public Shared Function f_dttcat_tipoCatalogo_listaPrecios(p_str_filtro As String,
                                                    p_str_orden As String,
                                                    p_str_campos As String,
                                                    p_str_eid As String) As DataTable
            ' Builds its own Database and runs without a transaction, so it reads whatever the
            ' database holds outside any transaction a caller has open.
            Dim dtsR As DataSet = New DataSet
            Dim dbCommand As Common.DbCommand

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            ' In VB a Nothing string equals "", so a missing eid selects the procedure without the
            ' _m suffix, just like an empty one.
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("sel_cat_tipoCatalogo_listaPrecios")
            Else
                dbCommand = db.GetSqlStringCommand("sel_cat_tipoCatalogo_listaPrecios_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are added only when non-empty. An empty or Nothing
            ' argument leaves the procedure's own default in force. The sync methods pass a filter
            ' such as "[id_tipoCatalogo]=5".
            If p_str_filtro <> "" Then
                db.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dtsR = db.ExecuteDataSet(dbCommand)
                ' Whatever name the procedure gives the first table, it is renamed to the class
                ' name before being returned.
                dtsR.Tables(0).TableName = "cat_tipoCatalogo_listaPrecio"
                Return dtsR.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcat_tipoCatalogo_listaPrecios : " + ex.Message)
            End Try
        End Function

        '/*******************************************************************************************/
        '/*  Nombre: f_dttListacat_tipoCatalogo_listaPrecios                                                    /*
        '/*  Descripción: Retorna un datatable de dbo.cat_tipoCatalogo_listaPrecios                       /*
        '/*******************************************************************************************/
        Public Shared Function f_dttListacat_tipoCatalogo_listaPrecios(p_str_eid As String) As DataTable
            ' Same selection of procedure by eid as the query above, but with no filter, order or
            ' field arguments.
            Dim dtsR As DataSet = New DataSet
            Dim dbCommand As Common.DbCommand

            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("lis_cat_tipoCatalogo_listaPrecios")
            Else
                dbCommand = db.GetSqlStringCommand("lis_cat_tipoCatalogo_listaPrecios_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure

            Try
                dtsR = db.ExecuteDataSet(dbCommand)
                dtsR.Tables(0).TableName = "cat_tipoCatalogo_listaPrecio"
                Return dtsR.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_tipoCatalogo_listaPrecios : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills the two _aux display fields from a second procedure keyed by a_int_id. The fields
        ''' change only when exactly one table with exactly one row comes back; any other shape
        ''' leaves them as they were, without an error. A NULL tipoCatalogo or listaPrecio cannot be
        ''' converted to String and surfaces as the wrapped exception.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dtsR As DataSet = New DataSet
            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_tipoCatalogo_listaPrecio_aux")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)

            Try
                dtsR = m_db.ExecuteDataSet(dbCommand)
                If dtsR.Tables.Count = 1 AndAlso dtsR.Tables(0).Rows.Count = 1 Then
                    a_str_tipoCatalogo_aux = dtsR.Tables(0).Rows(0).Item("tipoCatalogo")
                    a_str_listaPrecio_aux = dtsR.Tables(0).Rows(0).Item("listaPrecio")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Función que retorna un string: el valor v_count del resultado o, si hay error, el mensaje del error.
        ''' </summary>
        Public Function f_strActualizar_cat_tipoCatalogo_listaPrecio_aux(ByVal p_str_uid As String,
                                                                         ByVal p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo As String,
                                                                         ByVal p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo As String,
                                                                         ByVal p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio As String,
                                                                         ByVal p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
            Dim dtsR As New DataSet
            Dim str_result As String = ""

            ' Runs the same ins_ procedure, with the same parameters, as
            ' f_strInsertar_cat_tipoCatalogo_listaPrecio_aux.
            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio_aux")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo)
            Try
                dtsR = m_db.ExecuteDataSet(dbCommand)
                ' The count is read from the first row of the last table returned. If that table
                ' is empty the indexing throws, and the message is returned instead, so the caller
                ' gets a string in both cases.
                str_result = dtsR.Tables(dtsR.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on success; on the error path it is left as it is.
                dtsR.Dispose()
            Catch ex As Exception
                'En caso de error, retorna el mensaje 
                str_result = ex.Message
            End Try

            Return str_result
        End Function

        ''' <summary>
        ''' Función que retorna un string: el valor v_count del resultado o, si hay error, el mensaje del error.
        ''' </summary>
        Public Function f_strInsertar_cat_tipoCatalogo_listaPrecio_aux(ByVal p_str_uid As String,
                                                                       ByVal p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo As String,
                                                                       ByVal p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo As String,
                                                                       ByVal p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio As String,
                                                                       ByVal p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
            Dim dtsR As New DataSet
            Dim str_result As String = ""

            ' Creates the row through the procedure, using the object's m_db, so a constructor
            ' must have run first.
            Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio_aux")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio)
            m_db.AddInParameter(dbCommand, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo)

            Try
                dtsR = m_db.ExecuteDataSet(dbCommand)
                ' Same read of v_count from the last table as the function above. Its failure
                ' modes are the same.
                str_result = dtsR.Tables(dtsR.Tables.Count - 1).Rows(0).Item("v_count")
                dtsR.Dispose()
            Catch ex As Exception
                'En caso de error, retorna el mensaje 
                str_result = ex.Message
            End Try

            Return str_result
        End Function


        ''' <summary>
        ''' Makes the active links of one catalog type match listaPrecio in a single transaction.
        ''' Errors from f_strActivar and f_strInsertar come back as text, not as exceptions; any
        ''' such text, like a thrown exception, rolls the transaction back. An empty
        ''' return means every step succeeded. Example: existing rows for list 1 (id 10) and list 2
        ''' (id 11), input {2, 3}: ids 10 and 11 are deactivated, 11 is reactivated, and a row for
        ''' list 3 is inserted. An empty array leaves every row inactive.
        ''' </summary>
        Public Function f_str_actualizarXtipoCatalogo(ByVal listaPrecio() As Integer, ByVal p_int_idtipoCatalogo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' The method works by rewriting this object's a_bol_active, a_int_id,
            ' a_int_id_tipoCatalogo and a_int_id_listaPrecio. After it returns they hold the
            ' values of the last step, not the record that was loaded.
            Dim cn As Common.DbConnection, trn As Common.DbTransaction
            Dim str As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            ' The connection exists only to own the transaction. Every write receives trn and runs
            ' on this connection.
            cn = m_db.CreateConnection

            'Inicia la transacción
            Using cn
                cn.Open()
                trn = cn.BeginTransaction()
                Try
                    'Primero obtiene los datos actuales de la base de datos
                    Dim dtt As DataTable = f_dttcat_tipoCatalogo_listaPrecios("[id_tipoCatalogo]=" & p_int_idtipoCatalogo, "", "id,[id_listaPrecio],active", p_str_eid)
                    'Primero se inactivan todos los registros del tipo de catálogo
                    Me.a_bol_active = False
                    ' Every existing row is deactivated first. Together with the loop below, this
                    ' means any list missing from listaPrecio ends up inactive.
                    For Each dtr_aux As DataRow In dtt.Rows
                        Me.a_int_id = dtr_aux.Item("id")
                        str = str + Me.f_strActivar(trn)
                    Next
                    ' a_bol_active serves as the "found" flag. It is reset for each requested list
                    ' and set to True only when a matching row is reactivated. A list id that
                    ' appears twice and already has a row is simply reactivated twice.
                    For Each l_totalTab As Integer In listaPrecio
                        Me.a_bol_active = False
                        For Each dtr_aux As DataRow In dtt.Rows
                            'Buscamos que exista la lista de precios en los registros
                            If l_totalTab = dtr_aux.Item("id_listaPrecio") Then
                                ' Se activa el registro
                                Me.a_bol_active = True
                                Me.a_int_id = dtr_aux.Item("id")
                                ' Exit For stops at the first matching row, so if dtt holds
                                ' several rows for one list, only the first is reactivated.
                                str = str + Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        ' No existing row matched, so a new one is inserted. It takes porcentaje
                        ' and tipoCatalogo_listaPrecio from whatever the object currently holds.
                        If Me.a_bol_active = False Then
                            Me.a_int_id_tipoCatalogo = p_int_idtipoCatalogo
                            Me.a_int_id_listaPrecio = l_totalTab
                            ' On success f_strInsertar returns "" and sets a_int_id to the new id.
                            ' Any failure text is appended to str.
                            str = str + Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    ' Any accumulated error text decides the outcome: commit happens only if every
                    ' step returned an empty string.
                    If str <> "" Then
                        trn.Rollback()
                    Else
                        trn.Commit()       'Transacción finalizada satisfactoriamente
                    End If

                Catch ex As Exception
                    'Cancela sólo si no se hizo el commit a la transacción
                    Try
                        ' This rollback is also reached when Commit itself threw. If the rollback
                        ' then fails too, its type and message are appended after any text already
                        ' gathered.
                        trn.Rollback()
                        str = str + ex.Message
                    Catch ex2 As Exception
                        str = str + "Rollback Exception Type: " & ex2.GetType().ToString()
                        str = str + " - Message: " & ex2.Message
                    End Try

                Finally
                    'Cierra conexiones
                    cn.Close()
                End Try
            End Using

            ' An empty string means the transaction was committed. Otherwise the text is the
            ' concatenated step errors and exception messages.
            Return str

        End Function


        ''' <summary>
        ''' Mirror of f_str_actualizarXtipoCatalogo with the roles swapped: it syncs the catalog
        ''' types linked to one price list. Returned errors from single steps roll it back too, and a
        ''' repeated new id is still inserted once per repetition.
        ''' </summary>
        Public Function f_str_actualizarXlistaPrecio(ByVal tipoCatalogo() As Integer, ByVal p_int_idlistaPrecio As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Same shape as the method above with the two id fields swapped. It leaves the
            ' object's a_ fields set to the last step's values in the same way.
            Dim cn As Common.DbConnection, trn As Common.DbTransaction
            Dim str As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            cn = m_db.CreateConnection

            'Inicia la transacción
            Using cn
                cn.Open()
                trn = cn.BeginTransaction()
                Try
                    'Primero obtiene los datos actuales de la base de datos
                    Dim dtt As DataTable = f_dttcat_tipoCatalogo_listaPrecios("[id_listaPrecio]=" & p_int_idlistaPrecio, "", "id,[id_tipoCatalogo],active", p_str_eid)
                    'Primero se inactivan todos los registros de la lista de precios
                    Me.a_bol_active = False
                    ' Deactivates every row for this price list, using the snapshot read outside
                    ' trn just before.
                    For Each dtr_aux As DataRow In dtt.Rows
                        Me.a_int_id = dtr_aux.Item("id")
                        str = str + Me.f_strActivar(trn)
                    Next
                    ' The found flag works as in the method above. A catalog id that is not in dtt
                    ' is inserted with the object's current porcentaje and
                    ' tipoCatalogo_listaPrecio.
                    For Each l_totalTab As Integer In tipoCatalogo
                        Me.a_bol_active = False
                        For Each dtr_aux As DataRow In dtt.Rows
                            'Buscamos que exista el tipo de catálogo en los registros
                            If l_totalTab = dtr_aux.Item("id_tipoCatalogo") Then
                                ' Se activa el registro
                                Me.a_bol_active = True
                                Me.a_int_id = dtr_aux.Item("id")
                                ' Only the first matching row is reactivated, because Exit For
                                ' follows.
                                str = str + Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        If Me.a_bol_active = False Then
                            Me.a_int_id_listaPrecio = p_int_idlistaPrecio
                            Me.a_int_id_tipoCatalogo = l_totalTab
                            ' Each insert overwrites a_int_id, so after the loop a_int_id refers
                            ' to the last row touched.
                            str = str + Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next

                    ' Commits only when no step returned error text, as in the method above.
                    If str <> "" Then
                        trn.Rollback()
                    Else
                        trn.Commit()       'Transacción finalizada satisfactoriamente
                    End If

                Catch ex As Exception
                    'Cancela sólo si no se hizo el commit a la transacción
                    Try
                        trn.Rollback()
                        str = str + ex.Message
                    Catch ex2 As Exception
                        str = str + "Rollback Exception Type: " & ex2.GetType().ToString()
                        str = str + " - Message: " & ex2.Message
                    End Try

                Finally
                    'Cierra conexiones
                    cn.Close()
                End Try
            End Using

            ' An empty return means the transaction was committed. Otherwise the caller receives
            ' all the collected error text.
            Return str

        End Function
    End Class
End Namespace
