/*
 * Defines the submission shape for a technical service report. ReporteTecnicoDTO is the root and
 * holds the report body, its current and next schedule, and lists of checklist answers, parts,
 * activities, expenses, technicians, survey answers and mail ids. Every scalar declared here is
 * nullable or a string except in ActividadRTDTO, so an omitted field arrives as null rather than a
 * default. Dates, coordinates and the hour meter travel as strings.
 */
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Servicios
{
    public class ReporteTecnicoDTO
    {
        /// <summary>
        /// Text identifier; the samples fill it from Guid.NewGuid.
        /// </summary>
        public string identificador { get; set; }
        public int? id_programacion { get; set; }
        public int? id_ot { get; set; }
        public ReporteRTDTO reporte { get; set; }
        public ProgramacionRTDTO programacion { get; set; }
        public List<CheckListItemRTDTO> checkList { get; set; }
        public NuevaProgramacionRTDTO nuevaProgramacion { get; set; }
        public List<RepuestoPendienteRTDTO> repuestosPendientes { get; set; }
        public List<RepuestoEjecutadoRTDTO> repuestosEjecutados { get; set; }
        public List<ActividadRTDTO> actividades { get; set; }
        public List<DetalleGastoRTDTO> detalleGasto { get; set; }
        public List<TecnicoRTDTO> tecnicos { get; set; }
        public EvaluacionRTDTO evaluacion { get; set; }
        /// <summary>
        /// Plain integer ids, one per entry; the sample lists two.
        /// </summary>
        public List<int> reporteCorreo { get; set; }
    }

    public class ReporteRTDTO
    {
        public int? idmob { get; set; }
        public int? numero { get; set; }
        public string trabajos { get; set; }
        public string recomendaciones { get; set; }
        public string compromisos { get; set; }
        public string fechaFirma { get; set; }
        public FirmaRTDTO firma { get; set; }
        public bool? reporteTerminado { get; set; }
        /// <summary>
        /// Coordinates as text; the sample gives signed decimal degrees.
        /// </summary>
        public string longitude { get; set; }
        public string latitude { get; set; }
        /// <summary>
        /// A string, so a thirteen-digit reading like the sample's keeps every digit with no
        /// numeric range limit. EventoDTO holds its reading as a long instead.
        /// </summary>
        public string horometro { get; set; }
        public int? archivosAdjuntos { get; set; }
        public int? id_canalAtencion { get; set; }
        public int? id_estadoEquipo { get; set; }
    }

    public class FirmaRTDTO
    {
        public string firma { get; set; }
        public string formato { get; set; }
        public string codificacion { get; set; }
    }

    public class ProgramacionRTDTO
    {
        public int? reportetecnico { get; set; }
        public int? idmob { get; set; }
        public string inicio { get; set; }
        public int? idot { get; set; }
        /// <summary>
        /// Activity ids as strings, while ReporteTecnicoDTO.actividades carries them as ints
        /// together with durations.
        /// </summary>
        public List<string> actividad { get; set; }
        public double? duracion { get; set; }
    }

    public class NuevaProgramacionRTDTO
    {
        public string inicio { get; set; }
        public double? duracion { get; set; }
        public int? idot { get; set; }
    }

    public class CheckListItemRTDTO
    {
        public string texto { get; set; }
        public string id_opciones_seleccionadas { get; set; }
        /// <summary>
        /// Nullable entries, so the list itself can contain nulls.
        /// </summary>
        public List<int?> seleccionados { get; set; }
        public bool? fueraRango { get; set; }
        public bool? obligatorio { get; set; }
        public string seccion { get; set; }
        public bool? diligenciado { get; set; }
        public string item { get; set; }
        public int? id_lista { get; set; }
        public int? id { get; set; }
        public bool? __isSignAttr { get; set; }
        public string path { get; set; }
        public string description { get; set; }
    }

    public class RepuestoPendienteRTDTO
    {
        public string id { get; set; }
        public string codigo { get; set; }
        public string elemento { get; set; }
        public int? cantidad { get; set; }
        public int? idOpcion { get; set; }
        public int? idTipoPendiente { get; set; }
    }

    public class RepuestoEjecutadoRTDTO
    {
        public string codigo { get; set; }
        public string elemento { get; set; }
        public int? cantidad { get; set; }
        public int? id_catalogo { get; set; }
        public int? id_bodega { get; set; }
        public int? id_centroCosto { get; set; }
    }

    public class ActividadRTDTO
    {
        public int id { get; set; }
        /// <summary>
        /// Not nullable, so an omitted duracion or id deserializes as 0 rather than null.
        /// </summary>
        public double duracion { get; set; }
        public int orden { get; set; }
    }

    /// <summary>
    /// Adds only the image to the expense fields inherited from Documentos.DetalleGastoBaseDTO.
    /// </summary>
    public class DetalleGastoRTDTO : Documentos.DetalleGastoBaseDTO
    {
        public ImagenRTDTO imagen { get; set; }
    }

    public class ImagenRTDTO
    {
        /// <summary>
        /// Image content as base64 text. The extension is given separately, and the sample writes
        /// it without a leading dot.
        /// </summary>
        public string base64 { get; set; }
        public string extension { get; set; }
    }

    public class TecnicoRTDTO
    {
        public int? id { get; set; }
        public string opcion { get; set; }
        public string codigo { get; set; }
    }

    public class EvaluacionRTDTO
    {
        public string personaEncuestada { get; set; }
        public string observaciones { get; set; }
        public List<RespuestaRTDTO> respuestas { get; set; }
    }

    public class RespuestaRTDTO
    {
        public int? id_pregunta { get; set; }
        public int? id_opcionRespuesta { get; set; }
    }
}
