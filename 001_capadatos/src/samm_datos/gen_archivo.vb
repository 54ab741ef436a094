Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Archivos adjuntos a un registro (tabla, idObjeto); el archivo está en
''' \archivos\&lt;tabla&gt;\&lt;idObjeto&gt;\&lt;archivo&gt; del sitio.
''' </summary>
<Serializable()> _
Public Class gen_archivo

    ''' <summary>
    ''' Un eid vacío usa el procedimiento sin _m; si no, el _m con el eid.
    ''' </summary>
    Public Shared Function f_dttgen_archivos(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_gen_archivos")
        Else
            dbcmd = db.GetSqlStringCommand("sel_gen_archivos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_archivos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' La ruta (columna ruta, relativa al sitio) de cada archivo del documento mientras el documento
    ''' está en el estado dado; ninguna si su estado es otro.
    ''' </summary>
    Public Shared Function f_dtt_obtenerArchivosXEstadoDocumento(ByVal p_int_idDocumento As Integer, ByVal p_str_estadoTipoDocumento_codigo As String, ByVal p_int_idUsuario As Integer) As DataTable
        Dim ds As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcmd As DbCommand = db.GetSqlStringCommand("sel_gen_archivosXEstadoDocumento")
        dbcmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcmd, "@p_id_documento", DbType.Int32, p_int_idDocumento)
        db.AddInParameter(dbcmd, "@p_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_codigo)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_obtenerArchivosXEstadoDocumento : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
