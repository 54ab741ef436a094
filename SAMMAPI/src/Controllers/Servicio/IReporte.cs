/*
 * Declares request-text operations that return text, plus lookups by integer id.
 * f_str_actualizarArchivoServicio takes an optional flag that defaults to false.
 * f_str_autoguardarAdjunto differs from f_str_autoguardarAdjuntos by taking an AdjuntoDTO and
 * returning a BaseResponse.
 */
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Servicios;

namespace Controllers.Servicio
{
    internal interface IReporte
    {
        string f_str_actualizarArchivoServicio(string p_str_request, bool p_bol_esAutoguardado = false);
        string f_str_crearReporte(string p_str_request);
        string f_str_recibirServiciosCliente();
        string f_str_detalleServicio(int p_int_idReporte);
        string f_str_autoguardar(string p_str_request);
        string f_str_recibirFirmaServicios(string p_str_request);
        string f_str_autoguardarAdjuntos(string t_str_request);
        BaseResponse f_str_autoguardarAdjunto(AdjuntoDTO p_obj_autoGuardarAdjunto);
        string f_str_obtenerAutoguardadosXOT(int p_int_idOT);
    }
}
