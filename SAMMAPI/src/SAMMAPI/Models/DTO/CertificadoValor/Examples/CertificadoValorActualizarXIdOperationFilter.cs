using Swashbuckle.Swagger;
using System.Collections.Generic;
using System.Web.Http.Description;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    /// <summary>
    /// Filtro de operación para actualizar el certificado valor por ID.
    /// </summary>
    public class CertificadoValorActualizarXIdOperationFilter : IOperationFilter
    {
        /// <summary>
        /// Rewrites only the update-by-ID action; every other operation passes through unchanged.
        /// If that action is renamed, this filter silently stops applying.
        /// </summary>
        public void Apply(Operation operation, SchemaRegistry schemaRegistry, ApiDescription apiDescription)
        {
            // Verifica si es la acción que actualiza por ID
            if (apiDescription.ActionDescriptor.ActionName != "f_actualizarCertificadoValorArchivoXId")
                return;

            // Forzar Swagger a soportar multipart/form-data
            operation.consumes = new List<string>
            {
                "multipart/form-data"
            };

            // Añadir parámetros correctos
            operation.parameters = new List<Parameter>
            {
                new Parameter
                {
                    // These parameters replace any the generator inferred, so the documented form
                    // shows just the path id and one required file field.
                    name = "id",
                    @in = "path",
                    type = "integer",
                    required = true
                },
                new Parameter
                {
                    name = "certificado_archivo",
                    @in = "formData",
                    type = "file",
                    required = true
                }
            };
        }
    }
}
