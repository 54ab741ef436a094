/*
 * Runs two generic stored procedures. sel_datosXtabla returns rows of a named table, and
 * sel_buscarValor returns the id of the row whose column matches a value. Each call builds its own
 * Database from a new conexion connection string, so an instance keeps no state between calls and
 * the services create one wherever they need it.
 */
using System.Data;
using System.Data.Common;
using capadatos;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace samcore
{
    /// <summary>
    /// Generic reads of any table: a filter, a list of columns and an order, as the sel_Xs
    /// readers of capadatos take them (procedures sel_datosXtabla and sel_buscarValor).
    /// </summary>
    public class ConsultaBD
    {
        public DataTable f_dtt_datosXtabla(string p_str_tabla, string p_str_filtro, string p_str_campos, string p_str_eid, string p_str_orden = "")
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            // Setting CommandType.StoredProcedure on the command makes the name run as a procedure
            // rather than as SQL text.
            DbCommand cmm_comando = db.GetSqlStringCommand("sel_datosXtabla");
            cmm_comando.CommandType = CommandType.StoredProcedure;
            db.AddInParameter(cmm_comando, "@p_tabla", DbType.String, p_str_tabla);
            // A null or empty filter, order, column list or eid is not sent at all, rather than
            // being sent as an empty string.
            if (!string.IsNullOrEmpty(p_str_filtro)) db.AddInParameter(cmm_comando, "@p_filtro", DbType.String, p_str_filtro);
            if (!string.IsNullOrEmpty(p_str_orden)) db.AddInParameter(cmm_comando, "@p_orden", DbType.String, p_str_orden);
            if (!string.IsNullOrEmpty(p_str_campos)) db.AddInParameter(cmm_comando, "@p_campos", DbType.String, p_str_campos);
            if (!string.IsNullOrEmpty(p_str_eid)) db.AddInParameter(cmm_comando, "@p_eid", DbType.String, p_str_eid);
            DataTable dtt_datos = db.ExecuteDataSet(cmm_comando).Tables[0];
            // ExecuteDataSet names its first table "Table"; it is renamed to the source table so
            // callers see the real name.
            dtt_datos.TableName = p_str_tabla;
            return dtt_datos;
        }

        /// <summary>Id of the first row of <paramref name="p_str_tabla"/> whose column equals the value; 0 when none.</summary>
        public int f_int_buscarValor(string p_str_campo, string p_str_valor, string p_str_tabla)
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            DbCommand cmm_comando = db.GetSqlStringCommand("sel_buscarValor");
            cmm_comando.CommandType = CommandType.StoredProcedure;
            db.AddInParameter(cmm_comando, "@p_tabla", DbType.String, p_str_tabla);
            db.AddInParameter(cmm_comando, "@p_campo", DbType.String, p_str_campo);
            db.AddInParameter(cmm_comando, "@p_valor", DbType.String, p_str_valor);
            DataTable dtt_datos = db.ExecuteDataSet(cmm_comando).Tables[0];
            // The procedure's result must carry an id column. When several rows match, only the
            // first is used.
            return dtt_datos.Rows.Count == 0 ? 0 : System.Convert.ToInt32(dtt_datos.Rows[0]["id"]);
        }
    }
}
