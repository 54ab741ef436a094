/*
 * Supplies the Swashbuckle sample for attaching a file: an AdjuntoDTO with a fresh GUID
 * identificador, an id_programacion, an id_ot written as a string, and one file with a description
 * and base64 content.
 */
using System;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicios.Examples
{
    public class AdjuntoRequestExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new AdjuntoDTO
            {
                identificador = Guid.NewGuid().ToString(),
                id_programacion = 9917,
                id_ot = "7046",
                archivo = new AutoGuardarArchivoAdjuntoDTO
                {
                    descripcion = "Imagen soporte",
                    base64 = "iVBORw0KGgoAAAANSUhEUgAA..."
                }
            };
        }
    }
}
