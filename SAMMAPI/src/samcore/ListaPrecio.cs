/*
 * Writes price lists from a JSON record. Both methods find the row id by listaPrecio_codigo, build
 * a cat_listaPrecio (blank, or loaded by that id), and copy the record's columns onto it with
 * MapeoJson before writing. Adding inserts, or updates when the code already exists, while
 * updating refuses a code it cannot find. A value that does not convert returns its "schema|..."
 * message before anything is written.
 */
using System;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class ListaPrecio : IListaPrecio
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public ListaPrecio(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_agregarListaPrecio(JObject p_job_lista, out cat_listaPrecio p_cat_lista)
        {
            // An id of 0 is taken as "no list with this code".
            int t_int_id = f_int_idXcodigo(p_job_lista);
            p_cat_lista = t_int_id == 0 ? new cat_listaPrecio(m_int_idUsuario) : new cat_listaPrecio(t_int_id, m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_lista, p_cat_lista);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            // Insert needs uid and eid; update works from the loaded id alone.
            return t_int_id == 0 ? p_cat_lista.f_strInsertar(m_str_uid, m_str_eid) : p_cat_lista.f_strActualizar();
        }

        public string f_str_actualizarListaPrecio(JObject p_job_lista, out cat_listaPrecio p_cat_lista)
        {
            int t_int_id = f_int_idXcodigo(p_job_lista);
            if (t_int_id == 0)
            {
                p_cat_lista = new cat_listaPrecio(m_int_idUsuario);
                // The out parameter still gets a blank list, because it must be assigned on every
                // path.
                return "noexist|No existe la lista de precios " + p_job_lista["listaPrecio_codigo"];
            }
            p_cat_lista = new cat_listaPrecio(t_int_id, m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_lista, p_cat_lista);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_cat_lista.f_strActualizar();
        }

        private int f_int_idXcodigo(JObject p_job_lista)
        {
            // The ?. passes a null code when the record has no listaPrecio_codigo key.
            return new ConsultaBD().f_int_buscarValor("listaPrecio_codigo", p_job_lista["listaPrecio_codigo"]?.ToString(), "cat_listaPrecio");
        }
    }
}
