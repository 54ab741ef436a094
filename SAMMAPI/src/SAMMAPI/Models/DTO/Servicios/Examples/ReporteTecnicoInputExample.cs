/*
 * Supplies a complete ReporteTecnicoDTO as the Swashbuckle sample for submitting a technical
 * service report. It fills every nested part: report text and signature, schedule, checklist,
 * follow-up schedule, pending and used parts, activities, expenses, technicians and survey. The
 * object graph is rebuilt from literals on each GetExamples call, and identificador comes from
 * Guid.NewGuid, so it changes with every rendering.
 */
using System;
using System.Collections.Generic;
using SAMMAPI.Models.DTO.Servicios;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicios.Examples
{
    public class ReporteTecnicoInputExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // id_programacion, reporte.idmob, reporte.numero, programacion.reportetecnico and
            // programacion.idmob all hold the same number. id_ot matches programacion.idot and
            // nuevaProgramacion.idot. Together these show how the parts refer to one report and
            // one order. String fields carry formats the DTO does not enforce: fechaFirma uses
            // slashes with seconds, inicio uses dashes with minutes, and horometro is digits
            // inside a string.
            return new ReporteTecnicoDTO()
            {
                identificador = Guid.NewGuid().ToString(),
                id_programacion = 9917,
                id_ot = 7046,
                reporteCorreo = new List<int> { 10, 11 },
                reporte = new ReporteRTDTO()
                {
                    idmob = 9917,
                    numero = 9917,
                    trabajos = "Este texto por defecto...",
                    recomendaciones = "",
                    compromisos = "",
                    fechaFirma = "2026/03/26 09:02:31",
                    firma = new FirmaRTDTO()
                    {
                        firma = "iVBORw0KGgoAAAANSUhEUgAA...",
                        formato = "image/jpeg",
                        codificacion = "base64"
                    },
                    reporteTerminado = true,
                    longitude = "-122.406417",
                    latitude = "37.785834",
                    horometro = "1300000000002",
                    archivosAdjuntos = 0,
                    id_canalAtencion = 2,
                    id_estadoEquipo = 1,
                },
                programacion = new ProgramacionRTDTO()
                {
                    reportetecnico = 9917,
                    idmob = 9917,
                    inicio = "2026-03-24 08:00",
                    idot = 7046,
                    actividad = new List<string> { "1" },
                    duracion = 0.5,
                },
                checkList = new List<CheckListItemRTDTO>()
                {
                    new CheckListItemRTDTO()
                    {
                        // Checklist answer given as text, with diligenciado marking it as filled
                        // in. The selection fields seleccionados and id_opciones_seleccionadas
                        // stay null.
                        texto = "10",
                        obligatorio = true,
                        seccion = "Uno de cada uno 1",
                        diligenciado = true,
                        item = "Voltaje",
                        id_lista = 68,
                        id = 840,
                    }
                },
                nuevaProgramacion = new NuevaProgramacionRTDTO()
                {
                    inicio = "2026-03-24 08:00",
                    duracion = 1,
                    idot = 7046,
                },
                repuestosPendientes = new List<RepuestoPendienteRTDTO>()
                {
                    new RepuestoPendienteRTDTO()
                    {
                        // Pending part whose id is a string, unlike the integer catalog reference
                        // used by executed parts.
                        id = "25974",
                        codigo = "VA-019",
                        elemento = "MARCO VISOR...",
                        cantidad = 1,
                        idOpcion = 2,
                        idTipoPendiente = 1
                    }
                },
                repuestosEjecutados = new List<RepuestoEjecutadoRTDTO>()
                {
                    new RepuestoEjecutadoRTDTO()
                    {
                        // Used part, linked to other records through id_catalogo, id_bodega and
                        // id_centroCosto.
                        codigo = "TL-SF1005D",
                        elemento = "SWITCH...",
                        cantidad = 1,
                        id_catalogo = 25495,
                        id_bodega = 1,
                        id_centroCosto = 173
                    }
                },
                actividades = new List<ActividadRTDTO>()
                {
                    new ActividadRTDTO()
                    {
                        // Each activity carries its own orden, so list position and orden can
                        // differ; here id 3 comes first with orden 1. The two durations add up to
                        // 1.0, while programacion.duracion shows 0.5.
                        id = 3,
                        duracion = 0.5,
                        orden = 1
                    },
                    new ActividadRTDTO()
                    {
                        id = 1,
                        duracion = 0.5,
                        orden = 2
                    }
                },
                detalleGasto = new List<DetalleGastoRTDTO>()
                {
                    new DetalleGastoRTDTO()
                    {
                        // Every field here except imagen comes from DetalleGastoBaseDTO, since
                        // DetalleGastoRTDTO declares only imagen. fecha_ff takes a DateTime,
                        // unlike the string dates elsewhere in the report.
                        id = 1,
                        active = true,
                        detalleGasto = "Transporte",
                        detalleGasto_codigo = "TR-001",
                        fecha_ff = new DateTime(2026, 3, 26),
                        valor = 50000.00,
                        cantidad = 1,
                        id_gasto = 10,
                        gasto_aux = "Transporte urbano",
                        id_catalogo = 100,
                        catalogo_aux = "General",
                        id_documento_gasto = 200,
                        imagen = new ImagenRTDTO()
                        {
                            base64 = "iVBORw0KGgoAAAANSUhEUgAA...",
                            extension = "jpg"
                        }
                    }
                },
                tecnicos = new List<TecnicoRTDTO>()
                {
                    new TecnicoRTDTO()
                    {
                        // Technician entry with the same text in opcion and codigo.
                        id = 1,
                        opcion = "Superadministrador",
                        codigo = "Superadministrador"
                    }
                },
                evaluacion = new EvaluacionRTDTO()
                {
                    personaEncuestada = "Laura Gómez",
                    observaciones = "El Arequipa",
                    respuestas = new List<RespuestaRTDTO>()
                    {
                        new RespuestaRTDTO()
                        {
                            // Survey answer linking a question id to a chosen option id.
                            id_pregunta = 1,
                            id_opcionRespuesta = 1
                        }
                    }
                },
            };
        }
    }
}
