using System;
using System.Globalization;
using System.Reflection;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Copies the properties of a JSON record onto the a_ fields of a capadatos record. A property
    /// named like a column fills the field a_{tipo}_{columna}: "tercero_nit" fills a_str_tercero_nit
    /// and "id_zona" fills a_int_id_zona (case ignored). The key "id", the _aux display fields,
    /// unknown names, nulls and empty values are left alone.
    /// </summary>
    internal static class MapeoJson
    {
        internal static void s_asignarCampos(JObject p_job_registro, object p_obj_registro)
        {
            foreach (FieldInfo t_fld_campo in p_obj_registro.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!t_fld_campo.Name.StartsWith("a_") || t_fld_campo.Name.EndsWith("_aux")) continue;
                string t_str_nombre = t_fld_campo.Name.Substring(2);
                string t_str_columna = t_str_nombre.Substring(t_str_nombre.IndexOf('_') + 1);
                if (t_str_columna.Equals("id", StringComparison.OrdinalIgnoreCase)) continue;

                JToken t_jtk_valor = p_job_registro.GetValue(t_str_columna, StringComparison.OrdinalIgnoreCase);
                if (t_jtk_valor == null || t_jtk_valor.Type == JTokenType.Null || t_jtk_valor.ToString() == "") continue;

                t_fld_campo.SetValue(p_obj_registro, f_obj_convertir(t_jtk_valor, t_fld_campo.FieldType, t_str_columna));
            }
        }

        private static object f_obj_convertir(JToken p_jtk_valor, Type p_typ_destino, string p_str_columna)
        {
            string t_str_valor = p_jtk_valor.Type == JTokenType.Float ? Convert.ToString(((JValue)p_jtk_valor).Value, CultureInfo.InvariantCulture) : p_jtk_valor.ToString();
            try
            {
                if (p_typ_destino == typeof(string)) return t_str_valor;
                if (p_typ_destino == typeof(bool))
                {
                    if (t_str_valor == "1") return true;
                    if (t_str_valor == "0") return false;
                    return bool.Parse(t_str_valor);
                }
                if (p_typ_destino == typeof(DateTime)) return p_jtk_valor.Type == JTokenType.String && DateTime.TryParseExact(t_str_valor, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime t_dat_fecha) ? t_dat_fecha : p_jtk_valor.ToObject<DateTime>();
                return Convert.ChangeType(t_str_valor, p_typ_destino, CultureInfo.InvariantCulture);
            }
            catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is InvalidCastException)
            {
                throw new FormatException("schema|El valor '" + t_str_valor + "' del campo " + p_str_columna + " no es válido");
            }
        }
    }
}
