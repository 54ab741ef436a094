using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Servicios
{
    /// <summary>One attachment taken by the app while a service is open (autoguardado/adjunto).</summary>
    public class AdjuntoDTO
    {
        public string identificador { get; set; }
        public int id_programacion { get; set; }
        public string id_ot { get; set; }
        public AutoGuardarArchivoAdjuntoDTO archivo { get; set; }
    }

    /// <summary>An attached image: its text and its content in base64.</summary>
    public class AutoGuardarArchivoAdjuntoDTO
    {
        public string descripcion { get; set; }
        public string base64 { get; set; }
    }

    /// <summary>The attachments' autosave file ({identificador}att.txt): one node "adjuntos".</summary>
    public class AutoGuardarAdjuntosDTO
    {
        public AdjuntosDTO adjuntos { get; set; }
    }

    public class AdjuntosDTO
    {
        public string id_ot { get; set; }
        public string identificador { get; set; }
        public int id_programacion { get; set; }
        public List<AutoGuardarArchivoAdjuntoDTO> archivos { get; set; }
    }

    /// <summary>Body of actArcSer: one file of a service report.</summary>
    public class ActualizarArchivoServicioRequestDTO
    {
        public Adjuntos.ReporteServicioArchivoDTO reporteServicioArchivo { get; set; }
    }
}
