/*
 * Gives Swagger a byte-array example for a ZIP response: the UTF-8 bytes of a fixed sentence.
 */
using Swashbuckle.Examples;
using System.Text;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    public class CertificadoValorZipExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return Encoding.UTF8.GetBytes("ZIP archive bytes are returned by the API at runtime.");
        }
    }
}
