/*
 * Supplies the Swashbuckle sample for updating a service-report file: an
 * ActualizarArchivoServicioRequestDTO wrapping one ReporteServicioArchivoDTO with its report ids,
 * a description and an image given as base64 text.
 */
using System;
using SAMMAPI.Models.DTO.Servicios.Adjuntos;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicios.Examples
{
    public class ActualizarArchivoServicioRequestExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // identificador comes from Guid.NewGuid, so each rendering shows a different value.
            // id_ot and id_programacion share one number in this sample.
            return new ActualizarArchivoServicioRequestDTO
            {
                reporteServicioArchivo = new ReporteServicioArchivoDTO()
                {
                    identificador = Guid.NewGuid().ToString(),
                    id_ot = 157460,
                    id_reporte = 9917,
                    id_programacion = 157460,
                    id_lista = 45,
                    id_atributo = 7659,
                    descripcion = "Fallo",
                    imagen = new ImagenReporteServicioDTO()
                    {
                        base64 = "iVBORw0KGgoAAAANSUhEUgAA...",
                    }
                }
            };
        }
    }
}
