/*
 * Request body naming a stored procedure and its string key/value parameters. parametros has no
 * default, so it may be null.
 */
using System.Collections.Generic;

namespace SAMMAPI.Models.Request
{
    public class EjecutarSpRequest
    {
        public string nombreSp { get; set; }   
        public List<ParametroSpRequest> parametros { get; set; }
    }

    public class ParametroSpRequest
    {
        public string clave { get; set; }
        public string valor { get; set; }
    }
}
