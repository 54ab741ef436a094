Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports capadatos
Namespace capadatos.samm_datos

    ''' <summary>
    ''' Data-access object for one equipment model, extending cat_catalogo. Each editable value has
    ''' a public a_ field and a private m_ copy, and the copy is what f_strActualizar compares
    ''' against to decide which columns to send.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo_equipo
        Inherits cat_catalogo

        '***************
        '**ATRIBUTOS ***
        '***************
        '#Region "ATRIBUTOS"

        Public a_str_catalogo_equipo As String = ""
        ''' <summary>
        ''' Editable values. Defaults (0, "", False) stay in place for any column the loading
        ''' constructor finds null.
        ''' </summary>
        Public a_int_garantiaMeses As Integer = 0
        ''' <summary>
        ''' Sent as Int32 on insert, and on update only when it differs from its snapshot; a value
        ''' loaded as null stays 0 and so compares equal to a 0 snapshot.
        ''' </summary>
        Public a_int_garantiaHoras As Integer = 0
        ''' <summary>
        ''' Sent with DbType.Boolean. A null column leaves False in both this field and its
        ''' snapshot, so an update sends it only once the caller sets it to True.
        ''' </summary>
        Public a_bol_manejaHorometro As Boolean = False
        ''' <summary>
        ''' a_str_marca_aux is fetched by the model id, not by this field. After changing
        ''' a_int_id_marca in memory, the brand name shown reflects whatever the database returns
        ''' for the model until the change is saved and the auxiliaries are loaded again.
        ''' </summary>
        Public a_int_id_marca As Integer = 0

        'ATRIBUTOS AUXILIARES
        Public a_str_marca_aux As String = ""

        'ATRIBUTOS PRIVADOS
        Private m_str_catalogo_equipo As String = ""
        ''' <summary>
        ''' Values as last loaded or saved. f_strActualizar sends a column only when its a_
        ''' field differs from these, so the two must start out equal after a load.
        ''' </summary>
        Private m_int_garantiaMeses As Integer = 0
        Private m_int_garantiaHoras As Integer = 0
        ''' <summary>
        ''' Compared with a_bol_manejaHorometro by f_strActualizar; kept in step by the loading
        ''' constructor and by each update that does not throw.
        ''' </summary>
        Private m_bol_manejaHorometro As Boolean = False
        ''' <summary>
        ''' Snapshot of the brand id. A brand change is sent only while a_int_id_marca differs from
        ''' this value.
        ''' </summary>
        Private m_int_id_marca As Integer = 0
        'ATRIBUTOS PRIVADOS AUXILIARES
        Private m_str_marca_aux As String = ""

        'OTROS ATRIBUTOS
        Private m_str_uid As String = ""
        ''' <summary>
        ''' Filled only by the loading constructor (from the "eid" column) and by f_strInsertar
        ''' (from its argument). It has no public a_ twin and is read through f_str_getEid. The
        ''' listing methods take their own p_str_eid argument and do not read this field.
        ''' </summary>
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Set by both constructors and by no other member, so the modifying user of an instance
        ''' cannot change after construction. Every update, insert and activation sends this value.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        'ATRIBUTOS ADO PROTEGIDOS
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        'ATRIBUTOS ADO PÚBLICOS


        '#End Region


        Public Shared Function f_str_CMM(ByVal p_int_idCatalogoEquipo As Integer, ByVal p_str_storeProcedure As String) As String


            ' Returns the "valor" column of the first row from the procedure "sel_equ_" +
            ' p_str_storeProcedure, or "" when there is no row or the value is null.
            Dim l_str_valor As String = ""
            ' Declared without a value. It gets a command only after the Database below exists.
            Dim l_cmm_comando As DbCommand
            ' Starts as Nothing so the Finally block can tell whether ExecuteReader ever returned
            ' a reader.
            Dim l_drr_datos As SqlDataReader = Nothing
            ' Local Database, because a Shared method cannot use the instance field m_db.
            Dim l_db As Database


            ' Builds a fresh Database from the connection string on every call. No connection
            ' state is shared with instances or with other Shared calls.
            l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' The procedure name is built from the caller's string. For example, "X" runs
            ' sel_equ_X, which must accept @p_id_catalogo_equipo.
            l_cmm_comando = l_db.GetSqlStringCommand("sel_equ_" & p_str_storeProcedure)
            ' GetSqlStringCommand only supplies the text. Setting StoredProcedure makes that text
            ' the procedure name to run rather than a SQL batch. The same two-step pattern is used
            ' by every command in this class.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The id is sent under a fixed parameter name, so every procedure reachable through
            ' p_str_storeProcedure has to declare @p_id_catalogo_equipo. A procedure with a
            ' different signature fails and comes back through the Catch below.
            l_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_idCatalogoEquipo)

            ' The Try covers only execution and reading. Errors while building the command above
            ' reach the caller without the "f_str_CMM : " prefix.
            Try
                ' Runs outside any transaction. It cannot see uncommitted changes made by a caller
                ' through the transactional overloads.
                l_drr_datos = l_db.ExecuteReader(l_cmm_comando)
                ' Only the first row is used. Extra rows and extra result sets are left unread and
                ' are discarded when the reader closes.
                If l_drr_datos.Read Then
                    ' Assigning DBNull to a String would throw, so null is left as the "" default.
                    If Not l_drr_datos("valor").GetType().ToString() = "System.DBNull" Then
                        ' The assignment relies on VB's implicit conversion from Object. A numeric
                        ' "valor" such as 5 comes back as the text "5", not as a failure.
                        l_str_valor = l_drr_datos("valor")
                    End If
                End If
            Catch ex As Exception

                ' Only the message is kept, prefixed with the method name. The original exception
                ' type and stack are not carried over.
                Throw New Exception("f_str_CMM : " & ex.Message)
            Finally
                ' Runs on success and after the rethrow alike. The IsClosed test makes it harmless
                ' when the reader was never opened or is already closed.
                If l_drr_datos IsNot Nothing AndAlso Not l_drr_datos.IsClosed Then l_drr_datos.Close()
            End Try

            ' A "" result cannot be told apart from a row whose "valor" is itself an empty string.
            Return l_str_valor
        End Function

        ''' <summary>
        ''' Result sets with different shapes still fit in one table, because f_dtt_combinarTablas
        ''' adds each new column as it appears.
        ''' </summary>
        Public Shared Function f_dtt_resumenModeloEquipo(ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String) As DataTable
            ' Returns every result set of the summary procedure merged into one table.
            Dim l_dts_datos As New DataSet
            ' Shared method, so it opens its own Database instead of using m_db. It needs no
            ' loaded instance.
            Dim l_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' Assigned in exactly one of the two branches below before any use.
            Dim l_cmd As DbCommand
            ' An empty eid selects the plain procedure. A non-empty eid selects the "_m" variant
            ' and passes it as @p_eid. The same rule applies to every listing in this class.
            If p_str_eid = "" Then
                ' Plain procedure. It receives only @p_id_catalogo.
                l_cmd = l_bd.GetSqlStringCommand("a_sel_cat_resumenModeloEquipo")
            Else
                ' The "_m" variant must accept @p_eid as well as @p_id_catalogo.
                l_cmd = l_bd.GetSqlStringCommand("a_sel_cat_resumenModeloEquipo_m")
                ' Parameters are matched to a stored procedure by name, so adding @p_eid before
                ' @p_id_catalogo causes no mismatch.
                l_bd.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Set after both branches so that both procedure names are run as stored procedures.
            l_cmd.CommandType = CommandType.StoredProcedure
            ' Added in both branches. Unlike the instance listings, the id comes from the caller
            ' and not from a_int_id.
            l_bd.AddInParameter(l_cmd, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)
            ' Any failure in execution or merging is rethrown as a plain Exception carrying only
            ' the text.
            Try
                ' ExecuteDataSet fills one DataTable per result set, in the order the procedure
                ' returns them.
                l_dts_datos = l_bd.ExecuteDataSet(l_cmd)

                ' Merging runs inside the Try, so a failure there is reported with this method's
                ' prefix.
                Return f_dtt_combinarTablas(l_dts_datos)
            Catch ex As Exception
                ' The new exception keeps only the message text. Catch blocks above cannot match
                ' on the original exception type.
                Throw New Exception("f_dtt_resumenModeloEquipo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Merges all tables of the DataSet into one, in order. Columns missing from earlier tables
        ''' are added, and rows lacking a column get DBNull. Tables filled without a primary key
        ''' have their rows appended. For example, result sets of 3 and 2 rows give 5 rows. An empty
        ''' DataSet gives an empty table with no columns.
        ''' </summary>
        Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
            ' A new table with no columns. Its schema comes entirely from the merged tables.
            Dim l_dtt_tabla As New DataTable
            ' Tables are visited by index. Columns first seen in Tables(0) come first, and later
            ' tables only append columns they add.
            For Each l_dtt_ As DataTable In p_dts.Tables
                ' The missing-schema action is left at its default, so unknown columns are added
                ' rather than rejected. The True argument matters only when rows match on a
                ' primary key.
                l_dtt_tabla.Merge(l_dtt_, True)
            Next
            ' The table returned belongs to no DataSet, so the caller may add it to one.
            Return l_dtt_tabla
        End Function


        '****************************
        '**ROUTINES PROPERTY GET  ***
        '****************************

        '#Region "GET"

        Public Overloads Function f_str_getUid() As String
            ' Empty until the loading constructor reads "uid" or f_strInsertar stores its
            ' argument. Nothing else changes it.
            Return m_str_uid
        End Function
        ''' <summary>
        ''' Returns the eid stored by the loading constructor or by f_strInsertar. Callers can pass
        ''' this value as p_str_eid to the listing methods so the "_m" procedures are chosen.
        ''' </summary>
        Public Overloads Function f_str_getEid() As String
            ' Stays "" on an instance made with the user-only constructor until an insert is
            ' attempted.
            Return m_str_eid
        End Function
        ''' <summary>
        ''' The user fixed at construction, used as modifier by every write that does not take an
        ''' explicit user argument.
        ''' </summary>
        Public Overloads Function f_int_getIdUsuarioModifico() As Integer
            ' Matches the value passed to either constructor.
            Return m_int_id_usuario_modifico
        End Function

        '#End Region

        '#Region "CONSTRUCTOR"


        'OVERLOADING CONSTRUCTOR
        '***************************************
        '** New
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' The user passed here is sent as modifier on update and activate, and as both creator
            ' and modifier on insert.
            MyBase.New(p_int_idUsuarioModifico)

            ' This constructor reads nothing from the database. All a_ fields and m_ snapshots
            ' keep their declared defaults until the caller fills them and calls f_strInsertar.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        '***************************************
        '** New
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            ' VB runs field initializers right after MyBase.New, so m_db already holds a Database
            ' when the query below is built.
            MyBase.New(p_id, p_int_idUsuarioModifico)

            ' Starts as Nothing so the Catch and Finally blocks can tell whether the reader was
            ' ever opened.
            Dim l_drr_datos As SqlDataReader = Nothing  'Para recibir los datos de la consulta
            ' Built below from the m_db created by the field initializer, not by a local Database.
            Dim l_cmm_comando As DbCommand

            ' Loads one model by id. The column names read below ("id", "uid", "eid", "active" and
            ' the model columns) must match this procedure's result set.
            l_cmm_comando = m_db.GetSqlStringCommand("reg_cat_catalogo_equipo")
            ' Runs the loading procedure by name, in the same way as every other command here.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' Set before the Try, so the modifying user is stored even when the load then throws.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            ' The p_id argument selects the row. a_int_id is overwritten only when the row returns
            ' a non-null "id".
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_id)


            ' Both the Catch and the Finally close the reader. Closing it also releases the
            ' reader's link to the command's connection.
            Try
                ' Runs outside any transaction. It reads only committed data and any data visible
                ' to a new connection.
                l_drr_datos = m_db.ExecuteReader(l_cmm_comando)

                ' When no row matches, nothing is assigned and no error is raised. The caller gets
                ' an instance whose fields still hold their defaults and has to check them to
                ' detect a missing record.
                If l_drr_datos.Read Then


                    ' The id and active values go to base-class fields and their m_ copies in the
                    ' same way as this class's own columns.
                    If Not l_drr_datos("id").GetType().ToString() = "System.DBNull" Then : Me.a_int_id = l_drr_datos("id") : m_int_id = a_int_id : End If
                    ' uid and eid are stored only in private fields with no a_ twin, so they are
                    ' never compared or sent by f_strActualizar.
                    If Not l_drr_datos("uid").GetType().ToString() = "System.DBNull" Then : m_str_uid = l_drr_datos("uid") : End If
                    ' Read only here and in f_strInsertar. Updates never send it.
                    If Not l_drr_datos("eid").GetType().ToString() = "System.DBNull" Then : m_str_eid = l_drr_datos("eid") : End If
                    ' Loading active into both a_ and m_ means an unchanged instance sends no
                    ' @p_active on update.
                    If Not l_drr_datos("active").GetType().ToString() = "System.DBNull" Then : Me.a_bol_active = l_drr_datos("active") : m_bol_active = a_bol_active : End If
                    ' The column name contains a dot, so it must match the result-set column
                    ' exactly.
                    If Not l_drr_datos("catalogo.equipo").GetType().ToString() = "System.DBNull" Then : Me.a_str_catalogo_equipo = l_drr_datos("catalogo.equipo") : m_str_catalogo_equipo = a_str_catalogo_equipo : End If
                    ' Each model column is copied into both fields. Example: a row with
                    ' garantiaMeses 24 sets a_ and m_ to 24, so an immediate f_strActualizar
                    ' leaves @p_garantiaMeses out. Setting a_int_garantiaMeses to 36 afterwards
                    ' makes it sent as 36.
                    If Not l_drr_datos("garantiaMeses").GetType().ToString() = "System.DBNull" Then : Me.a_int_garantiaMeses = l_drr_datos("garantiaMeses") : m_int_garantiaMeses = a_int_garantiaMeses : End If
                    ' A null value keeps 0 in both fields, which still makes the pair equal.
                    If Not l_drr_datos("garantiaHoras").GetType().ToString() = "System.DBNull" Then : Me.a_int_garantiaHoras = l_drr_datos("garantiaHoras") : m_int_garantiaHoras = a_int_garantiaHoras : End If
                    ' The column is read as Boolean. A null keeps False in both fields.
                    If Not l_drr_datos("manejaHorometro").GetType().ToString() = "System.DBNull" Then : Me.a_bol_manejaHorometro = l_drr_datos("manejaHorometro") : m_bol_manejaHorometro = a_bol_manejaHorometro : End If
                    ' Loads the brand id only. The brand name is loaded separately by
                    ' f_str_enlazarAuxiliares.
                    If Not l_drr_datos("id_marca").GetType().ToString() = "System.DBNull" Then : Me.a_int_id_marca = l_drr_datos("id_marca") : m_int_id_marca = a_int_id_marca : End If
                End If


            Catch ex As Exception
                ' Closed here before rethrowing. The IsClosed test in Finally keeps it from being
                ' closed twice.
                If (Not l_drr_datos Is Nothing) AndAlso (Not l_drr_datos.IsClosed) Then : l_drr_datos.Close() : End If
                ' Me.GetType().Name is the runtime type, so a derived class shows its own name in
                ' this prefix.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                ' Also reached after a successful load, which is the path where the reader is
                ' closed normally.
                If (Not l_drr_datos Is Nothing) AndAlso (Not l_drr_datos.IsClosed) Then : l_drr_datos.Close() : End If
            End Try

        End Sub


        '#End Region


        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Returns "" on success or the exception message on failure. Callers must test the
            ' string, because nothing is thrown.
            Dim l_int_status As Integer = 0
            ' Stays "" unless the Catch fills it. That "" is the success value callers test
            ' against.
            Dim l_str_mensaje As String = ""
            ' Filled from m_db, which the next line rebuilds when it is Nothing, as f_strInsertar
            ' does.
            Dim l_cmm_comando As DbCommand
            ' Same rebuild as in f_strInsertar. Without it, an instance restored from
            ' serialization would fail here with m_db Nothing.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' The update procedure has to accept every parameter below as optional, because up to
            ' six of them may be left out on any call.
            l_cmm_comando = m_db.GetSqlStringCommand("upd_cat_catalogo_equipo")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' @p_id comes from the base-class a_int_id. On an instance built with the user-only
            ' constructor it is 0 until f_strInsertar reads back the generated id.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' Each of these six columns is sent only when its a_ value differs from the m_
            ' snapshot taken at load. An omitted parameter leaves the procedure to apply its own
            ' default for that column. The snapshot is set by the loading constructor and is
            ' refreshed after each successful update.
            If Not Me.a_bol_active = m_bol_active Then m_db.AddInParameter(l_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
            ' VB string = treats Nothing and "" as equal. If the snapshot is "" and the caller
            ' sets the field to Nothing, the column is not sent. The comparison is case-sensitive
            ' under the default binary compare, so "abc" to "ABC" is sent.
            If Not Me.a_str_catalogo_equipo = m_str_catalogo_equipo Then m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo", DbType.String, a_str_catalogo_equipo)
            ' Example: loaded 12, set to 24, the parameter is sent as 24. Set back to 12 before
            ' saving, the pair is equal again and nothing is sent.
            If Not Me.a_int_garantiaMeses = m_int_garantiaMeses Then m_db.AddInParameter(l_cmm_comando, "@p_garantiaMeses", DbType.Int32, a_int_garantiaMeses)
            ' The same compare-then-send rule, for hours.
            If Not Me.a_int_garantiaHoras = m_int_garantiaHoras Then m_db.AddInParameter(l_cmm_comando, "@p_garantiaHoras", DbType.Int32, a_int_garantiaHoras)
            ' Sent only when the Boolean flips relative to the snapshot.
            If Not Me.a_bol_manejaHorometro = m_bol_manejaHorometro Then m_db.AddInParameter(l_cmm_comando, "@p_manejaHorometro", DbType.Boolean, a_bol_manejaHorometro)
            ' A brand change is sent as the new id. Whether it refers to a valid brand is checked
            ' only by the database.
            If Not Me.a_int_id_marca = m_int_id_marca Then m_db.AddInParameter(l_cmm_comando, "@p_id_marca", DbType.Int32, a_int_id_marca)
            ' The modifying user is sent on every update, whether or not any column changed.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            'NUEVOS CAMPOS
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
            ' Together with @p_catalogo_codigo just above, these base-class values have no
            ' snapshot here and are sent on every call. The procedure receives their current
            ' values even when nothing in them changed.
            m_db.AddInParameter(l_cmm_comando, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
            ' The price is sent as Double. Any rounding to the column's scale happens in the
            ' database.
            m_db.AddInParameter(l_cmm_comando, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
            ' Sent unconditionally as Int32, like the other base-class values in this block.
            m_db.AddInParameter(l_cmm_comando, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
            ' Sent on every update, whatever its previous value.
            m_db.AddInParameter(l_cmm_comando, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
            ' Family id, always sent.
            m_db.AddInParameter(l_cmm_comando, "@p_id_familia", DbType.Int32, a_int_id_familia)
            ' Always sent, even when the caller never set it and it holds its default.
            m_db.AddInParameter(l_cmm_comando, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
            ' Unit id, always sent.
            m_db.AddInParameter(l_cmm_comando, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
            ' Tax id, always sent.
            m_db.AddInParameter(l_cmm_comando, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
            ' Always sent. A Nothing value here is passed as given; the snapshot rule does not
            ' apply to it.
            m_db.AddInParameter(l_cmm_comando, "@p_descripcion", DbType.String, a_str_descripcion)
            ' The last of the always-sent values. After it the command holds @p_id, the changed
            ' model columns, the modifier and these eleven values.
            m_db.AddInParameter(l_cmm_comando, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
            ' Everything up to here runs outside the Try. Only execution and the snapshot refresh
            ' are turned into a returned message.
            Try
                ' With a transaction, the command joins it and the caller owns commit and
                ' rollback. Without one, it runs on its own connection.
                If p_trn IsNot Nothing Then
                    ' The transactional overload runs on the transaction's own connection, so the
                    ' update sees and joins the caller's uncommitted work.
                    l_int_status = m_db.ExecuteNonQuery(l_cmm_comando, p_trn)
                Else
                    ' Without a transaction, the Database opens and closes a connection for this
                    ' single call.
                    l_int_status = m_db.ExecuteNonQuery(l_cmm_comando)
                End If
                ' The snapshots are refreshed as soon as the command runs, even inside a caller's
                ' transaction. If that transaction is later rolled back, these fields already
                ' count as saved and a repeat call will not resend them.
                m_bol_active = a_bol_active
                ' From here on the model name is sent again only after a further change.
                m_str_catalogo_equipo = a_str_catalogo_equipo
                ' Keeps the months pair equal after a successful save.
                m_int_garantiaMeses = a_int_garantiaMeses
                ' Keeps the hours pair equal after a successful save.
                m_int_garantiaHoras = a_int_garantiaHoras
                ' Keeps the horometro flag pair equal after a successful save.
                m_bol_manejaHorometro = a_bol_manejaHorometro
                ' The last snapshot. Base-class fields other than active have none to refresh.
                m_int_id_marca = a_int_id_marca

            Catch ex As Exception
                ' When execution throws, none of the snapshots above are touched. A later retry
                ' therefore sends the same changed columns again.
                l_str_mensaje = ex.Message
            End Try

            ' The method returns either "" or the bare exception message, with no method prefix,
            ' unlike f_strActivar.
            Return l_str_mensaje
        End Function

        ''' <summary>
        ''' Inserts the model and reads the generated id back into a_int_id. Returns "" on success,
        ''' "No se insertó el registro" when no row comes back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Starts as Nothing so the Finally block can skip closing when ExecuteReader threw.
            Dim l_drr_datos As SqlDataReader = Nothing  'Para recibir los datos de la consulta
            ' Filled from m_db after the rebuild check below.
            Dim l_cmm_comando As DbCommand                   'Objeto comando tipo DbCommand para ejecutar la consulta

            ' Rebuilds the connection when m_db was lost through serialization, since the field is
            ' NonSerialized.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' The insert procedure has to return a result set whose first row carries the new
            ' "id".
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo")   'Obtiene el comando SQL que ejecuta el inserta
            ' Stays "" only when a row with an id was read back.
            Dim l_str_mensaje As String = ""

            ' uid and eid are stored on the instance before execution, so they remain set even
            ' when the insert fails.
            m_str_eid = p_str_eid
            ' Stored before execution, so after a failed insert f_str_getUid already returns the
            ' value passed in.
            m_str_uid = p_str_uid

            ' The command text is a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' Taken from the fields just set, so the values sent and the values stored on the
            ' instance always match.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, m_str_uid)
            ' The eid is sent on insert only. f_strActualizar never sends it.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, m_str_eid)

            ' Every model column is sent on insert, whatever the snapshots hold. @p_active is not
            ' among them, so the new row's active state is left to the procedure.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo", DbType.String, a_str_catalogo_equipo)
            ' Sent even when it is still 0.
            m_db.AddInParameter(l_cmm_comando, "@p_garantiaMeses", DbType.Int32, a_int_garantiaMeses)
            ' Sent even when it is still 0.
            m_db.AddInParameter(l_cmm_comando, "@p_garantiaHoras", DbType.Int32, a_int_garantiaHoras)
            ' Sent even when it is still False.
            m_db.AddInParameter(l_cmm_comando, "@p_manejaHorometro", DbType.Boolean, a_bol_manejaHorometro)
            ' A brand id of 0 is sent as 0. It is not turned into null.
            m_db.AddInParameter(l_cmm_comando, "@p_id_marca", DbType.Int32, a_int_id_marca)

            'NUEVOS CAMPOS
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
            ' These base-class values are sent on insert exactly as on update.
            m_db.AddInParameter(l_cmm_comando, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
            ' Price as Double, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
            ' Int32, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
            ' Boolean, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
            ' Family id, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_id_familia", DbType.Int32, a_int_id_familia)
            ' Sent on insert even when it holds its default.
            m_db.AddInParameter(l_cmm_comando, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
            ' Unit id, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
            ' Tax id, as in f_strActualizar.
            m_db.AddInParameter(l_cmm_comando, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
            ' Description, passed as given.
            m_db.AddInParameter(l_cmm_comando, "@p_descripcion", DbType.String, a_str_descripcion)
            ' The last base-class value. The creator and modifier parameters follow.
            m_db.AddInParameter(l_cmm_comando, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)

            ' The same user is recorded as creator and as modifier.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            ' Both user parameters come from the single field set by the constructor.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' Building the command happens outside the Try. Only execution and reading the id are
            ' turned into a message.
            Try
                ' The same transaction choice as f_strActualizar. With p_trn the reader runs on
                ' the transaction's connection.
                If p_trn IsNot Nothing Then
                    ' Within a transaction the caller's commit or rollback decides whether the new
                    ' row stays. a_int_id is set either way once the row is read.
                    l_drr_datos = m_db.ExecuteReader(l_cmm_comando, p_trn)
                Else
                    ' Opens a connection for this call alone. It is released when the reader
                    ' closes in Finally.
                    l_drr_datos = m_db.ExecuteReader(l_cmm_comando)   'Ejecuta la consulta
                End If


                'LeE EL ID AUTO GENERADO
                If l_drr_datos.Read() Then
                    ' Only a_int_id is set. m_int_id and the other snapshots keep their previous
                    ' values.
                    Me.a_int_id = l_drr_datos("id")
                Else
                    ' Callers that need to tell this case apart compare against this exact Spanish
                    ' literal.
                    l_str_mensaje = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' An error while reading the returned id, such as a null "id" failing conversion
                ' to Integer, also ends up here, after the procedure has already produced its
                ' result set.
                l_str_mensaje = ex.Message
            Finally
                ' Closes the reader on every path, including the case where Read found no row.
                If l_drr_datos IsNot Nothing AndAlso Not l_drr_datos.IsClosed Then l_drr_datos.Close()
            End Try

            ' The caller must test for "". The method never throws once execution has started.
            Return l_str_mensaje
        End Function

        ''' <summary>
        ''' Sends the current a_bol_active as the new state together with the modifying user. It
        ''' returns "" or a message prefixed with the type name, and it never throws.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String


            ' Not read after execution. Success is judged only by the absence of an exception.
            Dim l_int_status As Integer = 0
            ' Stays "" on success.
            Dim l_str_mensaje As String = ""
            ' Built from m_db below.
            Dim l_cmm_comando As DbCommand
            ' Same rebuild of m_db as in the other write methods, so this works on a deserialized
            ' instance.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' The same activation procedure that f_strActivarXID runs.
            l_cmm_comando = m_db.GetSqlStringCommand("act_cat_catalogo_equipo")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Uses the base-class a_int_id. After f_strInsertar this is the generated id, and
            ' after a load it is the loaded one.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' Sent every time, whether or not it differs from m_bol_active, and m_bol_active is
            ' not refreshed afterwards. Example: loaded True, set to False, activated; a later
            ' f_strActualizar still sees False against True and sends @p_active False again.
            m_db.AddInParameter(l_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
            ' The user fixed at construction.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            ' Only execution is inside the Try.
            Try
                If p_trn IsNot Nothing Then
                    ' Joins the caller's transaction. Commit and rollback stay with the caller.
                    l_int_status = m_db.ExecuteNonQuery(l_cmm_comando, p_trn)
                Else
                    ' Runs on its own connection.
                    l_int_status = m_db.ExecuteNonQuery(l_cmm_comando)
                End If

            Catch ex As Exception
                ' Unlike f_strActualizar, the message carries the type name and method prefix.
                l_str_mensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            ' "" means the command ran without an exception.
            Return l_str_mensaje
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers holding only strings. p_trn may be Nothing to
        ''' run without a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                                ByVal p_bol_active As String, _
                                                ByVal p_int_idUsuario As Integer, _
                                                ByVal p_trn As System.Data.Common.DbTransaction) As String
            ' Not read after execution.
            Dim l_int_status As Integer = 0
            ' Stays "" on success.
            Dim l_str_mensaje As String = ""
            ' Built from the local Database below.
            Dim l_cmm_comando As DbCommand
            ' Shared, so it opens its own Database and needs no instance.
            Dim l_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' The same procedure as f_strActivar, with the same three parameters.
            l_cmm_comando = l_bd.GetSqlStringCommand("act_cat_catalogo_equipo")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
            ' returned as a message.
            l_bd.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" deactivates. Any other value, including "" or "false",
            ' activates.
            l_bd.AddInParameter(l_cmm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            ' The modifier comes from the argument here, not from an instance field.
            l_bd.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            ' Only execution is inside the Try. The conversions above throw to the caller.
            Try

                ' Passing Nothing as p_trn runs the command on its own connection.
                If p_trn IsNot Nothing Then
                    ' Joins the caller's transaction.
                    l_int_status = l_bd.ExecuteNonQuery(l_cmm_comando, p_trn)
                Else
                    ' Runs without a transaction.
                    l_int_status = l_bd.ExecuteNonQuery(l_cmm_comando)
                End If
            Catch ex As Exception
                ' The message starts with " - " and carries no type name, because a Shared method
                ' has no instance to ask.
                l_str_mensaje = " - f_strActivarXID : " + ex.Message
            End Try
            ' "" means no exception was raised.
            Return l_str_mensaje
        End Function

        ''' <summary>
        ''' Filtered listing. Empty filter, order or field strings are omitted so the procedure's
        ''' defaults apply.
        ''' </summary>
        Public Shared Function f_dttcat_catalogo_equipos(ByVal p_str_filtro As String, _
                                                         ByVal p_str_orden As String, _
                                                         ByVal p_str_campos As String, _
                                                         ByVal p_str_eid As String) As DataTable

            ' Replaced by the DataSet that ExecuteDataSet returns.
            Dim l_dts_datos As New DataSet 'Objeto DataSet que retornará los datos
            ' Assigned in one of the two branches below.
            Dim l_cmd As DbCommand
            ' Shared listing with its own Database. It needs no instance.
            Dim l_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' The plain procedure receives only the optional filter, order and field parameters.
            If p_str_eid = "" Then
                l_cmd = l_bd.GetSqlStringCommand("sel_cat_catalogo_equipos")
            Else
                ' The "_m" variant also receives @p_eid.
                l_cmd = l_bd.GetSqlStringCommand("sel_cat_catalogo_equipos_m")
                ' Added before the optional parameters. Procedure parameters bind by name, so the
                ' order does not matter.
                l_bd.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Set after both branches.
            l_cmd.CommandType = CommandType.StoredProcedure


            ' The filter, order and field strings are passed as values. How the procedure uses
            ' them is decided in the database.
            If Not p_str_filtro = "" Then l_bd.AddInParameter(l_cmd, "@p_filtro", DbType.String, p_str_filtro)
            ' An empty order string leaves the parameter out entirely, so the procedure's default
            ' ordering applies.
            If Not p_str_orden = "" Then l_bd.AddInParameter(l_cmd, "@p_orden", DbType.String, p_str_orden)
            ' An empty field list leaves the parameter out, so the procedure's default columns
            ' apply.
            If Not p_str_campos = "" Then l_bd.AddInParameter(l_cmd, "@p_campos", DbType.String, p_str_campos)

            ' Execution, renaming and returning are all inside the Try.
            Try  'Ejecuta la consulta
                ' Each result set becomes one table. Only the first is used below.
                l_dts_datos = l_bd.ExecuteDataSet(l_cmd)    'Agregar alias a las diferentes tablas que 
                ' Consumers get this table under the name "cat_catalogo.equipo" (with a dot),
                ' unlike the underscore name used by the other listings.
                l_dts_datos.Tables(0).TableName = "cat_catalogo.equipo"

                ' Only the first result set is returned. If the procedure returns none, Tables(0)
                ' throws and the error is rethrown with this method's prefix.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix text is fixed here and differs from the method's declared name.
                ' Search logs by this text.
                Throw New Exception("f_dttcat_catalogo.equipos : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Plain list of models, with the table named "cat_catalogo_equipo".
        ''' </summary>
        Public Shared Function f_dttListacat_catalogo_equipos(ByVal p_str_eid As String) As DataTable

            ' Replaced by the DataSet that ExecuteDataSet returns.
            Dim l_dts_datos As New DataSet 'Objeto DataSet que retornará los datos
            ' Assigned in one of the two branches below.
            Dim l_cmd As DbCommand
            ' Shared listing with its own Database.
            Dim l_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' Unlike f_dttcat_catalogo_equipos, no filter, order or field parameters are sent in
            ' either branch.
            If p_str_eid = "" Then
                ' The plain list procedure takes no parameters.
                l_cmd = l_bd.GetSqlStringCommand("lis_cat_catalogo_equipos")
            Else
                ' The "_m" list variant takes only @p_eid.
                l_cmd = l_bd.GetSqlStringCommand("lis_cat_catalogo_equipos_m")
                ' The only parameter this method ever sends.
                l_bd.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmd.CommandType = CommandType.StoredProcedure
            ' Naming and returning are inside the Try, so an empty result set list is reported
            ' with the prefix below.
            Try  'Ejecuta la consulta
                ' Only the first result set is used.
                l_dts_datos = l_bd.ExecuteDataSet(l_cmd)    'Agregar alias a las diferentes tablas que 
                ' This name uses an underscore, while f_dttcat_catalogo_equipos names its table
                ' with a dot. Consumers looking tables up by name depend on which method filled
                ' them.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the table itself, which still belongs to the DataSet created in this
                ' call.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The message starts with " - " and a fixed text.
                Throw New Exception(" - f_dttListacat_catalogo.equipos : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Llena los datos de la tabla Auxiliar
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub f_str_enlazarAuxiliares()
            ' Loads display-only auxiliary data (the brand name) for the current a_int_id.
            Dim l_dts_datos As New DataSet
            ' Built from m_db, which this method uses without rebuilding it. On an instance
            ' restored from serialization m_db is Nothing, and the call fails before reaching the
            ' Try.
            Dim l_cmm_comando As DbCommand
            ' The aux procedure is keyed by the model id only.
            l_cmm_comando = m_db.GetSqlStringCommand("reg_cat_catalogo_equipo_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Uses a_int_id, so this must follow a load or an insert. On a fresh instance it asks
            ' for id 0.
            m_db.AddInParameter(l_cmm_comando, "@p_id", System.Data.DbType.Int32, Me.a_int_id)
            ' Only execution and assignment are wrapped. An error there is rethrown with the type
            ' name.
            Try
                ' Runs outside any transaction, so a model inserted in an uncommitted caller
                ' transaction may not be found.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Assigns only when there is exactly one table with exactly one row. Otherwise
                ' a_str_marca_aux keeps its previous value without error. A null "marca" would
                ' fail the string conversion and be rethrown.
                If l_dts_datos.Tables.Count = 1 AndAlso l_dts_datos.Tables(0).Rows.Count = 1 Then
                    ' The implicit conversion turns a non-string "marca" into its text form.
                    Me.a_str_marca_aux = l_dts_datos.Tables(0).Rows(0).Item("marca")

                End If
            Catch ex As Exception
                ' The rethrown exception keeps only the message text.
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        'reemplazo_catalogo.equipos
        Public Function f_dtt_reemplazo_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db, which detail listings use without rebuilding it. A deserialized
            ' instance has m_db Nothing, and the call fails before reaching the Try.
            Dim l_cmm_comando As DbCommand
            ' Same eid rule as every other listing: "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The procedure name has to match the database exactly, dot included.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo.equiposXcatalogo_equipo")
            Else
                ' The "_m" variant additionally takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo.equiposXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is always the instance's own a_int_id. There is no argument to list for
            ' another model.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution, naming and returning are wrapped. A missing result set surfaces as a
            ' rethrown message.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Every detail listing renames its first table to "cat_catalogo_equipo", whatever
                ' the content.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the table still attached to the DataSet created in this call.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttreemplazo_catalogo.equipo : " + ex.Message)
            End Try
        End Function

        'sistema_catalogo.equipos
        Public Function f_dtt_sistema_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db. The same deserialization precondition as the other detail listings
            ' applies.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The name, dot included, must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_sistema_catalogo.equiposXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid as well.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_sistema_catalogo.equiposXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only Tables(0) is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' The same fixed table name as every other detail listing, so two results cannot
                ' be told apart by name when placed in one DataSet.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttsistema_catalogo.equipo : " + ex.Message)
            End Try
        End Function


        'catalogo.equipo_atributos
        Public Function f_dtt_catalogo_equipo_atributos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The name must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_atributosXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_atributosXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.equipo_atributo : " + ex.Message)
            End Try
        End Function


        'catalogo.equipo_pruebaCheckList
        Public Function f_dtt_catalogo_equipo_pruebaCheckListes(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The name must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_pruebaCheckListesXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_pruebaCheckListesXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.equipo_pruebaCheckList : " + ex.Message)
            End Try
        End Function


        'usuarioxcatalogo equipos
        Public Function f_dtt_usuario_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' The procedures here carry a seg_ prefix instead of cat_, but the eid rule is the
            ' same.
            If p_str_eid = "" Then
                ' The name must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo.equiposXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo.equiposXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name, even though the rows come from a seg_
                ' procedure.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttusuario_catalogo.equipo : " + ex.Message)
            End Try
        End Function

        'cat_tarifas
        Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The name must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dtttarifa : " + ex.Message)
            End Try
        End Function


        'cat_version.equipos
        Public Function f_dtt_versionEquipos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' The name must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_versionEquiposXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_versionEquiposXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttversionEquipo : " + ex.Message)
            End Try
        End Function


        'catalogo.equipo_catalogo.tempario
        Public Function f_dtt_catalogo_equipo_catalogo_temparios(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' "" picks the plain procedure.
            If p_str_eid = "" Then
                ' This name contains two dots and must match the database exactly.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_catalogo.tempariosXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_catalogo.tempariosXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If


            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.equipo_catalogo.tempario : " + ex.Message)
            End Try
        End Function

        'equipos 
        Public Function f_dtt_equipos(ByVal p_str_eid As String) As DataTable
            ' Replaced by the DataSet returned below.
            Dim l_dts_datos As New DataSet
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand
            ' These procedures carry an equ_ prefix, the same family that f_str_CMM calls with its
            ' built name.
            If p_str_eid = "" Then
                ' The plain procedure takes only @p_id_catalogo_equipo.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_equ_equiposXcatalogo_equipo")
            Else
                ' The "_m" variant takes @p_eid.
                l_cmm_comando = m_db.GetSqlStringCommand("sel_equ_equiposXcatalogo_equipo_m")
                ' Sent only in the "_m" branch.
                m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' The model is taken from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id)
            ' Execution and naming are wrapped.
            Try
                ' Only the first result set is used.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Renamed to the shared detail-table name.
                l_dts_datos.Tables(0).TableName = "cat_catalogo_equipo"

                ' Returns the first table.
                Return l_dts_datos.Tables(0)

            Catch ex As Exception
                ' The prefix names the runtime type and a fixed text.
                Throw New Exception(Me.GetType().Name + " - f_dttequipo : " + ex.Message)
            End Try
        End Function


        '**********************************************************
        '** GRP_DTL
        '**********************************************************
        'catalogo.equipo_atributo
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_atributo(ByVal p_int_id As Integer, _
                                                                          ByVal p_str_uid As String, _
                                                                          ByVal p_str_eid As String, _
                                                                          ByVal p_int_id_usuario_modifico As Integer, _
                                                                          ByVal p_int_id_usuario_creo As Integer, _
                                                                          ByVal p_str_fechaCreacion As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo As String, _
                                                                          ByVal p_dbl_valorMinimo As Double, _
                                                                          ByVal p_dbl_ValorMaximo As Double, _
                                                                          ByVal p_bol_bloquearCierreOT As Boolean, _
                                                                          ByVal p_int_id_atributo As Integer, _
                                                                          ByVal p_int_id_catalogo_equipo As Integer) As String
            ' Despite its name, this runs the same ins_ procedure as
            ' f_strInsertar_cat_catalogo_equipo_atributo. Whether a row is inserted or updated is
            ' decided in the database.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message. Both leave as a plain
            ' string.
            Dim l_str_mensaje As String = ""
            ' Built from m_db, which these detail writes use without rebuilding it. They need an
            ' instance that still holds its Database.
            Dim l_cmm_comando As DbCommand

            ' Uses only the arguments passed, not this instance's fields or a_int_id.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller. Whether a given value means a new or an existing
            ' row is decided by the procedure.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' uid and eid are the caller's values for the detail row, not this instance's
            ' m_str_uid and m_str_eid.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' Sent as given, even when empty.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument, not from m_int_id_usuario_modifico.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator is sent separately, so an update can carry the original creator.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The creation date is sent as a string, so its format must be one the procedure can
            ' convert.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' Text value of the attribute link, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo", DbType.String, p_str_catalogo_equipo_atributo)
            ' The minimum and maximum are sent as Double without any check that the minimum is the
            ' smaller. Any such rule belongs to the procedure.
            m_db.AddInParameter(l_cmm_comando, "@p_valorMinimo", DbType.Double, p_dbl_valorMinimo)
            ' The parameter name starts with a capital V. It must match the procedure's
            ' declaration.
            m_db.AddInParameter(l_cmm_comando, "@p_ValorMaximo", DbType.Double, p_dbl_ValorMaximo)
            ' Flag sent as Boolean.
            m_db.AddInParameter(l_cmm_comando, "@p_bloquearCierreOT", DbType.Boolean, p_bol_bloquearCierreOT)
            ' The attribute id, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
            ' The parent model comes from the caller and may differ from this instance's a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

            ' Only execution and reading the result are wrapped. Building the command can throw to
            ' the caller.
            Try
                ' Runs outside any transaction. This family of methods takes no transaction
                ' argument.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' The result is the "v_count" value from the first row of the last result set,
                ' which allows the procedure to return earlier result sets first. Success and
                ' failure both come back as strings. If the last table has no row or the value is
                ' null, the exception message is returned instead.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only when a "v_count" value was read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Covers a failed execution, an empty last table and a null "v_count" alike. The
                ' text alone shows which.
                l_str_mensaje = ex.Message
            End Try
            ' Example: a last result set with v_count 1 returns the string "1" through implicit
            ' conversion.
            Return l_str_mensaje
        End Function

        'catalogo.equipo_atributo
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_atributo(ByVal p_int_id As Integer, _
                                                                        ByVal p_str_uid As String, _
                                                                          ByVal p_str_eid As String, _
                                                                          ByVal p_int_id_usuario_modifico As Integer, _
                                                                          ByVal p_int_id_usuario_creo As Integer, _
                                                                          ByVal p_str_fechaCreacion As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo As String, _
                                                                          ByVal p_dbl_valorMinimo As Double, _
                                                                          ByVal p_dbl_ValorMaximo As Double, _
                                                                          ByVal p_bol_bloquearCierreOT As Boolean, _
                                                                          ByVal p_int_id_atributo As Integer, _
                                                                          ByVal p_int_id_catalogo_equipo As Integer) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same ins_ procedure as the Actualizar form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' The caller's uid, not this instance's.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The caller's eid, not this instance's.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The date is text, so its format must be one the procedure converts.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' The attribute link text, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo", DbType.String, p_str_catalogo_equipo_atributo)
            ' Minimum as Double, not checked here.
            m_db.AddInParameter(l_cmm_comando, "@p_valorMinimo", DbType.Double, p_dbl_valorMinimo)
            ' Maximum as Double. The parameter name has a capital V.
            m_db.AddInParameter(l_cmm_comando, "@p_ValorMaximo", DbType.Double, p_dbl_ValorMaximo)
            ' Flag as Boolean.
            m_db.AddInParameter(l_cmm_comando, "@p_bloquearCierreOT", DbType.Boolean, p_bol_bloquearCierreOT)
            ' Attribute id as given.
            m_db.AddInParameter(l_cmm_comando, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
            ' The parent model comes from the caller, not from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table. An empty last table throws
                ' and is returned as a message.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_atributo
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_atributo_aux(ByVal p_str_uid As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_atributo_atributo As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_atributo_atributo_codigo As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo As String) As String
            ' Despite its name, this runs the same procedure as the Insertar _aux variant. The
            ' attribute and model are passed as text values rather than ids.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The text-based procedure is shared with the Insertar _aux form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' No eid or user ids are sent in this form, only uid and the three text values.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The attribute is identified by text, not by id.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_atributo_atributo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo)
            ' The attribute code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_atributo_atributo_codigo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo_codigo)
            ' The model is identified by text, not by id.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_atributo
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_atributo_aux(ByVal p_str_uid As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_atributo_atributo As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_atributo_atributo_codigo As String, _
                                                                          ByVal p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo As String) As String
            ' Same procedure and parameters as the Actualizar _aux variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar _aux form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_atributo_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid and the text values are sent.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The attribute, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_atributo_atributo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo)
            ' The attribute code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_atributo_atributo_codigo", DbType.String, p_str_catalogo_equipo_atributo_atributo_atributo_codigo)
            ' The model, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_atributo_catalogo_equipo_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_aux
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_aux(ByVal p_str_uid As String, _
                                                                         ByVal p_str_catalogo_equipo As String, _
                                                                         ByVal p_str_catalogo_equipo_marca_marca As String, _
                                                                         ByVal p_str_catalogo_equipo_marca_marca_codigo As String) As String
            ' Despite its name, this runs the same procedure as
            ' f_strInsertar_cat_catalogo_equipo_aux. The model and brand are passed as text
            ' values.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' Shared with f_strInsertar_cat_catalogo_equipo_aux.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid is sent as an identifier. There is no row id or eid.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The model name as text, separate from a_str_catalogo_equipo on this instance.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo", DbType.String, p_str_catalogo_equipo)
            ' The brand, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_marca_marca", DbType.String, p_str_catalogo_equipo_marca_marca)
            ' The brand code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_marca_marca_codigo", DbType.String, p_str_catalogo_equipo_marca_marca_codigo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_aux
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_aux(ByVal p_str_uid As String, _
                                                                       ByVal p_str_catalogo_equipo As String, _
                                                                       ByVal p_str_catalogo_equipo_marca_marca As String, _
                                                                       ByVal p_str_catalogo_equipo_marca_marca_codigo As String) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid is sent as an identifier.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The model name as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo", DbType.String, p_str_catalogo_equipo)
            ' The brand, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_marca_marca", DbType.String, p_str_catalogo_equipo_marca_marca)
            ' The brand code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_marca_marca_codigo", DbType.String, p_str_catalogo_equipo_marca_marca_codigo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_catalogo.tempario
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_catalogo_tempario(ByVal p_int_id As Integer, _
                                                                             ByVal p_str_uid As String, _
                                                                             ByVal p_str_eid As String, _
                                                                             ByVal p_int_id_usuario_modifico As Integer, _
                                                                             ByVal p_int_id_usuario_creo As Integer, _
                                                                             ByVal p_str_fechaCreacion As String, _
                                                                             ByVal p_str_catalogo_equipo_catalogo_tempario As String, _
                                                                             ByVal p_int_id_catalogo_equipo As Integer, _
                                                                             ByVal p_int_id_catalogo_tempario As Integer) As String
            ' Despite its name, this runs the same ins_ procedure as the Insertar variant for
            ' model labour times. It returns "v_count" or the exception message.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' Shared with the Insertar form for labour times.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller. The procedure decides between insert and update.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' The caller's uid for the link row.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The caller's eid for the link row.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The date is text, so its format must be one the procedure converts.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' The link text, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario)
            ' The parent model comes from the caller, not from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)
            ' The labour-time id, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_tempario", DbType.Int32, p_int_id_catalogo_tempario)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function

        'catalogo.equipo_catalogo.tempario
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_catalogo_tempario(ByVal p_int_id As Integer, _
                                                                             ByVal p_str_uid As String, _
                                                                             ByVal p_str_eid As String, _
                                                                             ByVal p_int_id_usuario_modifico As Integer, _
                                                                             ByVal p_int_id_usuario_creo As Integer, _
                                                                             ByVal p_str_fechaCreacion As String, _
                                                                             ByVal p_str_catalogo_equipo_catalogo_tempario As String, _
                                                                             ByVal p_int_id_catalogo_equipo As Integer, _
                                                                             ByVal p_int_id_catalogo_tempario As Integer) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' The caller's uid.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The caller's eid.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The date is sent as text.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' The link text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario)
            ' The parent model comes from the caller.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)
            ' The labour-time id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_tempario", DbType.Int32, p_int_id_catalogo_tempario)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_catalogo.tempario
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_catalogo_tempario_aux(ByVal p_str_uid As String, _
                                                                              ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo As String, _
                                                                              ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario As String) As String
            ' Text-based form that links a model and a labour time by their text values. It shares
            ' its procedure with the Insertar variant.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The text-based labour-time procedure.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid and two text values are sent. There are no ids.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The model, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo)
            ' The labour time, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_catalogo.tempario
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_catalogo_tempario_aux(ByVal p_str_uid As String, _
                                                                              ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo As String, _
                                                                              ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario As String) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar _aux form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid and the two text values are sent.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The model, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo)
            ' The labour time, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_pruebaCheckList
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_pruebaCheckList(ByVal p_int_id As Integer, _
                                                                          ByVal p_str_uid As String, _
                                                                          ByVal p_str_eid As String, _
                                                                          ByVal p_int_id_usuario_modifico As Integer, _
                                                                          ByVal p_int_id_usuario_creo As Integer, _
                                                                          ByVal p_str_fechaCreacion As String, _
                                                                          ByVal p_str_catalogo_equipo_pruebaCheckList As String, _
                                                                          ByVal p_int_id_pruebaCheckList As Integer, _
                                                                          ByVal p_int_id_catalogo_equipo As Integer) As String
            ' Despite its name, this runs the same ins_ procedure as the Insertar variant for
            ' model checklists. It returns "v_count" or the exception message.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' Shared with the Insertar checklist form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_pruebaCheckList")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller. The procedure decides between insert and update.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' The caller's uid for the checklist link.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The caller's eid for the checklist link.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The date is sent as text.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' The link text, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList)
            ' The checklist id, sent as given.
            m_db.AddInParameter(l_cmm_comando, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)
            ' The parent model comes from the caller, not from a_int_id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function

        'catalogo.equipo_pruebaCheckList
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_pruebaCheckList(ByVal p_int_id As Integer, _
                                                                          ByVal p_str_uid As String, _
                                                                          ByVal p_str_eid As String, _
                                                                          ByVal p_int_id_usuario_modifico As Integer, _
                                                                          ByVal p_int_id_usuario_creo As Integer, _
                                                                          ByVal p_str_fechaCreacion As String, _
                                                                          ByVal p_str_catalogo_equipo_pruebaCheckList As String, _
                                                                          ByVal p_int_id_pruebaCheckList As Integer, _
                                                                          ByVal p_int_id_catalogo_equipo As Integer) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_pruebaCheckList")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The row id comes from the caller.
            m_db.AddInParameter(l_cmm_comando, "@p_id", DbType.Int32, p_int_id)
            ' The caller's uid.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The caller's eid.
            m_db.AddInParameter(l_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            ' The modifier comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            ' The creator comes from the argument.
            m_db.AddInParameter(l_cmm_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The date is sent as text.
            m_db.AddInParameter(l_cmm_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            ' The link text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList)
            ' The checklist id.
            m_db.AddInParameter(l_cmm_comando, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)
            ' The parent model comes from the caller.
            m_db.AddInParameter(l_cmm_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function


        'catalogo.equipo_pruebaCheckList
        Public Overloads Function f_strActualizar_cat_catalogo_equipo_pruebaCheckList_aux(ByVal p_str_uid As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo As String) As String
            ' Text-based checklist link. It shares its procedure with the Insertar variant below.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The text-based checklist procedure.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_pruebaCheckList_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid and three text values are sent.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The checklist, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList)
            ' The checklist code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
            ' The model, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text.
            Return l_str_mensaje
        End Function

        'catalogo.equipo_pruebaCheckList
        Public Overloads Function f_strInsertar_cat_catalogo_equipo_pruebaCheckList_aux(ByVal p_str_uid As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String, _
                                                                         ByVal p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo As String) As String
            ' Same procedure and parameters as the Actualizar variant above.
            Dim l_dts_datos As New DataSet
            ' Holds either the "v_count" text or an exception message.
            Dim l_str_mensaje As String = ""
            ' Built from m_db without a rebuild check.
            Dim l_cmm_comando As DbCommand

            ' The same procedure as the Actualizar _aux form.
            l_cmm_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_pruebaCheckList_aux")
            ' Runs the text as a procedure name.
            l_cmm_comando.CommandType = CommandType.StoredProcedure

            ' Only uid and three text values are sent.
            m_db.AddInParameter(l_cmm_comando, "@p_uid", DbType.String, p_str_uid)
            ' The checklist, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList)
            ' The checklist code, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
            ' The model, as text.
            m_db.AddInParameter(l_cmm_comando, "@p_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_pruebaCheckList_catalogo_equipo_catalogo_equipo)

            ' Only execution and reading are wrapped.
            Try
                ' Runs outside any transaction.
                l_dts_datos = m_db.ExecuteDataSet(l_cmm_comando)
                ' Reads "v_count" from the first row of the last table.
                l_str_mensaje = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                ' Reached only after a successful read.
                l_dts_datos.Dispose()
            Catch ex As Exception
                ' Any failure becomes the returned text.
                l_str_mensaje = ex.Message
            End Try
            ' Returns the "v_count" text or the error text, so callers must know which values the
            ' procedure uses for success.
            Return l_str_mensaje
        End Function

        '**********************************************************
        '** FIN GRP_DTL
        '**********************************************************


    End Class
End Namespace
