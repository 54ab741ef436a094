using System;
using System.Data;
using System.Data.Common;
using capadatos;
using capadatos.samm_datos;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace samm_logica
{
    /// <summary>Rules of the equipment's history: hour-meter readings, state changes and codes.</summary>
    public static class Equipo
    {
        /// <summary>Whether the equipment catalogue item keeps an hour meter (cat_catalogo.equipo manejaHorometro).</summary>
        public static bool f_bol_manejaHorometro(int p_int_idCatalogoEquipo)
        {
            return p_int_idCatalogoEquipo > 0 && new cat_catalogo_equipo(p_int_idCatalogoEquipo, 0).a_bol_manejaHorometro;
        }

        /// <summary>
        /// Empty when the reading fits the equipment's history: not negative, not below the reading
        /// taken before the date and not above the one taken after it; else the reason.
        /// </summary>
        public static string f_str_horometroValido(double p_dbl_horometro, int p_int_idEquipo, DateTime p_dat_fecha)
        {
            if (p_dbl_horometro < 0)
            {
                return "El horómetro no puede ser negativo";
            }
            string t_str_fecha = p_dat_fecha.ToString("yyyy-MM-dd HH:mm:ss");
            string t_str_base = $"active = 1 and id_equipo = {p_int_idEquipo} and id_tipoTrazabilidad = {(int)enu_trazabilidadTipo.HOROMETRO}";
            DataTable t_dtt_anterior = equ_trazabilidad.f_dttequ_trazabilidades(t_str_base + $" and fecha_ff <= '{t_str_fecha}'", "fecha_ff desc", "top 1 horometro", "");
            if (t_dtt_anterior.Rows.Count > 0 && p_dbl_horometro < Convert.ToDouble(t_dtt_anterior.Rows[0]["horometro"]))
            {
                return "El horómetro es menor que la lectura anterior";
            }
            DataTable t_dtt_siguiente = equ_trazabilidad.f_dttequ_trazabilidades(t_str_base + $" and fecha_ff > '{t_str_fecha}'", "fecha_ff", "top 1 horometro", "");
            if (t_dtt_siguiente.Rows.Count > 0 && p_dbl_horometro > Convert.ToDouble(t_dtt_siguiente.Rows[0]["horometro"]))
            {
                return "El horómetro es mayor que la lectura siguiente";
            }
            return string.Empty;
        }

        /// <summary>Whether the reading is the latest of the equipment, so it becomes its current hour meter.</summary>
        public static bool f_bln_esUltimoHorometro(equ_equipo p_obj_equipo, double p_dbl_horometro)
        {
            return p_dbl_horometro >= p_obj_equipo.a_dbl_horometroActual;
        }

        /// <summary>Records the movement and saves the equipment with it; empty text or the error.</summary>
        public static string f_str_regMovimiento(equ_trazabilidad p_obj_trazabilidad, equ_equipo p_obj_equipo, string p_str_uid, string p_str_eid)
        {
            string t_str_resultado = p_obj_trazabilidad.f_strInsertar(p_str_uid, p_str_eid, null);
            if (t_str_resultado != string.Empty)
            {
                return t_str_resultado;
            }
            return p_obj_equipo.f_strActualizar(null);
        }

        /// <summary>The code the procedure p_str_procedimiento composes for the equipment (first cell of its first row).</summary>
        public static string f_str_CMM(string p_str_idEquipo, string p_str_procedimiento)
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            DbCommand t_cmd_comando = db.GetSqlStringCommand(p_str_procedimiento);
            t_cmd_comando.CommandType = CommandType.StoredProcedure;
            db.AddInParameter(t_cmd_comando, "@p_idEquipo", DbType.Int32, int.Parse(p_str_idEquipo));
            DataTable t_dtt_datos = db.ExecuteDataSet(t_cmd_comando).Tables[0];
            return t_dtt_datos.Rows.Count == 0 ? string.Empty : t_dtt_datos.Rows[0][0].ToString();
        }
    }
}
