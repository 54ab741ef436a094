/*
 * Lists rows of a master table through samcore.Miscelanea.f_jar_listarForanea. Input is either a
 * table, a filter and dynamic filters, or a JSON request carrying tabla, filtro and identador. For
 * the "equipo" and "sucursal" tables, when Seguridad reports the user as an authenticated client
 * third party, the caller's filter is first checked by f_bln_parentesisBalanceados and then
 * narrowed to that party's id_tercero. Other tables and non-client users pass the filter through
 * unchanged.
 */
namespace Controllers.Maestros
{
    using System;
    using System.Collections.Generic;
    using SAMMAPI.Models.Response;
    using Controllers.Miscelanea;
    using System.Web.Http;
    using Controllers.Seguridad;
    using System.Web;
    using capadatos;
    using Newtonsoft.Json.Linq;
    using Swashbuckle.Swagger.Annotations;
    using samcore;
    using samm_logica;

    public class Maestro : IMaestro
    {
        #region constructor

        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        

        public int idTercero { get; set; }

        public Maestro(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        #endregion

        public string f_str_listarMaestro(string p_str_tabla, string p_str_filtro, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos)
        {
            string strResultado;
            samcore.Miscelanea mis = new samcore.Miscelanea(m_int_idUsuario, m_str_eid, m_str_uid);
            //si viene el parametro fil_ no se puede sobreescribir sino agregar para no perder los demas filtros
            if (!p_str_filtro.Trim().StartsWith("fil_"))
            {
                //solo se clientes pueden consultar su equipo o sucursales
                if (p_str_tabla == "equipo" || p_str_tabla == "sucursal")
                {
                    // A result above zero means the caller is a client; 0 or less leaves the
                    // filter as sent.
                    int t_int_idTercero = samm_logica.Seguridad.f_int_terceroClienteAutenticado(m_int_idUsuario, "01");
                    if (t_int_idTercero > 0)
                    {
                        if (!f_bln_parentesisBalanceados(p_str_filtro))
                        {
                            throw new ApplicationException("schema|El filtro no es valido");
                        }
                        // The caller's filter is wrapped in parentheses so an "or" inside it
                        // cannot reach past the id_tercero condition. For example, tercero 15 with
                        // "a=1 or b=2" becomes "id_tercero=15 and (a=1 or b=2)", and an empty
                        // filter becomes just "id_tercero=15".
                        p_str_filtro = "id_tercero=" + t_int_idTercero.ToString()
                            + (p_str_filtro == "" ? "" : " and (" + p_str_filtro + ")");
                    }
                }
            }

            strResultado = mis.f_jar_listarForanea(p_str_tabla, p_str_filtro, p_lst_filtrosDinamicos).ToString();

            return strResultado;
        }

        private static bool f_bln_parentesisBalanceados(string p_str_texto)
        {
            int t_int_nivel = 0;
            char t_chr_comilla = '\0';
            for (int t_int_i = 0; t_int_i < p_str_texto.Length; t_int_i++)
            {
                char t_chr_caracter = p_str_texto[t_int_i];
                // Takes up to two characters, so the last character is checked alone without
                // reading past the end.
                string t_str_par = p_str_texto.Substring(t_int_i, Math.Min(2, p_str_texto.Length - t_int_i));
                if (t_chr_comilla != '\0') { if (t_chr_caracter == t_chr_comilla) t_chr_comilla = '\0'; }
                else if (t_chr_caracter == '\'' || t_chr_caracter == '"' || t_chr_caracter == '`') t_chr_comilla = t_chr_caracter;
                else if (t_chr_caracter == '#' || t_str_par == "--" || t_str_par == "/*") return false;
                else if (t_chr_caracter == '(') t_int_nivel++;
                else if (t_chr_caracter == ')' && --t_int_nivel < 0) return false;
            }
            return t_int_nivel == 0 && t_chr_comilla == '\0';
        }

        public string f_str_listarMaestro(string p_str_request)
        {
            string strResultado;
            JObject obj_json = JObject.Parse(p_str_request);
            samcore.Miscelanea mis = new samcore.Miscelanea(m_int_idUsuario, m_str_eid, m_str_uid);
            string t_str_tabla = obj_json["tabla"].ToString();
            string t_str_filtro = obj_json["filtro"].ToString();
            char t_chr_identador;
            // char.TryParse fails on an empty or multi-character value, which is reported as a
            // "schema|" error.
            if (!char.TryParse(obj_json["identador"].ToString(), out t_chr_identador))
            {
                throw new ApplicationException("schema|El identador debe ser de un solo caracter");
            }
          

            //solo se clientes pueden consultar su equipo o sucursales
            if (t_str_tabla == "equipo" || t_str_tabla == "sucursal")
            {
                int t_int_idTercero = samm_logica.Seguridad.f_int_terceroClienteAutenticado(m_int_idUsuario, "01");
                if (t_int_idTercero > 0)
                {
                    if (!f_bln_parentesisBalanceados(t_str_filtro))
                    {
                        throw new ApplicationException("schema|El filtro no es valido");
                    }
                    t_str_filtro = "id_tercero=" + t_int_idTercero.ToString()
                        + (t_str_filtro == string.Empty ? string.Empty : " and (" + t_str_filtro + ")");
                }
            }

            strResultado = mis.f_jar_listarForanea(t_str_tabla, t_str_filtro, t_chr_identador).ToString();

            return strResultado;
        }



    }
}
