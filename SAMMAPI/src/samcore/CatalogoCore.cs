/*
 * Inserts and updates catalogue items of the subtypes repuesto, equipo, actividad, tempario,
 * producto and otro, and reads a few catalogue lists. Each add method builds an empty subtype
 * object and hands it, with its insert method as a delegate, to f_str_agregar. Each update method
 * first resolves codigoInventario in the subtype's view and loads the item when found, then hands
 * it with its update method to f_str_actualizar. The two shared helpers map the JSON with
 * MapeoJson and turn a FormatException into the reply, so every subtype reports errors the same
 * way. The object goes back through the ref argument even when nothing is written.
 */
using System;
using System.Data;
using System.Data.Common;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Catalogue items of every subtype. Adding makes a new item of the subtype from the JSON
    /// record; updating finds the item of the subtype by codigoInventario, loads it and writes the keys the record
    /// carries over it. The subtype procedures write the cat_catalogo row and the subtype row
    /// together.
    /// </summary>
    internal class CatalogoCore : ICatalogo
    {
        /// <summary>
        /// The user id goes to every object built here. uid and eid go to inserts, and eid also
        /// filters the gasto list.
        /// </summary>
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public CatalogoCore(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>
        /// The ref argument is replaced by a new object, and its insert method is passed so the
        /// shared helper calls it only after the mapping succeeds.
        /// </summary>
        public string f_str_agregarRepuesto(JObject p_job_registro, ref cat_catalogo_repuesto p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_repuesto(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarRepuesto(JObject p_job_registro, ref cat_catalogo_repuesto p_obj_registro)
        {
            // 0 means no item of this subtype has the code. The empty object built then has id 0,
            // which f_str_actualizar reports as noexist instead of writing.
            int t_int_id = f_int_idCatalogo(p_job_registro, "repuesto");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_repuesto(m_int_idUsuario) : new cat_catalogo_repuesto(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        /// <summary>
        /// The same add/update pattern as the repuesto pair; only the subtype class and its view
        /// differ.
        /// </summary>
        public string f_str_agregarEquipo(JObject p_job_registro, ref cat_catalogo_equipo p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_equipo(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarEquipo(JObject p_job_registro, ref cat_catalogo_equipo p_obj_registro)
        {
            // The subtype name picks both the view and its column prefix. For "equipo", the column
            // cat_catalogo_equipo_codigoInventario is searched in vw_cat_catalogo_equipo.
            int t_int_id = f_int_idCatalogo(p_job_registro, "equipo");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_equipo(m_int_idUsuario) : new cat_catalogo_equipo(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        public string f_str_agregarActividad(JObject p_job_registro, ref cat_catalogo_actividad p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_actividad(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarActividad(JObject p_job_registro, ref cat_catalogo_actividad p_obj_registro)
        {
            int t_int_id = f_int_idCatalogo(p_job_registro, "actividad");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_actividad(m_int_idUsuario) : new cat_catalogo_actividad(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        public string f_str_agregarTempario(JObject p_job_registro, ref cat_catalogo_tempario p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_tempario(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarTempario(JObject p_job_registro, ref cat_catalogo_tempario p_obj_registro)
        {
            int t_int_id = f_int_idCatalogo(p_job_registro, "tempario");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_tempario(m_int_idUsuario) : new cat_catalogo_tempario(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        public string f_str_agregarProducto(JObject p_job_registro, ref cat_catalogo_producto p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_producto(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarProducto(JObject p_job_registro, ref cat_catalogo_producto p_obj_registro)
        {
            int t_int_id = f_int_idCatalogo(p_job_registro, "producto");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_producto(m_int_idUsuario) : new cat_catalogo_producto(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        public string f_str_agregarOtro(JObject p_job_registro, ref cat_catalogo_otro p_obj_registro)
        {
            p_obj_registro = new cat_catalogo_otro(m_int_idUsuario);
            return f_str_agregar(p_job_registro, p_obj_registro, p_obj_registro.f_strInsertar);
        }

        public string f_str_actualizarOtro(JObject p_job_registro, ref cat_catalogo_otro p_obj_registro)
        {
            int t_int_id = f_int_idCatalogo(p_job_registro, "otro");
            p_obj_registro = t_int_id == 0 ? new cat_catalogo_otro(m_int_idUsuario) : new cat_catalogo_otro(t_int_id, m_int_idUsuario);
            return f_str_actualizar(p_job_registro, p_obj_registro, p_obj_registro.f_strActualizar);
        }

        /// <summary>
        /// Lists the active otro items ordered by their name column, with id, name and inventory
        /// code. The name column is bracketed because it contains a dot.
        /// </summary>
        public DataTable f_dtt_obtenerCatalogosGasto()
        {
            return cat_catalogo_otro.f_dttcat_catalogo_otros("active = 1", "[catalogo.otro]", "id, [catalogo.otro], cat_catalogo_otro_codigoInventario", m_str_eid);
        }

        /// <summary>
        /// Both overloads pass straight to cat_catalogo. This one filters by service type id and
        /// tercero id, and the other by service type code.
        /// </summary>
        public DataTable f_dtt_consultarCatalogoXTipoServicio(int p_int_idTipoServicio, int p_int_idTercero)
        {
            return cat_catalogo.f_dtt_catalogosXTipoServicio(p_int_idTipoServicio, p_int_idTercero);
        }

        public DataTable f_dtt_consultarCatalogoXTipoServicio(string p_str_codTipoServicio)
        {
            return cat_catalogo.f_dtt_catalogosXTipoServicio(p_str_codTipoServicio);
        }

        /// <summary>
        /// The insert delegate takes uid, eid and a transaction. The transaction is always passed
        /// as null here.
        /// </summary>
        private string f_str_agregar(JObject p_job_registro, cat_catalogo p_obj_registro, Func<string, string, DbTransaction, string> p_fun_insertar)
        {
            try
            {
                // Only a FormatException is turned into a reply; any other exception from the
                // mapping reaches the caller.
                MapeoJson.s_asignarCampos(p_job_registro, p_obj_registro);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_fun_insertar(m_str_uid, m_str_eid, null);
        }

        /// <summary>An item that is not there (a_int_id 0 after the lookup) is reported, not written.</summary>
        private string f_str_actualizar(JObject p_job_registro, cat_catalogo p_obj_registro, Func<DbTransaction, string> p_fun_actualizar)
        {
            if (p_obj_registro.a_int_id == 0)
                return "noexist|No existe el código de inventario " + f_str_codigoInventario(p_job_registro);
            try
            {
                // The mapping runs over the loaded item, so keys absent from the record keep the
                // values already loaded.
                MapeoJson.s_asignarCampos(p_job_registro, p_obj_registro);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            // The update is called with a null transaction.
            return p_fun_actualizar(null);
        }

        private int f_int_idCatalogo(JObject p_job_registro, string p_str_subtipo)
        {
            // The view search returns the id of the first matching row, or 0.
            return new ConsultaBD().f_int_buscarValor("cat_catalogo_" + p_str_subtipo + "_codigoInventario", f_str_codigoInventario(p_job_registro), "vw_cat_catalogo_" + p_str_subtipo);
        }

        private static string f_str_codigoInventario(JObject p_job_registro)
        {
            // The key is matched ignoring case, so "CodigoInventario" also works. A missing key
            // gives an empty code.
            return p_job_registro.GetValue("codigoInventario", StringComparison.OrdinalIgnoreCase)?.ToString() ?? "";
        }
    }
}
