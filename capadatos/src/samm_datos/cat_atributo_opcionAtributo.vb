' Maps one row of the attribute-to-option link table to an object and reads and writes it through
' stored procedures, using the Enterprise Library Database helpers. An instance is either built
' empty for inserting, or loaded by id, which fills both the editable a_ fields and the private
' snapshot that f_strActualizar compares against. Shared functions return DataTables for listings
' and need no instance. The two sync methods first deactivate every existing link for one
' attribute, or for one option. They then reactivate or insert links from an id array, all inside
' one transaction on a connection taken from the instance's m_db.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Link between an attribute and one of its options. The a_ fields are the working values
    ''' callers edit. The m_ fields keep the values as last loaded or updated, so f_strActualizar can
    ''' send only what changed.
    ''' </summary>
    <Serializable()> _
    Public Class cat_atributo_opcionAtributo

        '=============================================================================
        ' PROPIEDADES FIRST LEVEL CACHE
        '=============================================================================
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_atributo_opcionAtributo As String = ""
        Public a_int_id_atributo As Integer = 0
        ''' <summary>
        ''' Display names for the linked attribute and option. Only f_str_enlazarAuxiliares fills
        ''' them, and neither insert nor update sends them.
        ''' </summary>
        Public a_str_atributo_aux As String = ""
        Public a_int_id_opcionAtributo As Integer = 0
        Public a_str_opcionAtributo_aux As String = ""


        '=============================================================================
        ' VARIABLES PARA FIRST LEVEL CACHE
        '=============================================================================
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' Snapshot fields. The load-by-id constructor fills them and a successful f_strActualizar
        ''' refreshes the ones it can send, so on an object built empty they stay at these defaults
        ''' until then.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_atributo_opcionAtributo As String = ""
        Private m_int_id_atributo As Integer = 0
        Private m_str_atributo_aux As String = ""
        Private m_int_id_opcionAtributo As Integer = 0
        Private m_str_opcionAtributo_aux As String = ""

        ''' <summary>
        ''' Set by the load-by-id constructor or by f_strInsertar and read back through the getters.
        ''' f_strActualizar never sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Fixed at construction. It is sent as the modifying user on update and activate, and as
        ''' both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        '=====================================================================================
        ' Definiendo atributos
        '=====================================================================================
        <NonSerialized()> Private m_db As Database

        '=====================================================================================
        ' Funciones que solo acceden a campos requeridos
        '=====================================================================================

        Public Shared Function f_dtt_atributosOpcionesAtributo_checked(ByVal p_int_idchecklist As Integer) As DataTable
            Dim ds As New DataSet
            Dim dbCommand As DbCommand
            Dim db As Database

            ' A shared function, so it builds its own Database from the connection string on every
            ' call instead of using an instance's m_db.
            db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            dbCommand = db.GetSqlStringCommand("sel_atributosOpcionesAtributo_checked")
            dbCommand.CommandType = CommandType.StoredProcedure

            db.AddInParameter(dbCommand, "@p_idCheckList", DbType.String, p_int_idchecklist)


            Try
                ds = db.ExecuteDataSet(dbCommand)
                ' Only the first result set is returned. Any further tables from the procedure are
                ' dropped.
                Return ds.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_dtt_atributosOpcionesAtributo_checked: " & ex.Message)
            End Try
        End Function

        '=====================================================================================
        ' Funcion que retorna UID
        '=====================================================================================
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        '=====================================================================================
        ' Funcion que retorna EID
        '=====================================================================================
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        '=====================================================================================
        ' Funcion que retorna el valor de m_int_id_usuario_modifico
        '=====================================================================================
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function
        '==========================================================================================
        ' NUEVO OBJETO VACIO
        ' Requiere : p_int_idUsuarioModifico
        '==========================================================================================
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' Creating the Database here lets the instance methods that use m_db without checking
            ' it run on an object built empty. a_int_id stays 0 until f_strInsertar sets it.
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        '==========================================================================================
        ' TRAER POR ID
        ' Requiere  : p_id
        ' Requiere  : p_int_idUsuarioModifico
        '==========================================================================================
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            ' The user id is stored before the query runs, so it is kept even when the load
            ' throws.
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            ' Objetos ADO .NET
            Dim dbDataReader As SqlDataReader = Nothing
            Dim dbCommand As DbCommand

            dbCommand = m_db.GetSqlStringCommand("reg_cat_atributo_opcionAtributo")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)
            Try
                dbDataReader = m_db.ExecuteReader(dbCommand)
                ' When no row matches p_id, nothing is raised. Every field keeps its default and
                ' a_int_id stays 0, which is how a caller can tell the lookup found nothing.
                If dbDataReader.Read() Then

                    ' Each column is checked for DBNull by type name. A null column leaves both
                    ' the a_ and m_ field at their defaults, so the pair still compares equal in
                    ' f_strActualizar.
                    If dbDataReader("id").GetType().ToString() <> "System.DBNull" Then

                        a_int_id = dbDataReader("id")
                        m_int_id = a_int_id
                    End If

                    If dbDataReader("uid").GetType().ToString() <> "System.DBNull" Then
                        ' uid and eid have no public a_ field. They are only reachable through
                        ' f_str_getUid and f_str_getEid.
                        m_str_uid = dbDataReader("uid")
                    End If
                    If dbDataReader("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dbDataReader("eid")
                    End If

                    If dbDataReader("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dbDataReader("active")
                        m_bol_active = a_bol_active
                    End If

                    If dbDataReader("atributo_opcionAtributo").GetType().ToString() <> "System.DBNull" Then
                        a_str_atributo_opcionAtributo = dbDataReader("atributo_opcionAtributo")
                        m_str_atributo_opcionAtributo = a_str_atributo_opcionAtributo
                    End If

                    If dbDataReader("id_atributo").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_atributo = dbDataReader("id_atributo")
                        m_int_id_atributo = a_int_id_atributo
                    End If


                    If dbDataReader("id_opcionAtributo").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_opcionAtributo = dbDataReader("id_opcionAtributo")
                        m_int_id_opcionAtributo = a_int_id_opcionAtributo
                    End If
                End If
            Catch ex As Exception
                ' Closing the reader in the catch handler and again in Finally is harmless,
                ' because the IsClosed check skips the second close.
                If Not dbDataReader Is Nothing Then
                    If Not dbDataReader.IsClosed Then dbDataReader.Close()
                End If
                ' Prefixing the class name tells callers which entity failed to load. Note that
                ' this constructor throws, while the write methods return error text.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not dbDataReader Is Nothing Then
                    If Not dbDataReader.IsClosed Then dbDataReader.Close()
                End If

            End Try
        End Sub

        '==========================================================================================
        ' Actualizar un registro existente
        '==========================================================================================
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' Objetos ADO.NET
            Dim int_res As Integer
            Dim str_error As String = ""
            Dim dbCommand As DbCommand

            ' Builds a partial update: only fields whose a_ value differs from the snapshot are
            ' sent. This is what lets the procedure tell unchanged columns from ones set to a
            ' default.
            dbCommand = m_db.GetSqlStringCommand("upd_cat_atributo_opcionAtributo")
            dbCommand.CommandType = CommandType.StoredProcedure

            ' The id and the modifying user are always sent. For example, after loading
            ' active=True and id_atributo=4, a caller who sets only a_bol_active=False gets a call
            ' carrying @p_id, @p_active=False and @p_id_usuario_Modifico, and nothing else.
            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
            End If

            ' The comparison is an ordinary string inequality, so a change in case or spacing
            ' alone is enough to send the field.
            If a_str_atributo_opcionAtributo <> m_str_atributo_opcionAtributo Then
                m_db.AddInParameter(dbCommand, "@p_atributo_opcionAtributo", DbType.String, a_str_atributo_opcionAtributo)
            End If

            If a_int_id_atributo <> m_int_id_atributo Then
                m_db.AddInParameter(dbCommand, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
            End If


            If a_int_id_opcionAtributo <> m_int_id_opcionAtributo Then
                m_db.AddInParameter(dbCommand, "@p_id_opcionAtributo", DbType.Int32, a_int_id_opcionAtributo)
            End If

            m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    int_res = m_db.ExecuteNonQuery(dbCommand, p_trn)

                Else
                    int_res = m_db.ExecuteNonQuery(dbCommand)

                End If
                ' The snapshot is refreshed only once the command returns without an exception.
                ' After a failure it keeps the old values, so the next call resends the same
                ' changes. Ids, uid, eid and the aux names are not part of this refresh.
                m_bol_active = a_bol_active
                m_str_atributo_opcionAtributo = a_str_atributo_opcionAtributo
                m_int_id_atributo = a_int_id_atributo
                m_int_id_opcionAtributo = a_int_id_opcionAtributo
            Catch ex As Exception
                ' Failures are returned as the exception message rather than thrown. An empty
                ' string means success.
                str_error = ex.Message
            End Try

            Return str_error

        End Function
        '==========================================================================================
        ' Insertar un nuevo registro
        ' Requiere        : uid
        '==========================================================================================
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' m_db is marked NonSerialized, so an instance restored from serialization arrives
            ' without it. Insert rebuilds it here, while the other instance methods assume it is
            ' already set.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            ' Objetos ADO .NET
            Dim dbDataReader As SqlDataReader = Nothing
            Dim dbCommand As DbCommand
            Dim str_error As String = ""

            dbCommand = m_db.GetSqlStringCommand("ins_cat_atributo_opcionAtributo")

            ' uid and eid are stored before execution, so the getters return these values even
            ' when the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            dbCommand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)

            ' An insert sends every link field regardless of the snapshot. active is not sent, so
            ' the new row's initial state is left to the procedure.
            m_db.AddInParameter(dbCommand, "@p_atributo_opcionAtributo", DbType.String, a_str_atributo_opcionAtributo)

            m_db.AddInParameter(dbCommand, "@p_id_atributo", DbType.Int32, a_int_id_atributo)

            m_db.AddInParameter(dbCommand, "@p_id_opcionAtributo", DbType.Int32, a_int_id_opcionAtributo)


            ' The same user id goes in as both creator and last modifier of the new row.
            m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    dbDataReader = m_db.ExecuteReader(dbCommand, p_trn)
                Else
                    dbDataReader = m_db.ExecuteReader(dbCommand)
                End If
                ' The procedure is expected to return the new row's id in its first result row. An
                ' empty result is reported as an error string rather than thrown.
                If dbDataReader.Read() Then
                    ' Storing the new id in a_int_id lets a following f_strActualizar or
                    ' f_strActivar on this same object address the row just created. The m_
                    ' snapshot fields are not touched here.
                    a_int_id = dbDataReader("id")
                Else
                    str_error = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_error = ex.Message
            Finally
                If Not dbDataReader Is Nothing Then
                    If Not dbDataReader.IsClosed Then dbDataReader.Close()
                End If
            End Try

            Return str_error


        End Function
        '==========================================================================================
        ' Activar un registro existente
        ' Requiere : m_db debe estar asignado
        '==========================================================================================
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' Objetos ADO.NET
            Dim int_res As Integer
            Dim str_error As String = ""
            Dim dbCommand As DbCommand

            dbCommand = m_db.GetSqlStringCommand("act_cat_atributo_opcionAtributo")
            dbCommand.CommandType = CommandType.StoredProcedure

            ' Unlike f_strActualizar, this always sends a_bol_active as given, so the same call
            ' both activates and deactivates. It also ignores and leaves alone the m_bol_active
            ' snapshot.
            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_res = m_db.ExecuteNonQuery(dbCommand, p_trn)
                Else
                    int_res = m_db.ExecuteNonQuery(dbCommand)

                End If
            Catch ex As Exception
                ' Errors are returned as text prefixed with the class and method name. An empty
                ' string means success.
                str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return str_error

        End Function
        '==========================================================================================
        ' Activar un registro por ID
        '==========================================================================================
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

            Dim int_res As Integer
            Dim str_error As String = ""
            Dim db As Database

            ' Needs no loaded instance, only the id. Passing Nothing for p_trn runs the command on
            ' its own connection without a transaction.
            db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            Dim dbCommand As DbCommand
            dbCommand = db.GetSqlStringCommand("act_cat_atributo_opcionAtributo")
            dbCommand.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try. A non-numeric p_int_id therefore throws to the caller
            ' instead of coming back as error text.
            db.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" deactivates. Any other value, for example "1" or "", sets
            ' active to True.
            db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    int_res = db.ExecuteNonQuery(dbCommand, p_trn)
                Else
                    int_res = db.ExecuteNonQuery(dbCommand)
                End If
            Catch ex As Exception
                str_error = " - f_strActivarXID : " + ex.Message
            End Try

            Return str_error

        End Function
        '==========================================================================================
        ' Trae todos los registros según filtro y orden
        '==========================================================================================
        Public Shared Function f_dttcat_atributo_opcionAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

            Dim ds As New DataSet
            Dim dbCommand As DbCommand
            Dim db As Database
            ' Creando el objeto database
            db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)


            ' An empty eid selects the unscoped procedure. Any other value switches to the _m
            ' variant and passes the eid to it.
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("sel_cat_atributo_opcionAtributos")

            Else
                dbCommand = db.GetSqlStringCommand("sel_cat_atributo_opcionAtributos_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If

            dbCommand.CommandType = CommandType.StoredProcedure

            ' Filter, order and column list are added only when non-empty, so an empty argument
            ' leaves that parameter to the procedure's own default. The filter is passed through
            ' as text, for example "[id_atributo]=4" from the sync methods.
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
                ds = db.ExecuteDataSet(dbCommand)
                ' The returned table is renamed to the entity name whatever the procedure called
                ' it.
                ds.Tables(0).TableName = "cat_atributo_opcionAtributo"
                Return ds.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_dttcat_atributo_opcionAtributos : " + ex.Message)
            End Try

        End Function
        '===========================================================================================================
        ' Trae DataTable con todos los registros List de cat_atributo_opcionAtributos
        '===========================================================================================================
        Public Shared Function f_dttListacat_atributo_opcionAtributos(ByVal p_str_eid As String) As DataTable


            Dim ds As New DataSet
            Dim dbCommand As DbCommand
            Dim db As Database

            ' Creando el objeto database
            db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            ' Same eid rule as f_dttcat_atributo_opcionAtributos, but with no filter, order or
            ' column parameters.
            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("lis_cat_atributo_opcionAtributos")
            Else
                dbCommand = db.GetSqlStringCommand("lis_cat_atributo_opcionAtributos_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If

            dbCommand.CommandType = CommandType.StoredProcedure

            Try
                ds = db.ExecuteDataSet(dbCommand)
                ds.Tables(0).TableName = "cat_atributo_opcionAtributo"

                Return ds.Tables(0)

            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_atributo_opcionAtributos : " + ex.Message)
            End Try

        End Function
        '==========================================================================================
        ' Enlazando objetos auxiliares
        '==========================================================================================
        Public Sub f_str_enlazarAuxiliares()

            Dim ds As New DataSet

            Dim dbCommand As DbCommand
            ' Looks up the display names of the linked attribute and option for the current
            ' a_int_id, using the instance's m_db.
            dbCommand = m_db.GetSqlStringCommand("reg_cat_atributo_opcionAtributo_aux")
            dbCommand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)

            Try
                ds = m_db.ExecuteDataSet(dbCommand)

                ' Names are copied only when exactly one table with exactly one row comes back.
                ' Otherwise both aux fields keep their previous values.
                If ds.Tables.Count = 1 Then
                    If ds.Tables(0).Rows.Count = 1 Then
                        a_str_atributo_aux = ds.Tables(0).Rows(0).Item("atributo")
                        a_str_opcionAtributo_aux = ds.Tables(0).Rows(0).Item("opcionAtributo")
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub
        '-------------------------------------------------------------------------------------------------------
        ' ACTUALIZAR POR atributo
        ' retorna cadena vacia si no hay probelmas en la insercion
        '-------------------------------------------------------------------------------------------------------
        Public Function f_str_actualizarXatributo(ByVal opcionAtributo As Integer(), ByVal p_int_idatributo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Makes the active links of attribute p_int_idatributo match the option ids in the
            ' array. The instance is used as scratch: afterwards its a_ fields describe the last
            ' link touched, not a loaded record.
            Dim str_error As String = ""
            Dim db As Database = m_db
            Dim dbConn As DbConnection
            Dim dbTran As DbTransaction


            ' Abre conexión
            dbConn = db.CreateConnection()
            ' The connection is opened from m_db, so the instance must have been constructed or
            ' have run f_strInsertar first.
            Using dbConn
                dbConn.Open()

                ' Inicia transacción
                dbTran = dbConn.BeginTransaction

                ' Rollback y Commit dentro de un bloque Try
                Try

                    Dim dt_opcionAtributos As DataTable
                    ' The existing links are read through a separate connection outside dbTran, so
                    ' they reflect the state before this call changes anything. Only the id,
                    ' option id and active columns are requested.
                    dt_opcionAtributos = f_dttcat_atributo_opcionAtributos("[id_atributo]=" & p_int_idatributo, "", "id,[id_opcionAtributo],active", p_str_eid)

                    Dim row_hijo As DataRow
                    ' Every existing link is deactivated first, so any option absent from the
                    ' array ends inactive. An empty array therefore deactivates all links for the
                    ' attribute and inserts nothing.
                    a_bol_active = False
                    For Each row_hijo In dt_opcionAtributos.Rows
                        a_int_id = row_hijo.Item("id")
                        str_error += f_strActivar(dbTran)
                    Next

                    Dim int_atributoOpcionAtributo As Integer
                    ' Example: rows exist for options 3 (id 10) and 5 (id 11), and the array is
                    ' {5, 7}. Ids 10 and 11 are deactivated, 11 is reactivated, a link for option
                    ' 7 is inserted, and option 3 stays inactive.
                    For Each int_atributoOpcionAtributo In opcionAtributo 'para cada elemento insertar o sino esta inactivarlo
                        a_bol_active = False


                        For Each row_hijo In dt_opcionAtributos.Rows
                            ' a_bol_active serves both as the value f_strActivar sends and as a
                            ' found flag. It is reset to False for each array element and set to
                            ' True only on a match.
                            If int_atributoOpcionAtributo = row_hijo.Item("id_opcionAtributo") Then
                                a_bol_active = True
                                a_int_id = row_hijo.Item("id")
                                str_error += f_strActivar(dbTran)
                                Exit For
                            End If
                        Next

                        ' The table is not reloaded after inserts. An option id repeated in the
                        ' array that had no existing row is therefore inserted once per
                        ' occurrence.
                        If Not a_bol_active Then
                            a_int_id_atributo = p_int_idatributo
                            a_int_id_opcionAtributo = int_atributoOpcionAtributo
                            str_error += f_strInsertar(p_str_uid, p_str_eid, dbTran)
                        End If

                    Next

                    ' f_strActivar and f_strInsertar report failures as text, not exceptions.
                    ' Any such text rolls the transaction back instead of committing it.
                    If str_error = "" Then
                        dbTran.Commit()
                    Else
                        dbTran.Rollback()
                    End If

                Catch ex As Exception

                    ' Any exception, including one from Commit, triggers a rollback attempt. If
                    ' the rollback itself fails, its type and message are added to the returned
                    ' text instead of being thrown.
                    Try
                        dbTran.Rollback()
                        str_error += ex.Message
                    Catch ex2 As Exception
                        str_error += "Rollback Exception Type: " & ex2.GetType().ToString()
                        str_error += " - Message: " & ex2.Message
                    End Try

                Finally
                    ' The connection is closed here as well as being disposed by the Using block,
                    ' so it is released on every path.
                    dbConn.Close()
                End Try

            End Using

            Return str_error

        End Function
        '-------------------------------------------------------------------------------------------------------
        ' ACTUALIZAR POR opcionAtributo
        '-------------------------------------------------------------------------------------------------------
        Public Function f_str_actualizarXopcionAtributo(ByVal atributo As Integer(), ByVal p_int_idopcionAtributo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Mirror of f_str_actualizarXatributo with the roles swapped: the fixed key is the
            ' option, and the array lists attribute ids to keep or create links for.
            Dim str_error As String = ""
            Dim db As Database = m_db
            Dim dbConn As DbConnection
            Dim dbTran As DbTransaction


            ' Abre conexión
            dbConn = db.CreateConnection()
            Using dbConn
                dbConn.Open()

                ' Inicia transacción
                dbTran = dbConn.BeginTransaction

                ' Rollback y Commit dentro de un bloque Try
                Try

                    Dim dt_opcionAtributos As DataTable
                    ' Example: p_int_idopcionAtributo 8 gives the filter "[id_opcionAtributo]=8",
                    ' read outside the transaction just like the sibling method.
                    dt_opcionAtributos = f_dttcat_atributo_opcionAtributos("[id_opcionAtributo]=" & p_int_idopcionAtributo, "", "id,[id_atributo],active", p_str_eid)

                    Dim row_hijo As DataRow
                    ' Deactivate-all first means an attribute missing from the array ends
                    ' inactive. An empty array only deactivates.
                    a_bol_active = False
                    For Each row_hijo In dt_opcionAtributos.Rows
                        a_int_id = row_hijo.Item("id")
                        str_error += f_strActivar(dbTran)
                    Next

                    Dim int_atributo As Integer
                    For Each int_atributo In atributo 'para cada elemento insertar o sino esta inactivarlo
                        a_bol_active = False


                        For Each row_hijo In dt_opcionAtributos.Rows
                            ' A match reactivates the existing link row by its id. Only the first
                            ' matching row is used because of Exit For.
                            If int_atributo = row_hijo.Item("id_atributo") Then
                                a_bol_active = True
                                a_int_id = row_hijo.Item("id")
                                str_error += f_strActivar(dbTran)
                                Exit For
                            End If
                        Next

                        ' No existing link was found, so a new one is inserted for this attribute
                        ' and option. a_int_id is overwritten with the new row's id.
                        If Not a_bol_active Then
                            a_int_id_opcionAtributo = p_int_idopcionAtributo
                            a_int_id_atributo = int_atributo
                            str_error += f_strInsertar(p_str_uid, p_str_eid, dbTran)
                        End If

                    Next

                    ' Errors from the calls above are collected as text; any of them rolls the
                    ' transaction back instead of committing it.
                    If str_error = "" Then
                        dbTran.Commit()
                    Else
                        dbTran.Rollback()
                    End If

                Catch ex As Exception

                    ' A failed rollback is reported as text, not thrown, so the caller always gets
                    ' a string back.
                    Try
                        dbTran.Rollback()
                        str_error += ex.Message
                    Catch ex2 As Exception
                        str_error += "Rollback Exception Type: " & ex2.GetType().ToString()
                        str_error += " - Message: " & ex2.Message
                    End Try

                Finally
                    dbConn.Close()
                End Try

            End Using

            Return str_error

        End Function
        '==========================================================================================
    End Class
End Namespace
