namespace SAMMAPI.Models.ReportService
{
    /// <summary>
    /// Base envelope for report endpoints, used alone when a call returns no data.
    /// </summary>
    public class ReportServiceBaseReponse
    {
        public string Status { get; set; }

        /// <summary>
        /// Códigos asociados al resultado 
        /// </summary>
        public int StatusCode { get; set; }

        /// <summary>
        /// Mensaje asociado al resultado retornado.
        /// Revisar diccionaro de datos en swagger, Api-Samples para información sobre los codigos y mensajes exactos.
        /// </summary>
        public string Message { get; set; }
    }
    /// <summary>
    /// Envelope for endpoints that return data; the inherited Status, StatusCode and Message fields
    /// are serialized next to Data, whose type is set per endpoint.
    /// </summary>
    public class ReportServiceBaseReponseWithData<T> : ReportServiceBaseReponse
    {
        /// <summary>
        /// Datos asociados al resultado retornado
        /// </summary>
        public T Data { get; set; }
    }
}
