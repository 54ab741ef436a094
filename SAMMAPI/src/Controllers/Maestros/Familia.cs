/*
 * Lists families as a JSON array of {id, familia, imagen} objects, one per row that
 * gen_familia.f_dttgen_familias returns for the user's eid, with each image read as base64 through
 * Archivo; an empty table gives "[]".
 */
namespace Controllers.Maestros
{
    using Controllers.Miscelanea;
    using Newtonsoft.Json.Linq;
    using samcore;
    using samm_logica;
    using System.Data;
    using System.Web.Configuration;
    using capadatos.samm_datos;

    public class Familia : IFamilia
    {
        #region constructor

        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        protected ConsultaBD a_consultaBD = new ConsultaBD();

        public Familia(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }
        #endregion

        public string f_str_obtenerFamilias()
        {
            string strResultado = "";
            JArray jsonV_resultado = new JArray();
       
            DataTable dttFamilias =  gen_familia.f_dttgen_familias("id_familia=0","familia_codigo","id,familia",m_str_eid);
            Archivo fileCargarArchivos = new Archivo(m_int_idUsuario,m_str_eid, m_str_uid);
            // Set once before the loop, since every image lookup below goes through this same
            // Archivo instance.
            fileCargarArchivos.PathSammweb = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            foreach (DataRow dtr in dttFamilias.Rows)
            {
                JObject objFamilia = new JObject();
                // The id is parsed so the JSON holds a number; a non-numeric id throws, and the
                // whole list fails.
                objFamilia.Add("id",int.Parse(dtr["id"].ToString()));
                objFamilia.Add("familia",dtr["familia"].ToString());
                // The image is looked up by the table name "gen_familia" and the same row id.
                objFamilia.Add("imagen",fileCargarArchivos.f_str_base64ArchivoPrincipal("gen_familia",int.Parse(dtr["id"].ToString())));
                jsonV_resultado.Add(objFamilia);
            }
            strResultado = jsonV_resultado.ToString();
            return strResultado;
        }
    }
}
