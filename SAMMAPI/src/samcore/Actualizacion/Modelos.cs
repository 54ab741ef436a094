using System.Collections.Generic;
using Models.Miscelanea;

namespace samcore.Actualizacion
{
    /// <summary>Respuesta de la validación de versión de un cliente.</summary>
    public class ValidarVersionResponse
    {
        public DetalleVersionCliente DetalleVersionCliente { get; set; }
        public List<SolicitudesAcercaQUAVAVAN> SolicitudesAcercaQUAVAVAN { get; set; }
        public string VersionLiberada { get; set; }
    }

    /// <summary>Soporte de la licencia del cliente; cada valor va en Base64.</summary>
    public class DetalleVersionCliente
    {
        public string descripcionHorasDisponibles { get; set; }
        public string fechaVencimiento { get; set; }
        public string soporteActivo { get; set; }
    }

    /// <summary>Cambios de una versión.</summary>
    public class SolicitudesAcercaQUAVAVAN
    {
        public string version { get; set; }
        public List<string> cambio { get; set; }
    }

    /// <summary>Resultado de actualizar la base de datos, con el número de respuesta del envoltorio.</summary>
    public enum ResultadoActualizacionBD
    {
        exitoso = enu_tipoRespuestaWS.exitoso,
        error = enu_tipoRespuestaWS.aplicacion
    }
}
