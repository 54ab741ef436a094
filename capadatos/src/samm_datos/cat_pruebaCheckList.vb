' Reads and writes check-list test catalog records and their related tables through stored
' procedures, using the Enterprise Library Database abstraction. Shared functions create a fresh
' Database from conexion on every call, bind input parameters, and return either the first cell of
' the first result table, the whole first table, or an error string. An instance loads one record
' by id into paired public a_ fields and private m_ fields; the m_ copies act as a snapshot, so
' f_strActualizar sends only the columns that differ. f_strInsertar stores the new id in a_int_id,
' which then keys activation and the related-table queries. Read methods rethrow a new Exception
' carrying only the original message with a method prefix, while write methods return that
' message, with an empty string meaning success.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' Marked serializable so instances can be stored or passed by value; every field travels except
''' m_db, which is excluded further down.
''' </summary>
<Serializable> _
Public Class cat_pruebaCheckList

    ''' <summary>
    ''' Runs mob_plantillasListaChequeo for a user and eid and returns the first column of the first
    ''' row of the first result table as a String, or String.Empty when that table has no rows.
    ''' </summary>
    Public Shared Function f_str_itemsListasChequeo(ByVal p_int_idUsuario As Integer, p_str_eid As String) As String
        Dim db As Database
        Dim cmd As DbCommand
        ' A new conexion and Database are built on each call, so nothing is shared between calls
        ' of the shared functions.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillasListaChequeo")
        ' Switching to StoredProcedure makes the command text a procedure name rather than SQL to
        ' execute.
        cmd.CommandType = CommandType.StoredProcedure
        ' The Integer argument is bound as Int64, a widening, so every Integer value fits.
        db.AddInParameter(cmd, "@p_idUsuario", DbType.Int64, p_int_idUsuario)
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            ' Indexing Tables(0) assumes the procedure returns at least one result set; with none,
            ' the lookup throws and lands in the Catch below.
            If o_dataset.Tables(0).Rows.Count > 0 Then
                Return o_dataset.Tables(0).Rows(0)(0)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            ' Only the message is kept: the new Exception has no InnerException, so the original
            ' stack trace and exception type are not passed to the caller.
            Throw New Exception("f_dtt_itemsListasChequeo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same single-cell lookup as f_str_itemsListasChequeo, narrowed by an equipment id, and it
    ''' also returns String.Empty when the first cell holds a database null.
    ''' </summary>
    Public Shared Function f_str_itemsListaChequeoXEquipo(ByVal p_int_idEquipo As Integer, p_int_idUsuario As Integer, p_str_eid As String) As String
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillasListaChequeoXEquipo")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_idEquipo", DbType.Int64, p_int_idEquipo)
        db.AddInParameter(cmd, "@p_idUsuario", DbType.Int64, p_int_idUsuario)
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            ' AndAlso short-circuits, so Rows(0) is read only when a row exists; comparing the
            ' runtime type name with "System.DBNull" is how this class detects a null column
            ' throughout.
            If (o_dataset.Tables(0).Rows.Count > 0) AndAlso (o_dataset.Tables(0).Rows(0)(0).GetType().ToString <> "System.DBNull") Then
                Return o_dataset.Tables(0).Rows(0)(0)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw New Exception("f_str_itemsListaChequeoXEquipo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the whole first result table of mob_plantillaListaChequeo for a work-order id; an
    ''' empty table is returned as is, not turned into Nothing.
    ''' </summary>
    Public Shared Function f_dtt_itemsListaALlenar(ByVal p_int_idOT As Integer) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillaListaChequeo")
        cmd.CommandType = CommandType.StoredProcedure
        ' The integer is bound with DbType.String, so the procedure receives its text form, for
        ' example 42 sent as "42".
        db.AddInParameter(cmd, "@p_id_OT", DbType.String, p_int_idOT)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            ' The returned DataTable still belongs to the local DataSet; callers get that table,
            ' not a copy.
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_itemsListaALlenar: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same table-returning pattern, keyed by a branch id through
    ''' mob_plantillaListaChequeo_sucursal; the id is again bound as a string parameter.
    ''' </summary>
    Public Shared Function f_dtt_itemsListaAllenar_sucursal(ByVal p_int_idSucursal As Integer) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillaListaChequeo_sucursal")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_idSucursal", DbType.String, p_int_idSucursal)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_itemsListaAllenar_sucursal: " & ex.Message)
        End Try

    End Function

    Public Shared Function f_dtt_itemsListaAllenar_ot(ByVal p_int_idOT As Integer) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillaListaChequeo_ot")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_idot", DbType.String, p_int_idOT)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_itemsListaAllenar_ot: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of a single check-list template selected by its id through
    ''' sel_plantillaListaChequeo_planilla.
    ''' </summary>
    Public Shared Function f_dtt_itemsListaAllenar_plantilla(ByVal p_int_idchecklist As Integer) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("sel_plantillaListaChequeo_planilla")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_idCheckList", DbType.String, p_int_idchecklist)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_itemsListaAllenar_plantilla: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Asks sp_duplicarCheckList to copy the template with the given id under a new name and code,
    ''' and returns whatever first table that procedure produces.
    ''' </summary>
    Public Shared Function f_dtt_duplicar_plantilla(ByVal p_int_idchecklist As Integer, p_str_nombreCheckList As String, p_str_codigo As String) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("sp_duplicarCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        ' The template id is bound as a string; name and code are passed unchanged, so empty or
        ' duplicate values are for the procedure to accept or reject.
        db.AddInParameter(cmd, "@p_idCheckList", DbType.String, p_int_idchecklist)
        db.AddInParameter(cmd, "@p_nombreCheckList", DbType.String, p_str_nombreCheckList)
        db.AddInParameter(cmd, "@p_codigo", DbType.String, p_str_codigo)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_duplicar_plantilla: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same single-cell, empty-on-no-rows lookup as f_str_itemsListasChequeo, through
    ''' mob_plantillaListaInicio.
    ''' </summary>
    Public Shared Function f_str_itemsListaInicio(ByVal p_int_idUsuario As Integer, p_str_eid As String) As String
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        cmd = db.GetSqlStringCommand("mob_plantillaListaInicio")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_idUsuario", DbType.Int64, p_int_idUsuario)
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            If o_dataset.Tables(0).Rows.Count > 0 Then
                Return o_dataset.Tables(0).Rows(0)(0)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw New Exception("f_str_itemsListaInicio: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' uid is set only by the loading constructor or by f_strInsertar; otherwise it stays the empty
    ''' string.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    ''' <summary>
    ''' eid follows the same rule as uid: filled by the loading constructor or by f_strInsertar.
    ''' </summary>
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' Returns the user id given to the constructor, which every write sends as creator or
    ''' modifier.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Public a_ fields hold the values a caller edits; the write methods read them, and
    ''' f_strInsertar writes the new id back into a_int_id.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_pruebaCheckList As String = ""
    Public a_str_pruebaCheckList_codigo As String = ""
    Public a_bol_activo As Boolean = True
    ''' <summary>
    ''' Private m_ fields hold the values as last loaded by the constructor; f_strActualizar
    ''' compares each a_ field with its m_ twin to decide which parameters to send. Neither insert
    ''' nor update refreshes them.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_pruebaCheckList As String = ""
    Private m_str_pruebaCheckList_codigo As String = ""
    Private m_bol_activo As Boolean = True
    ''' <summary>
    ''' Stays empty until a load or insert, and is read back only through f_str_getUid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' NonSerialized leaves m_db as Nothing after deserialization; only f_strActualizar,
    ''' f_strInsertar and f_strActivar rebuild it, so the query and auxiliary methods need an
    ''' instance that has gone through a constructor or one of those three calls.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    ''' <summary>
    ''' Builds an empty instance for a new record: no database read, all a_ and m_ fields keep their
    ''' defaults, so a_int_id is 0 until f_strInsertar sets it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads one record by id through reg_cat_pruebaCheckList; if no row comes back, the object
    ''' keeps every default, including a_int_id 0, without raising an error.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Declared as SqlDataReader, so the reader returned by ExecuteReader is converted to that
        ' type when assigned.
        Dim o_data_reader As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' The id is bound here as Int32, unlike the Int64 user ids in the shared lookups.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            o_data_reader = m_db.ExecuteReader(cmd)
            ' Read is called once, so only the first row is used even if the procedure returns
            ' more.
            If o_data_reader.Read Then

                ' Each column is copied only when not null, leaving the default otherwise; the a_
                ' and m_ pair receive the same value, so right after loading an update sends no
                ' optional columns.
                If (o_data_reader("id").GetType().ToString <> "System.DBNull") Then
                    a_int_id = CType(o_data_reader("id"), Integer)
                    m_int_id = a_int_id
                End If
                ' uid and eid have no public a_ twin; they are read back only through their getter
                ' functions.
                If (o_data_reader("uid").GetType().ToString <> "System.DBNull") Then
                    m_str_uid = CType(o_data_reader("uid"), String)
                End If

                If (o_data_reader("eid").GetType().ToString <> "System.DBNull") Then
                    m_str_eid = CType(o_data_reader("eid"), String)
                End If


                ' Both active and activo are loaded as separate Boolean columns, each with its own
                ' a_ and m_ pair.
                If (o_data_reader("active").GetType().ToString <> "System.DBNull") Then
                    a_bol_active = CType(o_data_reader("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If (o_data_reader("pruebaCheckList").GetType().ToString <> "System.DBNull") Then
                    a_str_pruebaCheckList = CType(o_data_reader("pruebaCheckList"), String)
                    m_str_pruebaCheckList = a_str_pruebaCheckList
                End If
                If (o_data_reader("pruebaCheckList_codigo").GetType().ToString <> "System.DBNull") Then
                    a_str_pruebaCheckList_codigo = CType(o_data_reader("pruebaCheckList_codigo"), String)
                    m_str_pruebaCheckList_codigo = a_str_pruebaCheckList_codigo
                End If
                If (o_data_reader("activo").GetType().ToString <> "System.DBNull") Then
                    a_bol_activo = CType(o_data_reader("activo"), Boolean)
                    m_bol_activo = a_bol_activo
                End If


            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing; the Finally block runs as well, and the
            ' IsClosed test keeps that second close from acting on an already closed reader.
            If Not o_data_reader Is Nothing Then
                If Not o_data_reader.IsClosed Then
                    o_data_reader.Close()
                End If
            End If
            ' The rethrown message starts with the runtime type name, for example
            ' "cat_pruebaCheckList- New   : " followed by the original message.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            ' Closing in Finally also covers the success path, so the reader never outlives the
            ' constructor.
            If Not o_data_reader Is Nothing Then
                If Not o_data_reader.IsClosed Then
                    o_data_reader.Close()
                End If
            End If

        End Try
    End Sub


    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the connection lazily, which is what lets a deserialized instance still update.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_cat_pruebaCheckList")
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        cmd.CommandType = CommandType.StoredProcedure
        ' The id is always sent; on an instance never loaded or inserted it is 0, and the
        ' procedure receives 0.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' Unchanged columns are left out of the parameter list entirely, so the procedure must
        ' give those parameters defaults.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_pruebaCheckList <> m_str_pruebaCheckList Then
            m_db.AddInParameter(cmd, "@p_pruebaCheckList", DbType.String, a_str_pruebaCheckList)
        End If
        If a_str_pruebaCheckList_codigo <> m_str_pruebaCheckList_codigo Then
            m_db.AddInParameter(cmd, "@p_pruebaCheckList_codigo", DbType.String, a_str_pruebaCheckList_codigo)
        End If
        If Not a_bol_activo = m_bol_activo Then
            m_db.AddInParameter(cmd, "@p_activo", DbType.Boolean, a_bol_activo)
        End If

        ' The modifier is always sent, whether or not any field changed.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection, so commit or
            ' rollback is up to the caller.
            If Not p_trn Is Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                ' The row count from ExecuteNonQuery is kept in a local and never inspected, so an
                ' update touching zero rows still returns "".
                v_int_resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' Failures do not throw; the bare message becomes the return value, without the
            ' method-name prefix used by f_strActivar.
            v_str_resultado = ex.Message
        End Try
        f_strActualizar = v_str_resultado
    End Function


    ''' <summary>
    ''' Inserts through ins_cat_pruebaCheckList, sending every a_ value regardless of the snapshot,
    ''' and stores the new id in a_int_id. Returns "" on success, "No se insertó el registro" when
    ''' the procedure returns no row, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_data_reader As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList")
        Dim v_str_resultado As String = ""
        ' uid and eid are stored on the object before the call, so they keep the new values even
        ' if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(cmd, "@p_pruebaCheckList", DbType.String, a_str_pruebaCheckList)

        m_db.AddInParameter(cmd, "@p_pruebaCheckList_codigo", DbType.String, a_str_pruebaCheckList_codigo)

        ' Only activo is sent; a_bol_active is not part of the insert and is set separately
        ' through f_strActivar.
        m_db.AddInParameter(cmd, "@p_activo", DbType.Boolean, a_bol_activo)

        ' The same user id fills both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                o_data_reader = m_db.ExecuteReader(cmd, p_trn)
            Else
                o_data_reader = m_db.ExecuteReader(cmd)
            End If
            ' The procedure must return a result set whose first row has an id column; no row
            ' means nothing was inserted.
            If o_data_reader.Read Then
                ' Only a_int_id is updated, not m_int_id or the other m_ fields, so a later
                ' f_strActualizar on this instance still compares against the constructor defaults
                ' and sends every field that differs from them.
                a_int_id = CType(o_data_reader("id"), Integer)
            Else
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message

        Finally
            ' The reader is closed whether the insert succeeded or failed.
            If Not o_data_reader Is Nothing Then
                If Not o_data_reader.IsClosed Then
                    o_data_reader.Close()
                End If
            End If
        End Try

        f_strInsertar = v_str_resultado

    End Function

    ''' <summary>
    ''' Sends id, a_bol_active and the modifier to act_cat_pruebaCheckList; returns "" on success or
    ''' the message prefixed with the type name and method name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String

        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_cat_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            ' Like the other writes, the error is returned rather than thrown, and the row count
            ' is not checked.
            v_str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        f_strActivar = v_str_resultado
    End Function

    ''' <summary>
    ''' Shared form of the activation call for callers that hold id and flag as strings; p_trn has
    ''' no default, but Nothing is accepted and runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String

        Dim v_str_resultado As String = ""
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        cmd = db.GetSqlStringCommand("act_cat_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        ' The string id is converted before the Try, so a non-numeric value such as "abc" throws
        ' to the caller instead of coming back as an error string; "12" becomes 12.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Int32))
        ' Only "0" maps to False; any other text, including "", "false" or "1", maps to True.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            Dim v_int_Resultado As Integer
            If Not p_trn Is Nothing Then
                v_int_Resultado = db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_Resultado = db.ExecuteNonQuery(cmd)
            End If


        Catch ex As Exception
            ' Errors are returned with a " - f_strActivarXID : " prefix and no type name, since a
            ' shared method has no Me.
            v_str_resultado = " - f_strActivarXID : " & ex.Message
        End Try
        f_strActivarXID = v_str_resultado
    End Function


    ''' <summary>
    ''' Returns catalog rows with optional filter, order and field-list parameters; the first table
    ''' is renamed cat_pruebaCheckList before it is returned.
    ''' </summary>
    Public Shared Function f_dttcat_pruebaCheckListes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_cat_pruebaCheckListes")
        Else
            cmd = db.GetSqlStringCommand("sel_cat_pruebaCheckListes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        ' Empty strings are left out so the procedure's own defaults apply; non-empty values are
        ' passed through as text without any check here.
        If Not p_str_filtro = "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = db.ExecuteDataSet(cmd)
            ' The fixed table name lets callers or bindings find the table by name.
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_pruebaCheckListes : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid branching as f_dttcat_pruebaCheckListes, with no filter, order or field parameters,
    ''' through the lis_ procedures.
    ''' </summary>
    Public Shared Function f_dttListacat_pruebaCheckListes(ByVal p_str_eid As String) As DataTable
        Dim db As Database
        Dim cmd As DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_cat_pruebaCheckListes")
        Else
            cmd = db.GetSqlStringCommand("lis_cat_pruebaCheckListes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 

        Try
            o_dataset = db.ExecuteDataSet(cmd)
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_pruebaCheckListes : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs reg_cat_pruebaCheckList_aux for the current a_int_id on m_db; no field of the object is
    ''' assigned from the result. Errors are rethrown prefixed with the type name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim o_dataset As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_pruebaCheckList_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try

            o_dataset = m_db.ExecuteDataSet(cmd)
            If o_dataset.Tables.Count = 1 AndAlso o_dataset.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns rows of a related table for this record, keyed by a_int_id, using the same eid
    ''' branching as the shared listings; a_int_id is 0 unless the record was loaded or inserted.
    ''' </summary>
    Public Function f_dtt_catalogo_equipo_pruebaCheckListes(p_str_eid As String) As DataTable
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_pruebaCheckListesXpruebaCheckList")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_catalogo.equipo_pruebaCheckListesXpruebaCheckList_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            ' Every related-table query renames its result to cat_pruebaCheckList, whatever the
            ' rows hold.
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttcatalogo.equipo_pruebaCheckList : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the previous query, against the documento.ot procedures.
    ''' </summary>
    Public Function f_dtt_documento_ot_pruebaCheckListes(p_str_eid As String) As DataTable
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_documento.ot_pruebaCheckListesXpruebaCheckList")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_documento.ot_pruebaCheckListesXpruebaCheckList_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttdocumento.ot_pruebaCheckList : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, returning detalleTemparios rows linked to this record.
    ''' </summary>
    Public Function f_dtt_detalleTemparios(p_str_eid As String) As DataTable
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXpruebaCheckList")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXpruebaCheckList_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttdetalleTempario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, returning equipoAtributos rows linked to this record.
    ''' </summary>
    Public Function f_dtt_equipoAtributos(p_str_eid As String) As DataTable
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXpruebaCheckList")
        Else
            cmd = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXpruebaCheckList_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttequipoAtributo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, returning the attribute rows attached to this check list.
    ''' </summary>
    Public Function f_dtt_pruebaCheckList_atributos(p_str_eid As String) As DataTable
        Dim o_dataset As New DataSet
        ''Declaracion del comando para llamar al procedimiento almacenado
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_pruebaCheckList_atributosXpruebaCheckList")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_pruebaCheckList_atributosXpruebaCheckList_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id)
        '' Ejecuta el procedimiento almacenado y obtiene conjunto  de datos 
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            o_dataset.Tables(0).TableName = "cat_pruebaCheckList"
            Return o_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttpruebaCheckList_atributo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_cat_pruebaCheckList_atributo with the same parameters as
    ''' f_strInsertar_cat_pruebaCheckList_atributo, so the two behave alike. It returns the v_count
    ''' column of the first row of the last result table as text, or an exception message; callers
    ''' tell them apart only by the text, for example "1" versus a message.
    ''' </summary>
    Public Function f_strActualizar_cat_pruebaCheckList_atributo(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_pruebaCheckList_atributo As String, p_int_id_pruebaCheckList As Integer, p_int_id_atributo As Integer, p_int_orden As Integer) As String
        Dim o_dataset As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_atributo")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is sent as a string, so its format is left to the procedure to
        ' interpret.
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo", DbType.String, p_str_pruebaCheckList_atributo)
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
        m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, p_int_orden)
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            ' Reading the last table lets the procedure emit earlier result sets; if that table is
            ' empty, Rows(0) throws and the message is returned instead.
            v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            ' Dispose runs only on the success path; on failure the DataSet is left for the
            ' garbage collector.
            o_dataset.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message

        End Try
        f_strActualizar_cat_pruebaCheckList_atributo = v_str_resultado
    End Function

    ''' <summary>
    ''' Insert counterpart; identical parameters, procedure and result handling as the update method
    ''' above.
    ''' </summary>
    Public Function f_strInsertar_cat_pruebaCheckList_atributo(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_pruebaCheckList_atributo As String, p_int_id_pruebaCheckList As Integer, p_int_id_atributo As Integer, p_int_orden As Integer) As String
        Dim o_dataset As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_atributo")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo", DbType.String, p_str_pruebaCheckList_atributo)
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
        m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, p_int_orden)
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            ' A null v_count would fail the string conversion and come back as the exception
            ' message.
            v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            o_dataset.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message

        End Try
        f_strInsertar_cat_pruebaCheckList_atributo = v_str_resultado
    End Function
    ''' <summary>
    ''' Calls ins_cat_pruebaCheckList_atributo_aux, passing the check list's and attribute's names
    ''' and codes as text, keyed by uid, instead of numeric ids; the result is read as v_count the
    ''' same way.
    ''' </summary>
    Public Function f_strActualizar_cat_pruebaCheckList_atributo_aux(p_str_uid As String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList As String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo As String, p_str_pruebaCheckList_atributo_atributo_atributo As String, p_str_pruebaCheckList_atributo_atributo_atributo_codigo As String) As String
        Dim o_dataset As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_atributo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList", DbType.String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_atributo_atributo", DbType.String, p_str_pruebaCheckList_atributo_atributo_atributo)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_atributo_atributo_codigo", DbType.String, p_str_pruebaCheckList_atributo_atributo_atributo_codigo)
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            o_dataset.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message

        End Try
        f_strActualizar_cat_pruebaCheckList_atributo_aux = v_str_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_cat_pruebaCheckList_atributo_aux, so both
    ''' return the same kind of result.
    ''' </summary>
    Public Function f_strInsertar_cat_pruebaCheckList_atributo_aux(p_str_uid As String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList As String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo As String, p_str_pruebaCheckList_atributo_atributo_atributo As String, p_str_pruebaCheckList_atributo_atributo_atributo_codigo As String) As String
        Dim o_dataset As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_atributo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList", DbType.String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_pruebaCheckList_atributo_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_atributo_atributo", DbType.String, p_str_pruebaCheckList_atributo_atributo_atributo)
        m_db.AddInParameter(cmd, "@p_pruebaCheckList_atributo_atributo_atributo_codigo", DbType.String, p_str_pruebaCheckList_atributo_atributo_atributo_codigo)
        Try
            o_dataset = m_db.ExecuteDataSet(cmd)
            v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            o_dataset.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message

        End Try
        f_strInsertar_cat_pruebaCheckList_atributo_aux = v_str_resultado
    End Function

        ''' <summary>
        ''' Calls ins_cat_pruebaCheckList_aux with uid, name and code, and returns v_count from the
        ''' last result table or the exception message.
        ''' </summary>
        Public Function f_strActualizar_cat_pruebaCheckList_aux(p_str_uid As String, p_str_pruebaCheckList As String, p_str_pruebaCheckList_codigo As String) As String
            Dim o_dataset As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_pruebaCheckList", DbType.String, p_str_pruebaCheckList)
            m_db.AddInParameter(cmd, "@p_pruebaCheckList_codigo", DbType.String, p_str_pruebaCheckList_codigo)
            Try
                o_dataset = m_db.ExecuteDataSet(cmd)
                v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
                o_dataset.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message

            End Try
            f_strActualizar_cat_pruebaCheckList_aux = v_str_resultado
        End Function

        ''' <summary>
        ''' Identical to f_strActualizar_cat_pruebaCheckList_aux: same procedure, parameters and
        ''' v_count handling.
        ''' </summary>
        Public Function f_strInsertar_cat_pruebaCheckList_aux(p_str_uid As String, p_str_pruebaCheckList As String, p_str_pruebaCheckList_codigo As String) As String
            Dim o_dataset As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_pruebaCheckList_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_pruebaCheckList", DbType.String, p_str_pruebaCheckList)
            m_db.AddInParameter(cmd, "@p_pruebaCheckList_codigo", DbType.String, p_str_pruebaCheckList_codigo)
            Try
                o_dataset = m_db.ExecuteDataSet(cmd)
                ' Like every instance method except update, insert and activate, this uses m_db as
                ' is, so a deserialized instance raises an error here, and the message comes back
                ' as the result.
                v_str_resultado = o_dataset.Tables(o_dataset.Tables.Count - 1).Rows(0).Item("v_count")
                o_dataset.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message

            End Try
            f_strInsertar_cat_pruebaCheckList_aux = v_str_resultado
        End Function


    End Class
End Namespace
