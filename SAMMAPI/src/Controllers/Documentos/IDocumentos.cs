/*
 * Declares document operations that mostly take the raw request body as text and return text: a
 * set of f_str_crear* members plus f_str_enviarDocumentos and f_str_confirmarDocumentos. The rest
 * are lookups keyed by an integer id or by a subtype or document-type code. f_str_consultarCampos
 * also takes name/value pairs as dynamic filters; because they come as a list rather than a
 * dictionary, the same key may appear more than once.
 */
using System.Collections.Generic;

namespace Controllers.Documentos
{
    internal interface IDocumentos
    {
        string f_str_crearSolicitud(string p_str_request);
        string f_str_crearEntrada(string p_str_request);
        string f_str_crearSalida(string p_str_request);
        string f_str_crearOT(string p_str_request);
        string f_str_crearCOT(string p_str_request);
        string f_str_crearGasto(string p_str_request);
        string f_str_enviarDocumentos(string p_str_request);
        string f_str_confirmarDocumentos(string p_str_request);
        string f_str_consultarCampos(string p_str_subtipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos);
        string f_str_consultarEvaluaciones(string p_str_subtipo);
        string f_str_bandejaServicios(int p_int_idProgramacion);
        string f_str_listaServicio(int p_int_idOT);
        string f_str_crearAlquiler(string p_str_request);
        string f_str_obtenerCotizacion(int p_int_idCot);
        string f_str_listarEquipos(int idOt);
        string f_str_crearOrdenCompra(string p_str_request);
        string f_str_obtenerFlujosTipoDocumento(string p_str_tipoDocumento);
    }
}
