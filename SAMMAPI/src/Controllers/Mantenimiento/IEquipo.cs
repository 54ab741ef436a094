/*
 * Declares request-text operations that return text, except f_job_registrarVariable and
 * f_job_guardarCaracteristica, which return a JObject. Lookups take a serial with a conForeignIds
 * switch, an integer id, or name/value pairs used as dynamic filters; f_str_consultarCampos takes
 * its id as a string.
 */
using Newtonsoft.Json.Linq;
using System.Collections.Generic;

namespace Controllers.Mantenimiento
{
    internal interface IEquipo
    {
        string f_str_crearEquipos(string p_str_request);
        string f_str_actualizarEquipos(string p_str_request);
        string f_str_consultarEquipo(string p_str_serial, bool conForeignIds);
        string f_str_consultarCampos(string p_idCatalogoEquipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos);
        string f_obtenerChecklistXEquipo(int p_int_idEquipo);
        string f_str_registrarEvento(string p_str_request);
        string f_str_consultarEventoCampos(List<KeyValuePair<string, string>> t_lst_filtrosDinamicos);
        JObject f_job_registrarVariable(string p_str_request);
        string f_str_configuracionVariables(int t_idEquipo);
        JObject f_job_guardarCaracteristica(string p_str_request);
        string f_str_listarEquipos(int id_usuario);
    }
}
