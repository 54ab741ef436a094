using System;

namespace samcore
{
    internal class UtilizacionServicios : IUtilizacionServicios
    {
        public int f_int_registrarPeticion(int p_int_idUsuario, string p_str_ip, string p_str_modulo, string p_str_nombre, string p_str_contenido)
        {
            throw new NotImplementedException();
        }

        public void s_marcarRespuestaPeticion(int IdDetallePeticion, bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "")
        {
            throw new NotImplementedException();
        }

        public void s_marcarRespuestaPeticion(bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "")
        {
            throw new NotImplementedException();
        }
    }
}
