using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace samcore
{
    /// <summary>Lecturas de procedimientos con parámetros, por la conexión de capadatos.</summary>
    internal static class ProcedimientoBD
    {
        /// <summary>Primera tabla que devuelve el procedimiento; los parámetros van en pares nombre, valor.</summary>
        public static DataTable f_dtt_ejecutar(string p_str_procedimiento, params object[] p_obj_parametros)
        {
            Database db = capadatos.conexion.CrearBaseDatos(new capadatos.conexion().f_str_cadenaConexion());
            DbCommand cmd = db.GetSqlStringCommand(p_str_procedimiento);
            cmd.CommandType = CommandType.StoredProcedure;
            for (int i = 0; i < p_obj_parametros.Length; i += 2)
            {
                object valor = p_obj_parametros[i + 1];
                db.AddInParameter(cmd, (string)p_obj_parametros[i], valor is int ? DbType.Int32 : DbType.String, valor);
            }
            return db.ExecuteDataSet(cmd).Tables[0];
        }
    }
}
