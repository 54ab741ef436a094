' Maps one contract payment record to stored procedures. Public a_ fields hold the values callers
' edit, and private m_ fields hold the values as last loaded. The update sends only the fields
' whose two copies differ. The two-argument constructor loads a row, f_strInsertar creates one and
' reads back its id, and f_strActualizar and f_strActivar write changes. Shared functions list
' rows or switch the active flag without an instance. Most write methods return an empty string on
' success and the exception message on failure, while the constructor and the list and binding
' methods throw wrapped exceptions.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Common

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common.Utility



Namespace capadatos.samm_datos
''' <summary>
''' Serializable so instances can be copied between layers; the database handle is excluded below
''' and is not carried across.
''' </summary>
<Serializable()>
Public Class cnt_pagosContrato
    ''' <summary>
    ''' Working copy that callers read and assign before insert or update; the defaults (0, True,
    ''' empty, 1/1/1900) stay in place for new records and for columns that come back null.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_pagosContrato As String = "" 
    Public a_str_pagosContrato_codigo As String = "" 
    Public a_dat_fecha_ff As Date = #1/1/1900# 
    Public a_dbl_valor As Double = 0 
    Public a_int_id_contrato As Integer = 0 
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares and never sent by insert or update.
    ''' </summary>
    Public a_str_contrato_aux As String = "" 

    ''' <summary>
    ''' Snapshot of the loaded row that f_strActualizar compares against; no method shown refreshes
    ''' it after a write, so it keeps the values as constructed or loaded.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_pagosContrato As String = "" 
    Private m_str_pagosContrato_codigo As String = "" 
    Private m_dat_fecha_ff As Date = #1/1/1900# 
    Private m_dbl_valor As Double = 0 
    Private m_int_id_contrato As Integer = 0 
    Private m_str_contrato_aux As String = "" 

    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar; otherwise only exposed
    ''' through the getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id sent as the modifier on every write, and also as the creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The handle is not serialized, so a deserialized object has no handle; only f_strInsertar
    ''' recreates it when missing.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database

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
    ''' Use for a new record: the fields keep their defaults until the caller sets them and calls
    ''' f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
  End Sub
  
    ''' <summary>
    ''' Loads the record with id p_id; if the procedure returns no row, every field keeps its
    ''' default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer,ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim _sqlDataReader As SqlDataReader = Nothing
        ' The procedure name is passed as command text and then marked as StoredProcedure, so it
        ' runs as a procedure call.
        Dim sqlComando As DbCommand = m_db.GetSqlStringCommand("reg_cnt_pagosContrato")
        sqlComando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(sqlComando, "@p_id", DbType.Int32, p_id)

        Try
            _sqlDataReader = m_db.ExecuteReader(sqlComando)
            If _sqlDataReader.Read Then

                ' Each column is checked against DBNull by type name, so a null column leaves the
                ' field at its default instead of failing the assignment.
                If _sqlDataReader("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = _sqlDataReader("id")
                    ' The snapshot is set equal to the working value, so straight after loading
                    ' nothing counts as changed and an update would send only the id and the user.
                    m_int_id = a_int_id
                End If

                If _sqlDataReader("uid").GetType().ToString() <> "System.DBNull" Then
                 m_str_uid = _sqlDataReader("uid")
             End If

                If _sqlDataReader("eid").GetType().ToString() <> "System.DBNull" Then
                 m_str_eid = _sqlDataReader("eid")
             End If

                If _sqlDataReader("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = _sqlDataReader("active")
                    m_bol_active = a_bol_active
                End If

                If _sqlDataReader("pagosContrato").GetType().ToString() <> "System.DBNull" Then
                    a_str_pagosContrato = _sqlDataReader("pagosContrato")
                    m_str_pagosContrato = a_str_pagosContrato
                End If

                If _sqlDataReader("pagosContrato_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_pagosContrato_codigo = _sqlDataReader("pagosContrato_codigo")
                    m_str_pagosContrato_codigo = a_str_pagosContrato_codigo
                End If

                If _sqlDataReader("fecha_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fecha_ff = _sqlDataReader("fecha_ff")
                    m_dat_fecha_ff = a_dat_fecha_ff
                End If

                If _sqlDataReader("valor").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_valor = _sqlDataReader("valor")
                    m_dbl_valor = a_dbl_valor
                End If

                If _sqlDataReader("id_contrato").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_contrato = _sqlDataReader("id_contrato")
                    m_int_id_contrato = a_int_id_contrato
                End If

   
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the new exception carries the class name and
            ' original message but not the original stack.
            If Not (_sqlDataReader Is Nothing) Then
                If Not _sqlDataReader.IsClosed Then
                    _sqlDataReader.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            ' Runs after both success and failure; the IsClosed check avoids closing twice after
            ' the Catch already closed it.
            If Not (_sqlDataReader Is Nothing) Then
                If Not _sqlDataReader.IsClosed Then
                    _sqlDataReader.Close()
                End If
            End If
        End Try
    End Sub

    
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim _result As Int32
        Dim _mensaje_error As String = ""
        Dim sqlComando As DbCommand
        sqlComando = m_db.GetSqlStringCommand("upd_cnt_pagosContrato")
        sqlComando.CommandType = CommandType.StoredProcedure
        ' The id comes from the public field, so changing a_int_id redirects the update to another
        ' row.
        m_db.AddInParameter(sqlComando, "@p_id", DbType.Int32, a_int_id)
        If Not (a_bol_active = m_bol_active) Then
            m_db.AddInParameter(sqlComando, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If (a_str_pagosContrato <> m_str_pagosContrato) Then
            m_db.AddInParameter(sqlComando, "@p_pagosContrato", DbType.String, a_str_pagosContrato)
        End If

        If (a_str_pagosContrato_codigo <> m_str_pagosContrato_codigo) Then
            m_db.AddInParameter(sqlComando, "@p_pagosContrato_codigo", DbType.String, a_str_pagosContrato_codigo)
        End If

        ' A record never loaded still holds 1/1/1900 on both sides, so the date is sent only once
        ' the caller assigns a different one.
        If (a_dat_fecha_ff <> m_dat_fecha_ff) Then
            m_db.AddInParameter(sqlComando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        End If

        ' Exact Double comparison: any difference, however small, adds the parameter.
        If (a_dbl_valor <> m_dbl_valor) Then
            m_db.AddInParameter(sqlComando, "@p_valor", DbType.Double, a_dbl_valor)
        End If

        If (a_int_id_contrato <> m_int_id_contrato) Then
            m_db.AddInParameter(sqlComando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        End If

        m_db.AddInParameter(sqlComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                _result = m_db.ExecuteNonQuery(sqlComando, p_trn)
            Else
                _result = m_db.ExecuteNonQuery(sqlComando)
            End If
        Catch ex As Exception
            _mensaje_error = ex.Message
        End Try
        Return _mensaje_error
    End Function
     
    ''' <summary>
    ''' Stores uid and eid, then sends every a_ value except the active flag, with the same user as
    ''' creator and modifier. The new id is read from the "id" column of the first returned row into
    ''' a_int_id; the snapshot m_int_id stays as it was. No row yields a fixed Spanish message, and
    ''' an exception yields its message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid as String, ByVal p_str_eid as String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the handle when it is missing, as after deserialization or if the field was
        ' never set.
        If IsNothing(m_db) Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        Dim _sqlDataReader As SqlDataReader = Nothing
        Dim sqlComando As DbCommand = m_db.GetSqlStringCommand("ins_cnt_pagosContrato")
        Dim _mensaje_error As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        sqlComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sqlComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(sqlComando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(sqlComando, "@p_pagosContrato", DbType.String, a_str_pagosContrato)
        m_db.AddInParameter(sqlComando, "@p_pagosContrato_codigo", DbType.String, a_str_pagosContrato_codigo)
        m_db.AddInParameter(sqlComando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        m_db.AddInParameter(sqlComando, "@p_valor", DbType.Double, a_dbl_valor)
        m_db.AddInParameter(sqlComando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        m_db.AddInParameter(sqlComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(sqlComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                _sqlDataReader = m_db.ExecuteReader(sqlComando, p_trn)
            Else
                _sqlDataReader = m_db.ExecuteReader(sqlComando)
            End If
            ' The insert procedure must return a row with an "id" column; a null there would fail
            ' the assignment and surface as the returned message.
            If _sqlDataReader.Read Then
                a_int_id = _sqlDataReader("id")
            Else
                _mensaje_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            _mensaje_error = ex.Message
        Finally
            If Not (_sqlDataReader Is Nothing) Then
                If Not _sqlDataReader.IsClosed Then
                    _sqlDataReader.Close()
                End If
            End If
        End Try
        Return _mensaje_error
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, always sends a_bol_active whether or not it changed; errors are
    ''' returned prefixed with the class name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim _result As Int32
        Dim _mensaje_error As String = ""
        Dim sqlComando As DbCommand
        sqlComando = m_db.GetSqlStringCommand("act_cnt_pagosContrato")
        sqlComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sqlComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(sqlComando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(sqlComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                _result = m_db.ExecuteNonQuery(sqlComando, p_trn)
            Else
                _result = m_db.ExecuteNonQuery(sqlComando)
            End If
        Catch ex As Exception
            _mensaje_error = Me.GetType().Name() & " - f_strActivar : " & ex.Message
        End Try
        Return _mensaje_error
    End Function

    ''' <summary>
    ''' Shared variant taking id and flag as strings. "0" means inactive and any other text,
    ''' including an empty string, means active: "0" sends False, "1" sends True. The id is
    ''' converted with CInt before the Try, so non-numeric text throws to the caller instead of
    ''' being returned. p_trn must be passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim _result As Int32
        Dim _mensaje_error As String = ""
        Dim conx As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim sqlComando As DbCommand = conx.GetSqlStringCommand("act_cnt_pagosContrato")
        sqlComando.CommandType = CommandType.StoredProcedure
 
        conx.AddInParameter(sqlComando, "@p_id", DbType.Int32, CInt(p_int_id))
        conx.AddInParameter(sqlComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        conx.AddInParameter(sqlComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                _result = conx.ExecuteNonQuery(sqlComando, p_trn)
            Else
                _result = conx.ExecuteNonQuery(sqlComando)
            End If
        Catch ex As Exception
            _mensaje_error =  " - f_strActivarXID : " & ex.Message
        End Try
        Return _mensaje_error
    End Function

    Public Shared Function f_dttcnt_pagosContratos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim _dts As New DataSet
        Dim conx As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim sqlComando As DbCommand

        If p_str_eid = "" Then
            sqlComando = conx.GetSqlStringCommand("sel_cnt_pagosContratos")
        Else
            sqlComando = conx.GetSqlStringCommand("sel_cnt_pagosContratos_m")
            conx.AddInParameter(sqlComando, "@p_eid", DbType.String, p_str_eid)
        End If

        sqlComando.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            conx.AddInParameter(sqlComando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            conx.AddInParameter(sqlComando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            conx.AddInParameter(sqlComando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            _dts = conx.ExecuteDataSet(sqlComando)
            ' The first table is renamed to the class name before it is returned.
            _dts.Tables(0).TableName = "cnt_pagosContrato"
            Return _dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcnt_pagosContratos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same eid switch as f_dttcnt_pagosContratos, without filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacnt_pagosContratos(ByVal p_str_eid As String) As DataTable
        Dim _dts As New DataSet
        Dim conx As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim sqlComando As DbCommand
        If p_str_eid = "" Then
            sqlComando = conx.GetSqlStringCommand("lis_cnt_pagosContratos")
        Else
            sqlComando = conx.GetSqlStringCommand("lis_cnt_pagosContratos_m")
            conx.AddInParameter(sqlComando, "@p_eid", DbType.String, p_str_eid)
        End If
        sqlComando.CommandType = CommandType.StoredProcedure
        Try
            _dts = conx.ExecuteDataSet(sqlComando)
            _dts.Tables(0).TableName = "cnt_pagosContrato"
            Return _dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_pagosContratos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the contract text for a_int_id into a_str_contrato_aux, but only when the procedure
    ''' returns exactly one table with exactly one row; any other shape leaves the field unchanged.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim _dts As New DataSet
        Dim sqlComando As DbCommand = m_db.GetSqlStringCommand("reg_cnt_pagosContrato_aux")
        sqlComando.CommandType = CommandType.StoredProcedure
 
        m_db.AddInParameter(sqlComando, "@p_id", DbType.Int32, a_int_id)
        Try
            _dts = m_db.ExecuteDataSet(sqlComando)
            If _dts.Tables.Count = 1 Then
                If _dts.Tables(0).Rows.Count = 1 Then 
                    a_str_contrato_aux = _dts.Tables(0).Rows(0).Item("contrato") 
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
 
    ''' <summary>
    ''' Calls the same insert procedure as f_strInsertar_cnt_pagosContrato_aux with the same
    ''' parameters. The result is the v_count of the first row of the last table, turned into a
    ''' string, or the exception message, so callers must tell the two apart by content.
    ''' </summary>
    Public Function f_strActualizar_cnt_pagosContrato_aux(ByVal p_str_uid As String, ByVal p_str_pagosContrato As String, ByVal p_str_pagosContrato_codigo As String,ByVal p_str_pagosContrato_contrato_contrato As String, ByVal p_str_pagosContrato_contrato_contrato_codigo As String) As String
    Dim _dts As New DataSet
    Dim _result As String = ""
    Dim sqlComando As DbCommand = m_db.GetSqlStringCommand("ins_cnt_pagosContrato_aux")
    sqlComando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(sqlComando, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(sqlComando, "@p_pagosContrato", DbType.String, p_str_pagosContrato)
    m_db.AddInParameter(sqlComando, "@p_pagosContrato_codigo", DbType.String, p_str_pagosContrato_codigo)
  m_db.AddInParameter(sqlComando, "@p_pagosContrato_contrato_contrato", DbType.String, p_str_pagosContrato_contrato_contrato)
  m_db.AddInParameter(sqlComando, "@p_pagosContrato_contrato_contrato_codigo", DbType.String, p_str_pagosContrato_contrato_contrato_codigo)
  Try
        _dts = m_db.ExecuteDataSet(sqlComando)
        ' The last table is used: with three result tables this reads Tables(2). If that table has
        ' no rows, Rows(0) throws and the message is returned instead.
        _result = _dts.Tables(_dts.Tables.Count - 1).Rows(0).Item("v_count")
        _dts.Dispose()
       Catch ex As Exception
        _result = ex.Message
       End Try
    Return _result
  End Function
  ''' <summary>
  ''' Same body as f_strActualizar_cnt_pagosContrato_aux: it sends the five string parameters to
  ''' ins_cnt_pagosContrato_aux. It does not use the instance fields, only m_db, so it needs a live
  ''' handle.
  ''' </summary>
  Public Function f_strInsertar_cnt_pagosContrato_aux(ByVal p_str_uid As String, ByVal p_str_pagosContrato As String, ByVal p_str_pagosContrato_codigo As String,ByVal p_str_pagosContrato_contrato_contrato As String, ByVal p_str_pagosContrato_contrato_contrato_codigo As String) As String
    Dim _dts As New DataSet
    Dim _result As String = ""
    Dim sqlComando As DbCommand = m_db.GetSqlStringCommand("ins_cnt_pagosContrato_aux")
    sqlComando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(sqlComando, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(sqlComando, "@p_pagosContrato", DbType.String, p_str_pagosContrato)
    m_db.AddInParameter(sqlComando, "@p_pagosContrato_codigo", DbType.String, p_str_pagosContrato_codigo)
  m_db.AddInParameter(sqlComando, "@p_pagosContrato_contrato_contrato", DbType.String, p_str_pagosContrato_contrato_contrato)
  m_db.AddInParameter(sqlComando, "@p_pagosContrato_contrato_contrato_codigo", DbType.String, p_str_pagosContrato_contrato_contrato_codigo)
  Try
        _dts = m_db.ExecuteDataSet(sqlComando)
        _result = _dts.Tables(_dts.Tables.Count - 1).Rows(0).Item("v_count")
        _dts.Dispose()
       Catch ex As Exception
        _result = ex.Message
       End Try
    Return _result
  End Function
End Class
End Namespace
