/*
 * Declares a wide set of text-returning members. Most lookups take an id passed as a string, a few
 * take integer ids, and several are parameterless lists, so callers may need to convert ids.
 * f_str_crearOT, f_str_reaperturaOT, f_str_crearSOL and f_str_aprobarOT take request text.
 * f_jar_obtenerSistemasXEquipo alone returns a JArray, built from an integer id.
 */
using Newtonsoft.Json.Linq;

namespace Controllers.Servicios.Melranor
{
    public interface IIngresoCall
    {
        string f_str_infoUsuario();
        string f_str_buscarEquipo(string p_str_request);
        string f_str_buscarOT(string p_str_request);
        string f_str_obtenerCabeceraEquipo(string id);
        string f_str_obtenerInfoBasica(string id);
        string f_str_obtenerInfoComponente(string id);
        string f_str_obtenerInfoPlanMtto(string id);
        string f_str_obtenerInfoServicios(string id);
        string f_str_obtenerInfoSolicitudes(string id);
        string f_str_obtenerTiposServicio();
        string f_str_obtenerTiposServicio(int id_tercero);
        string f_str_obtenerDepartamento();
        /// <summary>
        /// The two overloads differ only in parameter types, two integer ids versus one code
        /// string, so each call binds by argument type.
        /// </summary>
        string f_str_obtenerCatalogosOT(int p_int_idTipoServicio, int p_int_idTercero);
        string f_str_obtenerCatalogosOT(string codts);
        string f_str_obtenerCatalogosSOL();
        string f_str_obtenerAtributosOT(string id, string codOA);
        string f_str_obteneOpcionAtributosDpt(string id, string codOA);
        string f_str_obtenerActividades();
        string f_str_obtenerCasoSELVIRO(string idOT);
        string f_str_obtenerClientes();
        string f_str_crearOT(string t_str_request);
        string f_str_reaperturaOT(string t_str_request);
        string f_str_crearSOL(string t_str_request);
        string f_str_aprobarOT(string p_str_request);
        string f_str_inactivarEquipo(string id);
        string f_str_obtenerDetalleCamposOT();
        JArray f_jar_obtenerSistemasXEquipo(int p_int_idEquipo);
    }
}
