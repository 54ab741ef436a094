/*
 * Internal contract that builds a document from a numeric request id.
 */
using System.Web;

namespace SAMMAPI.Controllers.Clientes
{
    interface IEspeciales
    {
        string f_str_crearDocumentoSELVIRO(int p_int_idSolicitud);
    }
}
