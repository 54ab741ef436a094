/*
 * Supplies the two-attribute list from AtributoExampleBuilder as the Swashbuckle sample for an
 * attribute list.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Equipo.Examples
{
    public class AtributoListExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return AtributoExampleBuilder.CrearListaBasica();
        }
    }
}
