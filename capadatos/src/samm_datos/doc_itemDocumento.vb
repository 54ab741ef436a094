Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Data-access record for one document line item. Each stored field exists twice. The public a_
''' copy is what callers edit, and the private m_ copy holds the value as read by the loading
''' constructor. f_strActualizar compares the two copies, so a new field needs both copies, a load
''' step and an update step. uid, eid and the modifying user have no public copy.
''' </summary>
<Serializable()> Public Class doc_itemDocumento
	''' <summary>
	''' Key of the loaded or inserted row. It stays 0 until the loading constructor finds a row or
	''' f_strInsertar reads back the new id. Update, activate, f_str_enlazarAuxiliares and every
	''' instance reader send this value as the item to act on, so on a fresh instance they all send
	''' 0.
	''' </summary>
	Public a_int_id As Int32 = 0
	''' <summary>
	''' Starts as True but is not one of the insert parameters, so the stored value on a new row is
	''' left to ins_doc_itemDocumento. Only f_strActualizar, when it differs from the snapshot, and
	''' f_strActivar send it.
	''' </summary>
	Public a_bol_active As Boolean = true
	Public a_str_itemDocumento As String = ""
	Public a_str_itemDocumento_codigo As String = ""
	Public a_str_detalle As String = ""
	Public a_dbl_horasOrdinales As Double = 0
	Public a_dbl_horasFestivas As Double = 0
	Public a_dbl_horasNocturnas As Double = 0
	Public a_dbl_cantidadPlaneado As Double = 0
	Public a_dbl_cantidadEjecutado As Double = 0
	Public a_dbl_valorUnitarioPlaneado As Double = 0
	Public a_dbl_valorUnitarioEjecutado As Double = 0
	Public a_dbl_subtotalPlaneado As Double = 0
	Public a_dbl_subtotalEjecutado As Double = 0
	Public a_dbl_totalPlaneado As Double = 0
	Public a_dbl_totalEjecutado As Double = 0
	Public a_dbl_porciva As Double = 0
	Public a_dbl_ivaPlaneado As Double = 0
	Public a_dbl_ivaEjecutado As Double = 0
	Public a_dbl_porcdto As Double = 0
	Public a_dbl_dtoPlaneado As Double = 0
	Public a_dbl_dtoEjecutado As Double = 0
	''' <summary>
	''' costear and esUrgente both start as True and insert always sends them. A new item is
	''' therefore stored with both flags set unless the caller clears them first.
	''' </summary>
	Public a_bol_costear As Boolean = true
	Public a_bol_esUrgente As Boolean = true
	''' <summary>
	''' Kept when the loaded column is DBNull, and sent as is by insert.
	''' </summary>
	Public a_dat_vencimientoGarantia_ff As Date = #1/1/1900#
	Public a_dbl_horasGarantia As Double = 0
	''' <summary>
	''' Like cantAuxiliar (1), this default is not zero. The loading constructor keeps it when the
	''' column is DBNull.
	''' </summary>
	Public a_dbl_porcentajeCliente As Double = 100
	Public a_dbl_porcentajeDistribuidor As Double = 0
	Public a_dbl_porcentajeFabricante As Double = 0
	Public a_bol_afectoInventario As Boolean = false
	Public a_int_id_documento As Int32 = 0
	''' <summary>
	''' The _aux text fields are filled only by f_str_enlazarAuxiliares. The loading constructor
	''' leaves them empty, and neither insert nor update sends them, so editing one never reaches
	''' the item row.
	''' </summary>
	Public a_str_documento_aux As String = ""
	Public a_int_id_itemDocumento As Int32 = 0
	Public a_str_itemDocumento_aux As String = ""
	Public a_int_id_centroCosto As Int32 = 0
	Public a_str_centroCosto_aux As String = ""
	Public a_int_id_catalogo As Int32 = 0
	Public a_str_catalogo_aux As String = ""
	Public a_int_id_bodega As Int32 = 0
	Public a_str_bodega_aux As String = ""
	Public a_int_id_incoterm As Int32 = 0
	Public a_str_incoterm_aux As String = ""
	Public a_int_id_itemDocumento_superior As Int32 = 0
	Public a_str_itemDocumento_superior_aux As String = ""
	Public a_dbl_costoPlaneado As Double = 0
	Public a_dbl_costoEjecutado As Double = 0
	Public a_int_id_listaprecio As Int32 = 0
	Public a_str_listaprecio_aux As String = ""
	Public a_dbl_vrbase As Double = 0
	Public a_dbl_vrenlista As Double = 0
	Public a_dbl_porcdescuento As Double = 0
	Public a_dbl_cantAuxiliar As Double = 1
	Public a_dbl_porcentajeMargen As Double = 0
	Public a_dbl_margenPlaneado As Double = 0
	Public a_int_orden As Int32 = 0
	Public a_int_id_opcion As Int32 = 0
	Public a_str_opcion_aux As String = ""

	''' <summary>
	''' Each m_ default equals its a_ default, including porcentajeCliente at 100 and cantAuxiliar
	''' at 1. If a pair differed, f_strActualizar on an instance that was never loaded would send
	''' that field even though the caller never touched it.
	''' </summary>
	private m_int_id As Int32 = 0
	private m_bol_active As Boolean = true
	private m_str_itemDocumento As String = ""
	private m_str_itemDocumento_codigo As String = ""
	private m_str_detalle As String = ""
	private m_dbl_horasOrdinales As Double = 0
	private m_dbl_horasFestivas As Double = 0
	private m_dbl_horasNocturnas As Double = 0
	private m_dbl_cantidadPlaneado As Double = 0
	private m_dbl_cantidadEjecutado As Double = 0
	private m_dbl_valorUnitarioPlaneado As Double = 0
	private m_dbl_valorUnitarioEjecutado As Double = 0
	private m_dbl_subtotalPlaneado As Double = 0
	private m_dbl_subtotalEjecutado As Double = 0
	private m_dbl_totalPlaneado As Double = 0
	private m_dbl_totalEjecutado As Double = 0
	private m_dbl_porciva As Double = 0
	private m_dbl_ivaPlaneado As Double = 0
	private m_dbl_ivaEjecutado As Double = 0
	private m_dbl_porcdto As Double = 0
	private m_dbl_dtoPlaneado As Double = 0
	private m_dbl_dtoEjecutado As Double = 0
	private m_bol_costear As Boolean = true
	private m_bol_esUrgente As Boolean = true
	private m_dat_vencimientoGarantia_ff As Date = #1/1/1900#
	private m_dbl_horasGarantia As Double = 0
	private m_dbl_porcentajeCliente As Double = 100
	private m_dbl_porcentajeDistribuidor As Double = 0
	private m_dbl_porcentajeFabricante As Double = 0
	private m_bol_afectoInventario As Boolean = false
	private m_int_id_documento As Int32 = 0
	private m_str_documento_aux As String = ""
	private m_int_id_itemDocumento As Int32 = 0
	private m_str_itemDocumento_aux As String = ""
	private m_int_id_centroCosto As Int32 = 0
	private m_str_centroCosto_aux As String = ""
	private m_int_id_catalogo As Int32 = 0
	private m_str_catalogo_aux As String = ""
	private m_int_id_bodega As Int32 = 0
	private m_str_bodega_aux As String = ""
	private m_int_id_incoterm As Int32 = 0
	private m_str_incoterm_aux As String = ""
	private m_int_id_itemDocumento_superior As Int32 = 0
	private m_str_itemDocumento_superior_aux As String = ""
	private m_dbl_costoPlaneado As Double = 0
	private m_dbl_costoEjecutado As Double = 0
	private m_int_id_listaprecio As Int32 = 0
	private m_str_listaprecio_aux As String = ""
	private m_dbl_vrbase As Double = 0
	private m_dbl_vrenlista As Double = 0
	private m_dbl_porcdescuento As Double = 0
	private m_dbl_cantAuxiliar As Double = 1
	private m_dbl_porcentajeMargen As Double = 0
	private m_dbl_margenPlaneado As Double = 0
	private m_int_orden As Int32 = 0
	private m_int_id_opcion As Int32 = 0
	private m_str_opcion_aux As String = ""
	''' <summary>
	''' uid and eid are set only by the loading constructor, when the column is not DBNull, and by
	''' f_strInsertar. f_strActualizar never sends them.
	''' </summary>
	private m_str_uid As String = ""
	private m_str_eid As String = ""
	''' <summary>
	''' Set only by the constructor overloads that take a user id. Update, insert and activate send
	''' it as the acting user.
	''' </summary>
	private m_int_id_usuario_modifico As Int32 = 0

	''' <summary>
	''' Not serialized; f_strInsertar, f_strActualizar, f_strActivar and the instance readers rebuild it when missing.
	''' </summary>
	<NonSerialized()> private m_db As Database

	''' <summary>
	''' Without a user id, m_int_id_usuario_modifico stays 0, and update, insert and activate send
	''' that 0 as the acting user.
	''' </summary>
	Public Sub New()
		' Builds the Database from the connection string that conexion supplies. No row is read,
		' so the a_ and m_ copies keep equal defaults and a_int_id stays 0 until insert.
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
	End Sub
	''' <summary>
	''' Applies an option to the items listed in p_str_idsItems; the list format is left to
	''' _aplicarOpcionAItemsDocumento. The procedure must end with a one-row, one-column result set,
	''' whose value is returned as text. Any other shape returns a fixed message, and any exception
	''' returns its text prefixed with the method name.
	''' </summary>
	Public Shared Function f_str_aplicarOpcion(p_int_idDocumento as Int32, p_str_idsItems as String, p_int_idOpcion as Int32, p_str_uid as String, p_str_eid as String, p_int_idUsuario as Int32) as String
		' Shared: each call opens its own Database from the connection string and reads no
		' instance state, so it can run without a loaded item.
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		v_dbcm = v_db.GetSqlStringCommand("_aplicarOpcionAItemsDocumento")
		' GetSqlStringCommand only puts the name in the command text. Setting CommandType to
		' StoredProcedure makes the provider call it as a procedure, with the added parameters
		' bound by name. Every method in this class opens with these same two steps.
		v_dbcm.CommandType = CommandType.StoredProcedure

		' All six values are sent as given, with no check for zero or empty text. This differs
		' from the runners below, which leave out ids of 0 or less.
		v_db.AddInParameter(v_dbcm, "@p_id_documento", DbType.Int32, p_int_idDocumento)
		v_db.AddInParameter(v_dbcm, "@p_ids_items", DbType.String, p_str_idsItems)
		v_db.AddInParameter(v_dbcm, "@p_id_opcion", DbType.Int32, p_int_idOpcion)

		v_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, p_str_uid)
		v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		v_db.AddInParameter(v_dbcm, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
		try
			' ExecuteDataSet opens and closes its own connection here, and no transaction can be
			' passed, so the call runs outside any transaction the caller holds.
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			' When the procedure returns no result set this index is -1 and throws, and the Catch
			' turns that into a message.
			Dim dt As DataTable = v_ds.Tables(v_ds.Tables.Count-1)
			' Example: one row holding OK in its single column returns "OK". Two rows, or one row
			' with two columns, return the fixed message instead.
			If dt.Rows.Count = 1 AndAlso dt.Columns.Count = 1 Then
				' ToString turns a DBNull cell into an empty string, so a NULL result comes back
				' as "" rather than as an error.
				Return dt.Rows(0)(0).ToString
			Else
				Return "No se devolvio un String, revisar el SP _aplicarOpcionAItemsDocumento"
			End If
		Catch ex As Exception
			Return "f_str_aplicarOpcion : " & ex.Message
		End Try
	End Function
	''' <summary>
	''' Runs a caller-named stored procedure for a document and returns its single value as text.
	''' The name goes into the command text as it stands, so it must name an existing procedure. The
	''' id, user and eid parameters are each added only when given. Where one is left out, the
	''' procedure needs a default for it, or SQL Server reports the missing parameter and that error
	''' comes back prefixed.
	''' </summary>
	Public Shared Function f_str_ejecutarResumenItemDocumento(p_int_idDocumento as Int32, p_str_procedimiento as String, p_str_eid as String, p_int_idUsuario as Int32) as String
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		' Both branches build the same command; eid only decides whether @p_eid is added.
		If p_str_eid = "" Then
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
		Else
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
			v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		' Ids of 0 or less are not sent. Example: document 0 and user 12 add only @p_id_usuario,
		' plus @p_eid when eid is not empty.
		If p_int_idDocumento > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_documento", DbType.Int32, p_int_idDocumento)
		End If
		If p_int_idUsuario > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
		End If
		try
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			' Only the last result set is read, so earlier result sets from the procedure do not
			' affect the outcome.
			v_ds.Tables(v_ds.Tables.Count-1).TableName = "doc_itemDocumento"
			Dim dt As DataTable = v_ds.Tables(v_ds.Tables.Count-1)
			' No rows gives an empty string. One row with one column gives that value, and any
			' wider or longer result gives a message naming the procedure.
			if dt.Rows.Count > 0 then
				If dt.Columns.Count > 1 or dt.Rows.Count > 1 Then
					Return "No se devolvio un String, revisar el SP " & p_str_procedimiento
				Else
					' The cell is an Object that is converted to String on return. A DBNull cell
					' cannot convert, so it throws inside the Try. It then comes back as the
					' prefixed error text, not as an empty string.
					Return dt.Rows(0)(0)
				End If
			Else
				Return ""
			End If
		Catch ex As Exception
			' A missing procedure counts as nothing to summarise and returns an empty string. The
			' check matches only the server's Spanish or English error text, so under another
			' server language it comes back as an error message instead.
			If ex.Message.Contains("No se encontró el procedimiento almacenado") or ex.Message.Contains("Could not find stored procedure") Then
				Return ""
			Else
				' Other failures are returned as text prefixed with the method name, not thrown.
				Return "f_str_ejecutarResumenItemDocumento : " & ex.Message
			End If
		End Try
	End Function
	''' <summary>
	''' Same contract as f_str_ejecutarResumenItemDocumento, but keyed by an item id. A missing
	''' procedure is reported as an error message instead of an empty string.
	''' </summary>
	Public Shared function f_str_ejecutarEdicionItemDocumento(p_int_idItemDocumento as Int32, p_str_procedimiento as String, p_str_eid as String, p_int_idUsuario as Int32) as String
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
		Else
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
			v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		' The item id is bound as @p_id_itemDocumento and is left out when it is 0 or less. Apart
		' from this key, the procedure sees the same optional parameters as the summary runner.
		If p_int_idItemDocumento > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, p_int_idItemDocumento)
		End If
		If p_int_idUsuario > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
		End If
		try
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(v_ds.Tables.Count-1).TableName = "doc_itemDocumento"
			Dim dt As DataTable = v_ds.Tables(v_ds.Tables.Count-1)
			if dt.Rows.Count > 0 then
				If dt.Columns.Count > 1 or dt.Rows.Count > 1 Then
					Return "No se devolvio un String, revisar el SP " & p_str_procedimiento
				Else
					' As in the summary runner, a DBNull cell fails the String conversion and
					' comes back as the prefixed error text.
					Return dt.Rows(0)(0)
				End If
			Else
				Return ""
			End If
		Catch ex As Exception
			' Every failure is returned as text here, including a procedure that does not exist.
			' Callers can tell it from a real value only by the method-name prefix.
			Return "f_str_ejecutarEdicionItemDocumento : " & ex.Message
		End Try
	End Function
	''' <summary>
	''' Unlike the other runners for caller-named procedures, this reads the first result set and
	''' returns the first cell of its first row without checking the shape. It also throws on
	''' failure instead of returning the message.
	''' </summary>
	Public Shared function f_str_ejecutar_devolverDeOT(p_int_idDocumento as Int32, p_str_procedimiento as String, p_str_eid as String, p_int_idUsuario as Int32) as String
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
		Else
			v_dbcm = v_db.GetSqlStringCommand(p_str_procedimiento)
			v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		' Same optional parameters as f_str_ejecutarResumenItemDocumento: the document id and the
		' user are sent only when above 0.
		if p_int_idDocumento > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_documento", DbType.Int32, p_int_idDocumento)
		End If
		If p_int_idUsuario > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
		End If
		try
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Dim dt As DataTable = v_ds.Tables(0)
			if dt.Rows.Count > 0 then
				' Extra rows and columns are ignored. A DBNull cell fails the String conversion,
				' and a procedure that returns no result set fails at Tables(0). Both cases land
				' in the Catch below.
				return dt.Rows(0)(0)
			Else
				Return ""
			End If
		Catch ex As Exception
			' Only the message text is carried into the new exception. The original is not
			' attached as its inner exception, so its type and stack are not available to the
			' caller.
			Throw New Exception("f_str_ejecutar_devolverDeOT : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Returns the first result set of a_sel_doc_itemDocumento_genealogia_asc as a table. Failures
	''' are thrown, prefixed with the method name, rather than returned as text.
	''' </summary>
	Public Shared Function f_dtt_obtenerGenealogiaItemDocumento_asc(p_int_idDocumento As Int32, p_str_eid As String, p_int_idUsuario As Int32) As DataTable
		Dim v_ds As DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		v_dbcm = v_db.GetSqlStringCommand("a_sel_doc_itemDocumento_genealogia_asc")
		v_dbcm.CommandType = CommandType.StoredProcedure

		If p_int_idDocumento > 0 Then
			' The document-id argument is bound to @p_idItemDocumento, so the procedure receives
			' it under that name. A value of 0 or less leaves it out.
			v_db.AddInParameter(v_dbcm, "@p_idItemDocumento", DbType.Int32, p_int_idDocumento)
		End If
		If p_int_idUsuario > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		End If
		' eid is sent even when it is empty. This differs from the readers that switch to a
		' separate _m procedure only for a non-empty eid.
		v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)

		Try
			v_ds = v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento_asc"
			' Only the first result set is returned, and any later ones from the procedure are
			' discarded.
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(String.Format("{0} : ", "f_dtt_obtenerGenealogiaItemDocumento_asc") & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same binding as the ascending variant; only the procedure and the table name differ.
	''' </summary>
	Public Shared Function f_dtt_obtenerGenealogiaItemDocumento_desc(p_int_idDocumento As Int32, p_str_eid As String, p_int_idUsuario As Int32) As DataTable
		Dim v_ds As DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		v_dbcm = v_db.GetSqlStringCommand("a_sel_doc_itemDocumento_genealogia_desc")
		v_dbcm.CommandType = CommandType.StoredProcedure

		If p_int_idDocumento > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_idItemDocumento", DbType.Int32, p_int_idDocumento)
		End If
		If p_int_idUsuario > 0 Then
			v_db.AddInParameter(v_dbcm, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		End If
		v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)

		Try
			v_ds = v_db.ExecuteDataSet(v_dbcm)
			' Named doc_itemDocumento_desc. f_dtt_obtenerGenealogiaItemDocumentoXSuperior_desc
			' gives its result the same name, including its empty table when no ids remain.
			v_ds.Tables(0).TableName = "doc_itemDocumento_desc"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(String.Format("{0} : ", "f_dtt_obtenerGenealogiaItemDocumento_desc") & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Unlike the neighbouring readers, the returned table keeps the name ExecuteDataSet gave it.
	''' </summary>
	Public Shared Function f_dtt_HistoricoDocumento(
          p_int_id_itemDocumento As Int32) As DataTable
        ' Reads the first result set of historicoDocumento for one item id. The id is always sent,
        ' 0 included.
        Dim v_dt As DataTable
        Dim v_dbcm As System.Data.Common.DbCommand
        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        v_dbcm = v_db.GetSqlStringCommand("historicoDocumento")

        v_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)

        ' CommandType is set here after the parameter is added. The order does not matter, because
        ' the parameter list is kept apart from the command type.
        v_dbcm.CommandType = CommandType.StoredProcedure
        Try
            v_dt = v_db.ExecuteDataSet(v_dbcm).Tables(0)
        Catch ex As Exception
            ' The prefix is the procedure name, not the method name as in the other readers.
            Throw New Exception("historicoDocumento : " & ex.Message)
        End Try

        ' Reached only when the Try succeeded, since the Catch always throws.
        Return v_dt
    End Function
	''' <summary>
	''' Returns the descending lineage for a set of item ids, passed as one table-valued parameter
	''' instead of one call per id.
	''' </summary>
	Public Shared Function f_dtt_obtenerGenealogiaItemDocumentoXSuperior_desc(p_lst_ids As Global.System.Collections.Generic.List(Of Integer), p_int_idDocumento As Int32, p_str_eid As String, p_int_idUsuario As Int32) As DataTable
		Dim v_ds As DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		' The procedure is named with its schema and brackets, so the call does not depend on the
		' login's default schema.
		v_dbcm = v_db.GetSqlStringCommand("[dbo].[_doc_itemDocumento_genealogia_x_superior_desc]")
		v_dbcm.CommandType = CommandType.StoredProcedure

		Dim dt As New DataTable
		' This single Int32 column must match the column layout of dbo.typ_ids.
		dt.Columns.Add("Id", GetType(Int32))
		' Duplicates and ids of zero or below are dropped before sending; for example {5, 5, 0,
		' -2, 7} sends the rows 5 and 7. A Nothing list throws here, outside the Try.
		For Each i As Int32 In p_lst_ids.Distinct
			If i > 0 Then dt.Rows.Add(i)
		Next
		' When no usable id remains, the database is not called and the caller gets an empty table
		' with this name and no columns.
		If dt.Rows.Count = 0 Then Return New DataTable("doc_itemDocumento_desc")
		' DbType has no member for table-valued parameters. The parameter is therefore added as
		' Object and then cast to SqlParameter to set Structured and the server type name. The
		' cast holds only while the Database is a SQL Server one.
		v_db.AddInParameter(v_dbcm, "@p_ids", DbType.Object, dt)
		Dim p As System.Data.SqlClient.SqlParameter = CType(v_dbcm.Parameters("@p_ids"), System.Data.SqlClient.SqlParameter)
		p.SqlDbType = SqlDbType.Structured
		p.TypeName = "dbo.typ_ids"
		' Unlike the other genealogy readers, this one sends the document id, user id and eid
		' unconditionally. A document id of 0 is sent as 0.
		v_db.AddInParameter(v_dbcm, "@p_idDocumento", DbType.Int32, p_int_idDocumento)
		v_db.AddInParameter(v_dbcm, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)

		Try
			v_ds = v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento_desc"
			' Only the first result set is returned.
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(String.Format("{0} : ", "f_dtt_obtenerGenealogiaItemDocumentoXSuperior_desc") & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Returns the uid set by the loading constructor or by the last f_strInsertar call. On an
	''' instance that had neither, it returns "".
	''' </summary>
	public function f_str_getUid() As String
		return m_str_uid
	End Function
	public function f_str_getEid() As String
		return m_str_eid
	End Function
	''' <summary>
	''' The user id given to the constructor, or 0 when the parameterless constructor was used.
	''' </summary>
	public function f_int_getIdUsuarioModifico() As Int32
		return m_int_id_usuario_modifico
	End Function

	''' <summary>
	''' Sets the acting user without reading any row, and insert, update and activate then send this
	''' id. Nothing is loaded, so a_int_id stays 0 until f_strInsertar.
	''' </summary>
	Public Sub New(p_int_idUsuarioModifico as int32)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub
	''' <summary>
	''' Loads one item by id. If the procedure returns no row, no error is raised: every field keeps
	''' its default and a_int_id stays 0, so callers must check the id. A column that comes back as
	''' DBNull also keeps its default. A column absent from the result set throws and is rethrown
	''' with the type name.
	''' </summary>
	Public Sub New(p_id As Int32, p_int_idUsuarioModifico as int32)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		Dim v_dtr As SqlDataReader = Nothing

		Dim v_dbcm As System.Data.Common.DbCommand
		' reg_doc_itemDocumento is called with @p_id only. The user id is stored on the instance
		' but not sent.
		v_dbcm = m_db.GetSqlStringCommand("reg_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, p_id)
		Try
			v_dtr = m_db.ExecuteReader(v_dbcm)
			' Only the first row is read. Any further rows are ignored and not checked for.
			If v_dtr.Read Then

				' a_ and m_ receive the same value, so an f_strActualizar right after loading
				' sends only the fields edited in between.
				If v_dtr("id").GetType().ToString() <> "System.DBNull" Then
					' The DBNull test compares the type name as text. The assignment then converts
					' the Object late-bound: a decimal 12.5 becomes the Double 12.5, while a value
					' that cannot convert throws and reaches the Catch.
					a_int_id = v_dtr("id")
					m_int_id = a_int_id
				End If
				' uid and eid are read only through f_str_getUid and f_str_getEid.
				If v_dtr("uid").GetType().ToString() <> "System.DBNull" Then
					m_str_uid = v_dtr("uid")
				End If
				If v_dtr("eid").GetType().ToString() <> "System.DBNull" Then
					m_str_eid = v_dtr("eid")
				End If
				If v_dtr("active").GetType().ToString() <> "System.DBNull" Then
					a_bol_active = v_dtr("active")
					m_bol_active = a_bol_active
				End If
				If v_dtr("itemDocumento").GetType().ToString() <> "System.DBNull" Then
					a_str_itemDocumento = v_dtr("itemDocumento")
					m_str_itemDocumento = a_str_itemDocumento
				End If
				If v_dtr("itemDocumento_codigo").GetType().ToString() <> "System.DBNull" Then
					a_str_itemDocumento_codigo = v_dtr("itemDocumento_codigo")
					m_str_itemDocumento_codigo = a_str_itemDocumento_codigo
				End If
				If v_dtr("detalle").GetType().ToString() <> "System.DBNull" Then
					a_str_detalle = v_dtr("detalle")
					m_str_detalle = a_str_detalle
				End If
				If v_dtr("horasOrdinales").GetType().ToString() <> "System.DBNull" Then
					a_dbl_horasOrdinales = v_dtr("horasOrdinales")
					m_dbl_horasOrdinales = a_dbl_horasOrdinales
				End If
				If v_dtr("horasFestivas").GetType().ToString() <> "System.DBNull" Then
					a_dbl_horasFestivas = v_dtr("horasFestivas")
					m_dbl_horasFestivas = a_dbl_horasFestivas
				End If
				If v_dtr("horasNocturnas").GetType().ToString() <> "System.DBNull" Then
					a_dbl_horasNocturnas = v_dtr("horasNocturnas")
					m_dbl_horasNocturnas = a_dbl_horasNocturnas
				End If
				If v_dtr("cantidadPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_cantidadPlaneado = v_dtr("cantidadPlaneado")
					m_dbl_cantidadPlaneado = a_dbl_cantidadPlaneado
				End If
				If v_dtr("cantidadEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_cantidadEjecutado = v_dtr("cantidadEjecutado")
					m_dbl_cantidadEjecutado = a_dbl_cantidadEjecutado
				End If
				If v_dtr("valorUnitarioPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_valorUnitarioPlaneado = v_dtr("valorUnitarioPlaneado")
					m_dbl_valorUnitarioPlaneado = a_dbl_valorUnitarioPlaneado
				End If
				If v_dtr("valorUnitarioEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_valorUnitarioEjecutado = v_dtr("valorUnitarioEjecutado")
					m_dbl_valorUnitarioEjecutado = a_dbl_valorUnitarioEjecutado
				End If
				If v_dtr("subtotalPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_subtotalPlaneado = v_dtr("subtotalPlaneado")
					m_dbl_subtotalPlaneado = a_dbl_subtotalPlaneado
				End If
				If v_dtr("subtotalEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_subtotalEjecutado = v_dtr("subtotalEjecutado")
					m_dbl_subtotalEjecutado = a_dbl_subtotalEjecutado
				End If
				If v_dtr("totalPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_totalPlaneado = v_dtr("totalPlaneado")
					m_dbl_totalPlaneado = a_dbl_totalPlaneado
				End If
				If v_dtr("totalEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_totalEjecutado = v_dtr("totalEjecutado")
					m_dbl_totalEjecutado = a_dbl_totalEjecutado
				End If
				If v_dtr("porciva").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porciva = v_dtr("porciva")
					m_dbl_porciva = a_dbl_porciva
				End If
				If v_dtr("ivaPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_ivaPlaneado = v_dtr("ivaPlaneado")
					m_dbl_ivaPlaneado = a_dbl_ivaPlaneado
				End If
				If v_dtr("ivaEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_ivaEjecutado = v_dtr("ivaEjecutado")
					m_dbl_ivaEjecutado = a_dbl_ivaEjecutado
				End If
				If v_dtr("porcdto").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcdto = v_dtr("porcdto")
					m_dbl_porcdto = a_dbl_porcdto
				End If
				If v_dtr("dtoPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_dtoPlaneado = v_dtr("dtoPlaneado")
					m_dbl_dtoPlaneado = a_dbl_dtoPlaneado
				End If
				If v_dtr("dtoEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_dtoEjecutado = v_dtr("dtoEjecutado")
					m_dbl_dtoEjecutado = a_dbl_dtoEjecutado
				End If
				If v_dtr("costear").GetType().ToString() <> "System.DBNull" Then
					a_bol_costear = v_dtr("costear")
					m_bol_costear = a_bol_costear
				End If
				If v_dtr("esUrgente").GetType().ToString() <> "System.DBNull" Then
					a_bol_esUrgente = v_dtr("esUrgente")
					m_bol_esUrgente = a_bol_esUrgente
				End If
				' A non-null date replaces the 1900-01-01 default in both copies, time part
				' included.
				If v_dtr("vencimientoGarantia_ff").GetType().ToString() <> "System.DBNull" Then
					a_dat_vencimientoGarantia_ff = v_dtr("vencimientoGarantia_ff")
					m_dat_vencimientoGarantia_ff = a_dat_vencimientoGarantia_ff
				End If
				If v_dtr("horasGarantia").GetType().ToString() <> "System.DBNull" Then
					a_dbl_horasGarantia = v_dtr("horasGarantia")
					m_dbl_horasGarantia = a_dbl_horasGarantia
				End If
				If v_dtr("porcentajeCliente").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcentajeCliente = v_dtr("porcentajeCliente")
					m_dbl_porcentajeCliente = a_dbl_porcentajeCliente
				End If
				If v_dtr("porcentajeDistribuidor").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcentajeDistribuidor = v_dtr("porcentajeDistribuidor")
					m_dbl_porcentajeDistribuidor = a_dbl_porcentajeDistribuidor
				End If
				If v_dtr("porcentajeFabricante").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcentajeFabricante = v_dtr("porcentajeFabricante")
					m_dbl_porcentajeFabricante = a_dbl_porcentajeFabricante
				End If
				If v_dtr("afectoInventario").GetType().ToString() <> "System.DBNull" Then
					a_bol_afectoInventario = v_dtr("afectoInventario")
					m_bol_afectoInventario = a_bol_afectoInventario
				End If
				If v_dtr("id_documento").GetType().ToString() <> "System.DBNull" Then
					a_int_id_documento = v_dtr("id_documento")
					m_int_id_documento = a_int_id_documento
				End If
				' id_itemDocumento is a column apart from id and is loaded, compared and sent on
				' its own. Setting one does not change the other.
				If v_dtr("id_itemDocumento").GetType().ToString() <> "System.DBNull" Then
					a_int_id_itemDocumento = v_dtr("id_itemDocumento")
					m_int_id_itemDocumento = a_int_id_itemDocumento
				End If
				If v_dtr("id_centroCosto").GetType().ToString() <> "System.DBNull" Then
					a_int_id_centroCosto = v_dtr("id_centroCosto")
					m_int_id_centroCosto = a_int_id_centroCosto
				End If
				If v_dtr("id_catalogo").GetType().ToString() <> "System.DBNull" Then
					a_int_id_catalogo = v_dtr("id_catalogo")
					m_int_id_catalogo = a_int_id_catalogo
				End If
				If v_dtr("id_bodega").GetType().ToString() <> "System.DBNull" Then
					a_int_id_bodega = v_dtr("id_bodega")
					m_int_id_bodega = a_int_id_bodega
				End If
				If v_dtr("id_incoterm").GetType().ToString() <> "System.DBNull" Then
					a_int_id_incoterm = v_dtr("id_incoterm")
					m_int_id_incoterm = a_int_id_incoterm
				End If
				If v_dtr("id_itemDocumento_superior").GetType().ToString() <> "System.DBNull" Then
					a_int_id_itemDocumento_superior = v_dtr("id_itemDocumento_superior")
					m_int_id_itemDocumento_superior = a_int_id_itemDocumento_superior
				End If
				If v_dtr("costoPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_costoPlaneado = v_dtr("costoPlaneado")
					m_dbl_costoPlaneado = a_dbl_costoPlaneado
				End If
				If v_dtr("costoEjecutado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_costoEjecutado = v_dtr("costoEjecutado")
					m_dbl_costoEjecutado = a_dbl_costoEjecutado
				End If
				If v_dtr("id_listaprecio").GetType().ToString() <> "System.DBNull" Then
					a_int_id_listaprecio = v_dtr("id_listaprecio")
					m_int_id_listaprecio = a_int_id_listaprecio
				End If
				If v_dtr("vrbase").GetType().ToString() <> "System.DBNull" Then
					a_dbl_vrbase = v_dtr("vrbase")
					m_dbl_vrbase = a_dbl_vrbase
				End If
				If v_dtr("vrenlista").GetType().ToString() <> "System.DBNull" Then
					a_dbl_vrenlista = v_dtr("vrenlista")
					m_dbl_vrenlista = a_dbl_vrenlista
				End If
				If v_dtr("porcdescuento").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcdescuento = v_dtr("porcdescuento")
					m_dbl_porcdescuento = a_dbl_porcdescuento
				End If
				If v_dtr("cantAuxiliar").GetType().ToString() <> "System.DBNull" Then
					a_dbl_cantAuxiliar = v_dtr("cantAuxiliar")
					m_dbl_cantAuxiliar = a_dbl_cantAuxiliar
				End If
				If v_dtr("porcentajeMargen").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcentajeMargen = v_dtr("porcentajeMargen")
					m_dbl_porcentajeMargen = a_dbl_porcentajeMargen
				End If
				If v_dtr("margenPlaneado").GetType().ToString() <> "System.DBNull" Then
					a_dbl_margenPlaneado = v_dtr("margenPlaneado")
					m_dbl_margenPlaneado = a_dbl_margenPlaneado
				End If
				If v_dtr("orden").GetType().ToString() <> "System.DBNull" Then
					a_int_orden = v_dtr("orden")
					m_int_orden = a_int_orden
				End If
				' This is the last column read. The _aux names are not read here and stay empty
				' until f_str_enlazarAuxiliares runs.
				If v_dtr("id_opcion").GetType().ToString() <> "System.DBNull" Then
					a_int_id_opcion = v_dtr("id_opcion")
					m_int_id_opcion = a_int_id_opcion
				End If

			End If
		Catch ex As Exception
			' The reader is closed before rethrowing. The Finally checks IsClosed, so it does not
			' close the reader a second time.
			If v_dtr IsNot Nothing Then
				If Not v_dtr.IsClosed Then
					v_dtr.Close()
				End If
			End If
			' The rethrown message carries the type name and "- New". The original exception is
			' not attached as the inner exception.
			Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
		Finally
			If v_dtr IsNot Nothing Then
				If Not v_dtr.IsClosed Then
					v_dtr.Close()
				End If
			End If
		End Try
	End Sub

	''' <summary>
	''' Returns an empty string on success and the exception text on failure. The m_ snapshot is
	''' assigned only in the loading constructor, so after a successful call it still holds the
	''' loaded values, and a later call compares against those. On an instance that was never
	''' loaded, a_ and m_ start with the same defaults, so only fields moved off their defaults are
	''' sent.
	''' </summary>
	Public Function f_strActualizar( _
		Optional ByVal p_trn As Common.DbTransaction = Nothing _
		) As String
		Dim v_int_filas_act As Integer
		Dim v_str_resultado As String = ""

		Dim v_dbcm As System.Data.Common.DbCommand
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		' upd_doc_itemDocumento receives @p_id, only the changed fields, and the acting user. Its
		' field parameters therefore need defaults, or SQL Server rejects a call that leaves one
		' out.
		v_dbcm = m_db.GetSqlStringCommand("upd_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure
		' @p_id is always a_int_id, which is 0 on an instance that was never loaded or inserted.
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, a_int_id)
		' Only fields whose a_ value differs from the m_ snapshot become parameters. An unchanged
		' field is left out of the call, so its column is left to whatever the stored procedure
		' does with a missing parameter. Doubles are compared exactly: a value computed as 0.1 +
		' 0.2 differs from a loaded 0.3 and is sent.
		If a_bol_active <> m_bol_active Then
			m_db.AddInParameter(v_dbcm, "@p_active", DbType.Boolean, a_bol_active)
		End If
		' VB string comparison treats Nothing as equal to "". Setting a_str_itemDocumento to
		' Nothing when the snapshot holds "" therefore sends nothing.
		If a_str_itemDocumento <> m_str_itemDocumento Then
			m_db.AddInParameter(v_dbcm, "@p_itemDocumento", DbType.String, a_str_itemDocumento)
		End If
		If a_str_itemDocumento_codigo <> m_str_itemDocumento_codigo Then
			m_db.AddInParameter(v_dbcm, "@p_itemDocumento_codigo", DbType.String, a_str_itemDocumento_codigo)
		End If
		If a_str_detalle <> m_str_detalle Then
			m_db.AddInParameter(v_dbcm, "@p_detalle", DbType.String, a_str_detalle)
		End If
		' Example: horasOrdinales loaded as 8 and then set to 8.5 sends @p_horasOrdinales 8.5.
		' Setting it back to 8 before the call sends nothing for it.
		If a_dbl_horasOrdinales <> m_dbl_horasOrdinales Then
			m_db.AddInParameter(v_dbcm, "@p_horasOrdinales", DbType.Double, a_dbl_horasOrdinales)
		End If
		If a_dbl_horasFestivas <> m_dbl_horasFestivas Then
			m_db.AddInParameter(v_dbcm, "@p_horasFestivas", DbType.Double, a_dbl_horasFestivas)
		End If
		If a_dbl_horasNocturnas <> m_dbl_horasNocturnas Then
			m_db.AddInParameter(v_dbcm, "@p_horasNocturnas", DbType.Double, a_dbl_horasNocturnas)
		End If
		If a_dbl_cantidadPlaneado <> m_dbl_cantidadPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_cantidadPlaneado", DbType.Double, a_dbl_cantidadPlaneado)
		End If
		If a_dbl_cantidadEjecutado <> m_dbl_cantidadEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_cantidadEjecutado", DbType.Double, a_dbl_cantidadEjecutado)
		End If
		If a_dbl_valorUnitarioPlaneado <> m_dbl_valorUnitarioPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_valorUnitarioPlaneado", DbType.Double, a_dbl_valorUnitarioPlaneado)
		End If
		If a_dbl_valorUnitarioEjecutado <> m_dbl_valorUnitarioEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_valorUnitarioEjecutado", DbType.Double, a_dbl_valorUnitarioEjecutado)
		End If
		If a_dbl_subtotalPlaneado <> m_dbl_subtotalPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
		End If
		If a_dbl_subtotalEjecutado <> m_dbl_subtotalEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_subtotalEjecutado", DbType.Double, a_dbl_subtotalEjecutado)
		End If
		If a_dbl_totalPlaneado <> m_dbl_totalPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
		End If
		If a_dbl_totalEjecutado <> m_dbl_totalEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_totalEjecutado", DbType.Double, a_dbl_totalEjecutado)
		End If
		If a_dbl_porciva <> m_dbl_porciva Then
			m_db.AddInParameter(v_dbcm, "@p_porciva", DbType.Double, a_dbl_porciva)
		End If
		If a_dbl_ivaPlaneado <> m_dbl_ivaPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
		End If
		If a_dbl_ivaEjecutado <> m_dbl_ivaEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_ivaEjecutado", DbType.Double, a_dbl_ivaEjecutado)
		End If
		If a_dbl_porcdto <> m_dbl_porcdto Then
			m_db.AddInParameter(v_dbcm, "@p_porcdto", DbType.Double, a_dbl_porcdto)
		End If
		If a_dbl_dtoPlaneado <> m_dbl_dtoPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_dtoPlaneado", DbType.Double, a_dbl_dtoPlaneado)
		End If
		If a_dbl_dtoEjecutado <> m_dbl_dtoEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_dtoEjecutado", DbType.Double, a_dbl_dtoEjecutado)
		End If
		If a_bol_costear <> m_bol_costear Then
			m_db.AddInParameter(v_dbcm, "@p_costear", DbType.Boolean, a_bol_costear)
		End If
		If a_bol_esUrgente <> m_bol_esUrgente Then
			m_db.AddInParameter(v_dbcm, "@p_esUrgente", DbType.Boolean, a_bol_esUrgente)
		End If
		' The comparison includes the time part. The same day at a different time counts as a
		' change and is sent.
		If a_dat_vencimientoGarantia_ff <> m_dat_vencimientoGarantia_ff Then
			m_db.AddInParameter(v_dbcm, "@p_vencimientoGarantia_ff", DbType.DateTime, a_dat_vencimientoGarantia_ff)
		End If
		If a_dbl_horasGarantia <> m_dbl_horasGarantia Then
			m_db.AddInParameter(v_dbcm, "@p_horasGarantia", DbType.Double, a_dbl_horasGarantia)
		End If
		' On a never-loaded instance this stays out unless a_dbl_porcentajeCliente moved off 100,
		' because both copies start at 100.
		If a_dbl_porcentajeCliente <> m_dbl_porcentajeCliente Then
			m_db.AddInParameter(v_dbcm, "@p_porcentajeCliente", DbType.Double, a_dbl_porcentajeCliente)
		End If
		If a_dbl_porcentajeDistribuidor <> m_dbl_porcentajeDistribuidor Then
			m_db.AddInParameter(v_dbcm, "@p_porcentajeDistribuidor", DbType.Double, a_dbl_porcentajeDistribuidor)
		End If
		If a_dbl_porcentajeFabricante <> m_dbl_porcentajeFabricante Then
			m_db.AddInParameter(v_dbcm, "@p_porcentajeFabricante", DbType.Double, a_dbl_porcentajeFabricante)
		End If
		If a_bol_afectoInventario <> m_bol_afectoInventario Then
			m_db.AddInParameter(v_dbcm, "@p_afectoInventario", DbType.Boolean, a_bol_afectoInventario)
		End If
		' Setting an id back to 0 from a loaded value counts as a change and sends 0. What 0 means
		' for the column is up to upd_doc_itemDocumento.
		If a_int_id_documento <> m_int_id_documento Then
			m_db.AddInParameter(v_dbcm, "@p_id_documento", DbType.Int32, a_int_id_documento)
		End If
		If a_int_id_itemDocumento <> m_int_id_itemDocumento Then
			m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
		End If
		If a_int_id_centroCosto <> m_int_id_centroCosto Then
			m_db.AddInParameter(v_dbcm, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)
		End If
		If a_int_id_catalogo <> m_int_id_catalogo Then
			m_db.AddInParameter(v_dbcm, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
		End If
		If a_int_id_bodega <> m_int_id_bodega Then
			m_db.AddInParameter(v_dbcm, "@p_id_bodega", DbType.Int32, a_int_id_bodega)
		End If
		If a_int_id_incoterm <> m_int_id_incoterm Then
			m_db.AddInParameter(v_dbcm, "@p_id_incoterm", DbType.Int32, a_int_id_incoterm)
		End If
		If a_int_id_itemDocumento_superior <> m_int_id_itemDocumento_superior Then
			m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento_superior", DbType.Int32, a_int_id_itemDocumento_superior)
		End If
		If a_dbl_costoPlaneado <> m_dbl_costoPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
		End If
		If a_dbl_costoEjecutado <> m_dbl_costoEjecutado Then
			m_db.AddInParameter(v_dbcm, "@p_costoEjecutado", DbType.Double, a_dbl_costoEjecutado)
		End If
		If a_int_id_listaprecio <> m_int_id_listaprecio Then
			m_db.AddInParameter(v_dbcm, "@p_id_listaprecio", DbType.Int32, a_int_id_listaprecio)
		End If
		If a_dbl_vrbase <> m_dbl_vrbase Then
			m_db.AddInParameter(v_dbcm, "@p_vrbase", DbType.Double, a_dbl_vrbase)
		End If
		If a_dbl_vrenlista <> m_dbl_vrenlista Then
			m_db.AddInParameter(v_dbcm, "@p_vrenlista", DbType.Double, a_dbl_vrenlista)
		End If
		If a_dbl_porcdescuento <> m_dbl_porcdescuento Then
			m_db.AddInParameter(v_dbcm, "@p_porcdescuento", DbType.Double, a_dbl_porcdescuento)
		End If
		' Both copies start at 1, so on a never-loaded instance only a value other than 1 is sent.
		If a_dbl_cantAuxiliar <> m_dbl_cantAuxiliar Then
			m_db.AddInParameter(v_dbcm, "@p_cantAuxiliar", DbType.Double, a_dbl_cantAuxiliar)
		End If
		If a_dbl_porcentajeMargen <> m_dbl_porcentajeMargen Then
			m_db.AddInParameter(v_dbcm, "@p_porcentajeMargen", DbType.Double, a_dbl_porcentajeMargen)
		End If
		If a_dbl_margenPlaneado <> m_dbl_margenPlaneado Then
			m_db.AddInParameter(v_dbcm, "@p_margenPlaneado", DbType.Double, a_dbl_margenPlaneado)
		End If
		If a_int_orden <> m_int_orden Then
			m_db.AddInParameter(v_dbcm, "@p_orden", DbType.Int32, a_int_orden)
		End If
		If a_int_id_opcion <> m_int_id_opcion Then
			m_db.AddInParameter(v_dbcm, "@p_id_opcion", DbType.Int32, a_int_id_opcion)
		End If

		' Always sent, even when no field changed. With the parameterless constructor this is 0.
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		' The affected-row count is not checked, so an id that matches no row still returns an
		' empty string.
		Try
			' With a transaction the command runs on that transaction's connection and commits or
			' rolls back with it. Without one, Enterprise Library opens and closes a connection
			' for this call alone.
			If p_trn IsNot Nothing Then
				v_int_filas_act = m_db.ExecuteNonQuery(v_dbcm, p_trn)
			Else
				v_int_filas_act = m_db.ExecuteNonQuery(v_dbcm)
			End If
		Catch ex As Exception
			' The raw message is returned with no method prefix, unlike f_strActivar.
			v_str_resultado = ex.Message
		End Try

		' Assigning to the function name sets the return value. An empty string means the call
		' raised no exception.
		f_strActualizar = v_str_resultado

	End Function
	''' <summary>
	''' Inserts every field regardless of the m_ snapshot and stores the new key in a_int_id.
	''' Returns an empty string on success, a fixed message when the procedure returns no row, or
	''' the exception text.
	''' </summary>
	Public Function f_strInsertar( _
			 ByVal p_str_uid As String, _
			 ByVal p_str_eid As String, _
		Optional ByVal p_trn As Common.DbTransaction = Nothing _
		) As String

		' m_db is NonSerialized, so a serialized and restored instance arrives without a Database.
		' This method rebuilds it if it is still missing.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If

		' Insert reads a row back for the new key, so it uses a reader rather than the
		' ExecuteNonQuery that update and activate use.
		Dim v_dtr As SqlDataReader = Nothing

		Dim v_dbcm As System.Data.Common.DbCommand
		' ins_doc_itemDocumento receives every field below. A new column needs a parameter here as
		' well as its load and update steps.
		v_dbcm = m_db.GetSqlStringCommand("ins_doc_itemDocumento")
		Dim v_str_resultado As String = ""
		' uid and eid are stored on the instance before the call, so they keep these values even
		' when the insert fails.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid

		v_dbcm.CommandType = CommandType.StoredProcedure
		' The uid and eid stored just above are what f_str_getUid and f_str_getEid return
		' afterwards.
		m_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, m_str_eid)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento", DbType.String, a_str_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_codigo", DbType.String, a_str_itemDocumento_codigo)
		m_db.AddInParameter(v_dbcm, "@p_detalle", DbType.String, a_str_detalle)
		m_db.AddInParameter(v_dbcm, "@p_horasOrdinales", DbType.Double, a_dbl_horasOrdinales)
		m_db.AddInParameter(v_dbcm, "@p_horasFestivas", DbType.Double, a_dbl_horasFestivas)
		m_db.AddInParameter(v_dbcm, "@p_horasNocturnas", DbType.Double, a_dbl_horasNocturnas)
		m_db.AddInParameter(v_dbcm, "@p_cantidadPlaneado", DbType.Double, a_dbl_cantidadPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_cantidadEjecutado", DbType.Double, a_dbl_cantidadEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_valorUnitarioPlaneado", DbType.Double, a_dbl_valorUnitarioPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_valorUnitarioEjecutado", DbType.Double, a_dbl_valorUnitarioEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_subtotalEjecutado", DbType.Double, a_dbl_subtotalEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_totalEjecutado", DbType.Double, a_dbl_totalEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_porciva", DbType.Double, a_dbl_porciva)
		m_db.AddInParameter(v_dbcm, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_ivaEjecutado", DbType.Double, a_dbl_ivaEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_porcdto", DbType.Double, a_dbl_porcdto)
		m_db.AddInParameter(v_dbcm, "@p_dtoPlaneado", DbType.Double, a_dbl_dtoPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_dtoEjecutado", DbType.Double, a_dbl_dtoEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_costear", DbType.Boolean, a_bol_costear)
		m_db.AddInParameter(v_dbcm, "@p_esUrgente", DbType.Boolean, a_bol_esUrgente)
		m_db.AddInParameter(v_dbcm, "@p_vencimientoGarantia_ff", DbType.DateTime, a_dat_vencimientoGarantia_ff)
		m_db.AddInParameter(v_dbcm, "@p_horasGarantia", DbType.Double, a_dbl_horasGarantia)
		' Unless changed, porcentajeCliente is sent as 100 and cantAuxiliar, further down, as 1.
		m_db.AddInParameter(v_dbcm, "@p_porcentajeCliente", DbType.Double, a_dbl_porcentajeCliente)
		m_db.AddInParameter(v_dbcm, "@p_porcentajeDistribuidor", DbType.Double, a_dbl_porcentajeDistribuidor)
		m_db.AddInParameter(v_dbcm, "@p_porcentajeFabricante", DbType.Double, a_dbl_porcentajeFabricante)
		m_db.AddInParameter(v_dbcm, "@p_afectoInventario", DbType.Boolean, a_bol_afectoInventario)
		m_db.AddInParameter(v_dbcm, "@p_id_documento", DbType.Int32, a_int_id_documento)
		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)
		m_db.AddInParameter(v_dbcm, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
		m_db.AddInParameter(v_dbcm, "@p_id_bodega", DbType.Int32, a_int_id_bodega)
		m_db.AddInParameter(v_dbcm, "@p_id_incoterm", DbType.Int32, a_int_id_incoterm)
		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento_superior", DbType.Int32, a_int_id_itemDocumento_superior)
		m_db.AddInParameter(v_dbcm, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_costoEjecutado", DbType.Double, a_dbl_costoEjecutado)
		m_db.AddInParameter(v_dbcm, "@p_id_listaprecio", DbType.Int32, a_int_id_listaprecio)
		m_db.AddInParameter(v_dbcm, "@p_vrbase", DbType.Double, a_dbl_vrbase)
		m_db.AddInParameter(v_dbcm, "@p_vrenlista", DbType.Double, a_dbl_vrenlista)
		m_db.AddInParameter(v_dbcm, "@p_porcdescuento", DbType.Double, a_dbl_porcdescuento)
		m_db.AddInParameter(v_dbcm, "@p_cantAuxiliar", DbType.Double, a_dbl_cantAuxiliar)
		m_db.AddInParameter(v_dbcm, "@p_porcentajeMargen", DbType.Double, a_dbl_porcentajeMargen)
		m_db.AddInParameter(v_dbcm, "@p_margenPlaneado", DbType.Double, a_dbl_margenPlaneado)
		m_db.AddInParameter(v_dbcm, "@p_orden", DbType.Int32, a_int_orden)
		m_db.AddInParameter(v_dbcm, "@p_id_opcion", DbType.Int32, a_int_id_opcion)
		' The creating and the modifying user are both the user given to the constructor. An
		' instance from the parameterless constructor sends 0 for both.
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				' Inside a transaction, the reader occupies that connection until it is closed,
				' unless multiple active result sets are enabled. The Finally closes it on every
				' path, so the caller can run further commands on the transaction.
				v_dtr = m_db.ExecuteReader(v_dbcm, p_trn)
			Else
				v_dtr = m_db.ExecuteReader(v_dbcm)
			End If

			' The procedure must return the new key in a column named id on its first row. Only
			' a_int_id is set; m_int_id keeps its previous value.
			If v_dtr.Read Then
				' The id column is converted to Int32. A DBNull there throws, the Catch returns
				' its message, and a_int_id keeps its old value. The m_ snapshot is not refreshed
				' after insert either. A later f_strActualizar therefore sends each field that
				' differs from the snapshot: on a fresh instance, a cantidadPlaneado of 3 is sent
				' again.
				a_int_id = v_dtr("id")
			Else
				v_str_resultado = "No se insertó el registro"
			End If

		Catch ex As Exception
			' The raw message is returned with no prefix. By this point uid and eid have already
			' been stored on the instance.
			v_str_resultado = ex.Message
		Finally
			' Closing the reader also releases the connection Enterprise Library opened for it
			' when no transaction was passed.
			If v_dtr IsNot Nothing Then
				If Not v_dtr.IsClosed Then
					v_dtr.Close()
				End If
			End If
		End Try

		Return v_str_resultado
	End Function
	''' <summary>
	''' Sends the current a_bol_active whether or not it changed, unlike f_strActualizar. Returns an
	''' empty string on success or the message prefixed with the type and method name. The m_
	''' snapshot is not touched.
	''' </summary>
	Public Function f_strActivar( _
		Optional ByVal p_trn As Common.DbTransaction = Nothing _
		) As String
		Dim v_int_filas_act As Integer
		Dim v_str_resultado As String = ""

		Dim v_dbcm As System.Data.Common.DbCommand
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		' act_doc_itemDocumento receives only the id, the active flag and the acting user.
		v_dbcm = m_db.GetSqlStringCommand("act_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure
		' a_int_id is sent as it stands, so on an instance never loaded or inserted the call
		' targets id 0.
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(v_dbcm, "@p_active", DbType.Boolean, a_bol_active)

		m_db.AddInParameter(v_dbcm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				v_int_filas_act = m_db.ExecuteNonQuery(v_dbcm, p_trn)
			Else
				v_int_filas_act = m_db.ExecuteNonQuery(v_dbcm)
			End If
		Catch ex As Exception
			' Prefixed with the type and method name, unlike f_strActualizar, which returns the
			' bare message.
			v_str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
		End Try

		f_strActivar = v_str_resultado
	End Function
	''' <summary>
	''' Shared form of f_strActivar that needs no loaded instance. It returns an empty string on
	''' success or the exception text prefixed with the method name. p_trn may be Nothing.
	''' </summary>
	Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Int32, p_trn As Common.DbTransaction) As String
		Dim v_int_filas_act As Integer
		Dim v_str_resultado As String = ""

		Dim v_dbcm As System.Data.Common.DbCommand
		' Builds its own Database, so the activation reads no instance state.
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		v_dbcm = v_db.GetSqlStringCommand("act_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure
		' CInt of a non-numeric id throws here, before the Try, so that case reaches the caller as
		' an exception instead of a returned message.
		v_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, CInt(p_int_id))
		' Only the exact string "0" deactivates. "1", "", "false" and any other text all send
		' True.
		v_db.AddInParameter(v_dbcm, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

		' The user id is sent as given, 0 included.
		v_db.AddInParameter(v_dbcm, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
		Try
			If p_trn IsNot Nothing Then
				v_int_filas_act = v_db.ExecuteNonQuery(v_dbcm, p_trn)
			Else
				v_int_filas_act = v_db.ExecuteNonQuery(v_dbcm)
			End If
		Catch ex As Exception
			' The prefix starts with " - " and carries no type name.
			v_str_resultado = " - f_strActivarXID : " & ex.Message
		End Try

		Return v_str_resultado
	End Function
	Public Shared Function f_dttdoc_itemDocumentos( _
                          p_str_filtro As String, _
                          p_str_orden As String, _
                          p_str_campos As String, _
                          p_str_eid as String _
                            ) As DataTable
        Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			v_dbcm = v_db.GetSqlStringCommand("sel_doc_itemDocumentos")
		Else
			v_dbcm = v_db.GetSqlStringCommand("sel_doc_itemDocumentos_m")
			v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		If p_str_filtro <> "" Then
			v_db.AddInParameter(v_dbcm, "@p_filtro", DbType.String, p_str_filtro)
		End If
		If p_str_orden <> "" Then
			v_db.AddInParameter(v_dbcm, "@p_orden", DbType.String, p_str_orden)
		End If
		If p_str_campos <> "" Then
			v_db.AddInParameter(v_dbcm, "@p_campos", DbType.String, p_str_campos)
		End If
		Try
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			return v_ds.Tables(0)
		Catch ex As Exception
			' Any failure, including a procedure that returns no result set, is rethrown with the
			' method name as prefix.
			Throw New Exception("f_dttdoc_itemDocumentos : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' eid picks the procedure the same way as f_dttdoc_itemDocumentos, with no filtering
	''' parameters.
	''' </summary>
	Public Shared Function f_dttListadoc_itemDocumentos(p_str_eid as String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		Dim v_db as Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			v_dbcm = v_db.GetSqlStringCommand("lis_doc_itemDocumentos")
		Else
			v_dbcm = v_db.GetSqlStringCommand("lis_doc_itemDocumentos_m")
			v_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		Try
			v_ds=v_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListadoc_itemDocumentos : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Fills the _aux text fields for the current a_int_id. They are set only when the procedure
	''' returns exactly one table with one row; otherwise they keep their previous values and no
	''' error is raised. A DBNull in any of these columns fails the conversion to String and is
	''' rethrown with the type name.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		' reg_doc_itemDocumento_aux is keyed by @p_id, the same key the loading procedure uses.
		v_dbcm = m_db.GetSqlStringCommand("reg_doc_itemDocumento_aux")
		v_dbcm.CommandType = CommandType.StoredProcedure

		' a_int_id is read at call time, so the item must be loaded or inserted first. With 0, the
		' procedure is called for id 0.
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, a_int_id)
		Try
			v_ds = m_db.ExecuteDataSet(v_dbcm)
			' AndAlso stops before Rows is touched when no table came back. A second result set
			' also skips the assignment.
			If v_ds.Tables.Count = 1 AndAlso v_ds.Tables(0).Rows.Count = 1 Then
				' Each column is read by name and converted to String. A missing column throws
				' just as a DBNull does.
				a_str_documento_aux = v_ds.Tables(0).Rows(0)("documento")
				a_str_itemDocumento_aux = v_ds.Tables(0).Rows(0)("itemDocumento")
				a_str_centroCosto_aux = v_ds.Tables(0).Rows(0)("centroCosto")
				a_str_catalogo_aux = v_ds.Tables(0).Rows(0)("catalogo")
				a_str_bodega_aux = v_ds.Tables(0).Rows(0)("bodega")
				a_str_incoterm_aux = v_ds.Tables(0).Rows(0)("incoterm")
				a_str_itemDocumento_superior_aux = v_ds.Tables(0).Rows(0)("itemDocumento_superior")
				a_str_listaprecio_aux = v_ds.Tables(0).Rows(0)("listaprecio")
				a_str_opcion_aux = v_ds.Tables(0).Rows(0)("opcion")
			End If
		Catch ex As Exception
			' Every failure, conversion included, is rethrown with the type and method name; no
			' _aux field is rolled back to its earlier value.
			Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try
	End Sub
	Public Function f_dtt_tarifas(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_esXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_esXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			' The message prefix f_dtttarifa differs from the method name, so search for that text
			' when tracing an error back here.
			Throw New Exception(me.GetType.Name & " - f_dtttarifa : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_doc_pendienteDocumento_doc_itemDocumentosXitemDocumento pair.
	''' Errors carry the prefix f_dttpendienteDocumento_doc_itemDocumento.
	''' </summary>
	Public Function f_dtt_pendienteDocumento_doc_itemDocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_pendienteDocumento_doc_itemDocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_pendienteDocumento_doc_itemDocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttpendienteDocumento_doc_itemDocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_alq_detalleLiquidacionesXitemDocumento pair. Errors carry the
	''' prefix f_dttdetalleLiquidacion.
	''' </summary>
	Public Function f_dtt_detalleLiquidaciones(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_alq_detalleLiquidacionesXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_alq_detalleLiquidacionesXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdetalleLiquidacion : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_doc_soporteItemDocumentosXitemDocumento pair. Errors carry the
	''' prefix f_dttsoporteItemDocumento.
	''' </summary>
	Public Function f_dtt_soporteItemDocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttsoporteItemDocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_gen_localizacion_itemDocumentosXitemDocumento pair. Errors carry
	''' the prefix f_dttlocalizacion_itemDocumento.
	''' </summary>
	Public Function f_dtt_localizacion_itemDocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttlocalizacion_itemDocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the procedure pair named below, whose names are sent exactly as written.
	''' Errors carry the prefix f_dttdocumento.ot_detalleGasto.
	''' </summary>
	Public Function f_dtt_documento_ot_detalleGastos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_gas_documento.ot_detalleGastosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_gas_documento.ot_detalleGastosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdocumento.ot_detalleGasto : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_equ_detallePagoAlquileresXitemDocumento pair. Errors carry the
	''' prefix f_dttdetallePagoAlquiler.
	''' </summary>
	Public Function f_dtt_detallePagoAlquileres(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdetallePagoAlquiler : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_equ_equipo_itemDocumentosXitemDocumento pair. Errors carry the
	''' prefix f_dttequipo_itemDocumento.
	''' </summary>
	Public Function f_dtt_equipo_itemDocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_equ_equipo_itemDocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_equ_equipo_itemDocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttequipo_itemDocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the procedure pair named below, whose names are sent exactly as written.
	''' Errors carry the prefix f_dttdocumento_catalogo.tempario.
	''' </summary>
	Public Function f_dtt_documento_catalogo_temparios(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_documento_catalogo.tempariosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_documento_catalogo.tempariosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdocumento_catalogo.tempario : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_doc_itemDocumentosXitemDocumento pair, keyed by this item's id.
	''' Errors carry the prefix f_dttitemDocumento.
	''' </summary>
	Public Function f_dtt_itemDocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttitemDocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern for the sel_alq_detallealquiler_itemdocumentosXitemDocumento pair. Errors carry
	''' the prefix f_dttdetallealquiler_itemdocumento.
	''' </summary>
	Public Function f_dtt_detallealquiler_itemdocumentos(p_str_eid As String) As DataTable
		Dim v_ds As New DataSet
		Dim v_dbcm As System.Data.Common.DbCommand

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			v_dbcm = m_db.GetSqlStringCommand("sel_alq_detallealquiler_itemdocumentosXitemDocumento")
		Else
			v_dbcm = m_db.GetSqlStringCommand("sel_alq_detallealquiler_itemdocumentosXitemDocumento_m")
			m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		End If
		v_dbcm.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, a_int_id)

		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			v_ds.Tables(0).TableName = "doc_itemDocumento"
			Return v_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdetallealquiler_itemdocumento : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Calls ins_doc_itemDocumento_aux with the given names and codes. The p_str_uid value is sent,
	''' not the instance uid.
	''' </summary>
	Public Function f_strActualizar_doc_itemDocumento_aux( _
	p_str_uid As String, _
	p_str_itemDocumento As String, _
		p_str_itemDocumento_codigo As String, _
	p_str_itemDocumento_documento_documento As String, _
		p_str_itemDocumento_documento_documento_codigo As String, _
 		p_int_itemDocumento_documento_documento_numero As Int32, _
	p_str_itemDocumento_centroCosto_centroCosto As String, _
		p_str_itemDocumento_centroCosto_centroCosto_codigo As String, _
	p_str_itemDocumento_catalogo_catalogo As String, _
		p_str_itemDocumento_catalogo_catalogo_codigo As String, _
	p_str_itemDocumento_bodega_bodega As String, _
		p_str_itemDocumento_bodega_bodega_codigo As String, _
	p_str_itemDocumento_incoterm_incoterm As String, _
		p_str_itemDocumento_incoterm_incoterm_codigo As String _
	) As String
		Dim v_ds As New DataSet
		Dim v_str_resultado As String = ""
		Dim v_dbcm As System.Data.Common.DbCommand
		' m_db is used as it stands, with no rebuild step. This method therefore needs an instance
		' whose m_db was set by a constructor.
		v_dbcm = m_db.GetSqlStringCommand("ins_doc_itemDocumento_aux")
		v_dbcm.CommandType = CommandType.StoredProcedure
		' Every argument is sent as given, empty strings and 0 included. None is read from the
		' instance fields.
		m_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento", DbType.String, p_str_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_codigo", DbType.String, p_str_itemDocumento_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento", DbType.String, p_str_itemDocumento_documento_documento)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento_codigo", DbType.String, p_str_itemDocumento_documento_documento_codigo)
		' The only numeric value among these parameters, sent as Int32.
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento_numero", DbType.Int32, p_int_itemDocumento_documento_documento_numero)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_centroCosto_centroCosto", DbType.String, p_str_itemDocumento_centroCosto_centroCosto)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_centroCosto_centroCosto_codigo", DbType.String, p_str_itemDocumento_centroCosto_centroCosto_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_catalogo_catalogo", DbType.String, p_str_itemDocumento_catalogo_catalogo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_catalogo_catalogo_codigo", DbType.String, p_str_itemDocumento_catalogo_catalogo_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_bodega_bodega", DbType.String, p_str_itemDocumento_bodega_bodega)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_bodega_bodega_codigo", DbType.String, p_str_itemDocumento_bodega_bodega_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_incoterm_incoterm", DbType.String, p_str_itemDocumento_incoterm_incoterm)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_incoterm_incoterm_codigo", DbType.String, p_str_itemDocumento_incoterm_incoterm_codigo)
		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			' Returns v_count from the first row of the last result set. On failure the exception
			' text comes back in the same string, so callers tell the two apart only by content.
			' An empty last result set throws and also comes back as text.
			v_str_resultado=v_ds.Tables(v_ds.Tables.Count-1).Rows(0)("v_count")
			' Disposed only on success. On failure the DataSet is left for the garbage collector.
			v_ds.Dispose()
		Catch ex As Exception
    	   v_str_resultado = ex.Message
		End Try
		return v_str_resultado
	End Function
	''' <summary>
	''' Sends the same procedure and the same fourteen parameters as
	''' f_strActualizar_doc_itemDocumento_aux, so the two methods behave identically for the same
	''' arguments.
	''' </summary>
	Public Function f_strInsertar_doc_itemDocumento_aux( _
	p_str_uid As String, _
	p_str_itemDocumento As String, _
		p_str_itemDocumento_codigo As String, _
	p_str_itemDocumento_documento_documento As String, _
		p_str_itemDocumento_documento_documento_codigo As String, _
 		p_int_itemDocumento_documento_documento_numero As Int32, _
	p_str_itemDocumento_centroCosto_centroCosto As String, _
		p_str_itemDocumento_centroCosto_centroCosto_codigo As String, _
	p_str_itemDocumento_catalogo_catalogo As String, _
		p_str_itemDocumento_catalogo_catalogo_codigo As String, _
	p_str_itemDocumento_bodega_bodega As String, _
		p_str_itemDocumento_bodega_bodega_codigo As String, _
	p_str_itemDocumento_incoterm_incoterm As String, _
		p_str_itemDocumento_incoterm_incoterm_codigo As String _
	) As String
		Dim v_ds As New DataSet
		Dim v_str_resultado As String = ""
		Dim v_dbcm As System.Data.Common.DbCommand
		' Like the update form, it uses m_db with no rebuild step, so the instance must come from
		' a constructor.
		v_dbcm = m_db.GetSqlStringCommand("ins_doc_itemDocumento_aux")
		v_dbcm.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento", DbType.String, p_str_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_codigo", DbType.String, p_str_itemDocumento_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento", DbType.String, p_str_itemDocumento_documento_documento)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento_codigo", DbType.String, p_str_itemDocumento_documento_documento_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_documento_documento_numero", DbType.Int32, p_int_itemDocumento_documento_documento_numero)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_centroCosto_centroCosto", DbType.String, p_str_itemDocumento_centroCosto_centroCosto)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_centroCosto_centroCosto_codigo", DbType.String, p_str_itemDocumento_centroCosto_centroCosto_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_catalogo_catalogo", DbType.String, p_str_itemDocumento_catalogo_catalogo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_catalogo_catalogo_codigo", DbType.String, p_str_itemDocumento_catalogo_catalogo_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_bodega_bodega", DbType.String, p_str_itemDocumento_bodega_bodega)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_bodega_bodega_codigo", DbType.String, p_str_itemDocumento_bodega_bodega_codigo)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_incoterm_incoterm", DbType.String, p_str_itemDocumento_incoterm_incoterm)
		m_db.AddInParameter(v_dbcm, "@p_itemDocumento_incoterm_incoterm_codigo", DbType.String, p_str_itemDocumento_incoterm_incoterm_codigo)
		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			' Same result contract as f_strActualizar_doc_itemDocumento_aux: v_count on success,
			' exception text on failure.
			v_str_resultado=v_ds.Tables(v_ds.Tables.Count-1).Rows(0)("v_count")
			v_ds.Dispose()
		Catch ex As Exception
    	   v_str_resultado = ex.Message
		End Try
		return v_str_resultado
	End Function
	''' <summary>
	''' Every value is passed in explicitly, including creator, modifier and creation date, and none
	''' is taken from the instance. The creation date is sent as a string, leaving its parsing to
	''' the procedure.
	''' </summary>
	Public Function f_strActualizar_doc_pendienteDocumento_doc_itemDocumento( _
	p_int_id As Int32, _
	p_str_uid As String, _
		p_str_eid As String, _
	p_int_id_usuario_modifico As Int32, _
	p_int_id_usuario_creo As Int32, _
	p_str_fechaCreacion As String, _
	p_str_pendienteDocumento_doc_itemDocumento As String, _
	p_int_id_pendienteDocumento As Int32, _
	p_int_id_itemDocumento As Int32 _
	) As String
		' Uses m_db with no rebuild step, like the _aux methods. It calls
		' ins_doc_pendienteDocumento_doc_itemDocumento with the caller's explicit values.
		Dim v_ds As New DataSet
		Dim v_str_resultado As String = ""
		Dim v_dbcm As System.Data.Common.DbCommand
		v_dbcm = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure
		' The id passed in is sent as @p_id. This instance's a_int_id plays no part, and the item
		' is whatever p_int_id_itemDocumento holds.
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		m_db.AddInParameter(v_dbcm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(v_dbcm, "@p_pendienteDocumento_doc_itemDocumento", DbType.String, p_str_pendienteDocumento_doc_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_id_pendienteDocumento", DbType.Int32, p_int_id_pendienteDocumento)
		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			' v_count from the last result set on success, exception text on failure, in the same
			' string.
			v_str_resultado=v_ds.Tables(v_ds.Tables.Count-1).Rows(0)("v_count")
			' Disposed only on success. On failure the DataSet is left for the garbage collector.
			v_ds.Dispose()
		Catch ex As Exception
    	   v_str_resultado = ex.Message
		End Try
		return v_str_resultado
	End Function
	''' <summary>
	''' Sends the same procedure and the same nine parameters as
	''' f_strActualizar_doc_pendienteDocumento_doc_itemDocumento, so the two behave identically for
	''' the same arguments.
	''' </summary>
	Public Function f_strInsertar_doc_pendienteDocumento_doc_itemDocumento( _
	p_int_id As Int32, _
	p_str_uid As String, _
		p_str_eid As String, _
	p_int_id_usuario_modifico As Int32, _
	p_int_id_usuario_creo As Int32, _
	p_str_fechaCreacion As String, _
	p_str_pendienteDocumento_doc_itemDocumento As String, _
	p_int_id_pendienteDocumento As Int32, _
	p_int_id_itemDocumento As Int32 _
	) As String
		Dim v_ds As New DataSet
		Dim v_str_resultado As String = ""
		Dim v_dbcm As System.Data.Common.DbCommand
		v_dbcm = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_doc_itemDocumento")
		v_dbcm.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(v_dbcm, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(v_dbcm, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_dbcm, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(v_dbcm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		m_db.AddInParameter(v_dbcm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(v_dbcm, "@p_pendienteDocumento_doc_itemDocumento", DbType.String, p_str_pendienteDocumento_doc_itemDocumento)
		m_db.AddInParameter(v_dbcm, "@p_id_pendienteDocumento", DbType.Int32, p_int_id_pendienteDocumento)
		m_db.AddInParameter(v_dbcm, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
		Try
			v_ds=m_db.ExecuteDataSet(v_dbcm)
			' Same result contract as above: v_count on success, exception text on failure.
			v_str_resultado=v_ds.Tables(v_ds.Tables.Count-1).Rows(0)("v_count")
			v_ds.Dispose()
		Catch ex As Exception
    	   ' The raw message is returned in the same string that carries v_count on success.
    	   v_str_resultado = ex.Message
		End Try
		return v_str_resultado
	End Function
End Class
End Namespace
