// Client proxy of the web site's report service (servicios/cli/info_sammWeb.asmx), the part that
// Service.cs lacks: the three report-path methods the API calls and the event-argument classes its
// delegates name. The address is set by the caller (Url) from the settings urlSAMMReportes/sitioSammWeb.
namespace SAMMAPI.SAMM_info {
    using System.ComponentModel;
    using System.Web.Services;
    using System.Web.Services.Protocols;

    [System.Web.Services.WebServiceBindingAttribute(Name="info_sammWebSoap", Namespace="http://tempuri.org/")]
    public partial class info_sammWeb : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>Path of the PDF of a general report; the reply is "link|path" when it was made.</summary>
        [SoapDocumentMethod("http://tempuri.org/f_str_pathReporteGeneral", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string f_str_pathReporteGeneral(string p_str_request, int p_int_idUsuario, string p_str_eid) {
            // Invoke sends the SOAP request synchronously to Url and blocks until the reply comes
            // back; the array items go out by position as this method's parameters, so their order
            // must match the signature.
            object[] results = this.Invoke("f_str_pathReporteGeneral", new object[] { p_str_request, p_int_idUsuario, p_str_eid });
            // Element 0 of the reply array is the return value, cast here to the path text.
            return ((string)(results[0]));
        }

        /// <summary>Path of the PDF of report p_int_idReporte for object p_int_idObjeto.</summary>
        [SoapDocumentMethod("http://tempuri.org/f_str_pathReporteById", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string f_str_pathReporteById(int p_int_idObjeto, int p_int_idReporte, string p_str_eid) {
            // Follows the same pattern for a report by object, sending the object id, report id
            // and eid in that order; a SOAP fault arrives as a SoapException thrown from Invoke.
            object[] results = this.Invoke("f_str_pathReporteById", new object[] { p_int_idObjeto, p_int_idReporte, p_str_eid });
            // The text is returned unchanged; any parsing of it is left to the caller.
            return ((string)(results[0]));
        }

        /// <summary>Path of the PDF of a document (report p_int_idReporte of document p_int_idDocumento).</summary>
        [SoapDocumentMethod("http://tempuri.org/f_str_pathReporteDocumento", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string f_str_pathReporteDocumento(int p_int_idDocumento, int p_int_idReporte, string p_str_eid) {
            // Document reports send the document id first, then the report id and eid; a failed
            // HTTP exchange surfaces as a WebException thrown from Invoke.
            object[] results = this.Invoke("f_str_pathReporteDocumento", new object[] { p_int_idDocumento, p_int_idReporte, p_str_eid });
            return ((string)(results[0]));
        }
    }

    public partial class f_str_pathReporteCompletedEventArgs : AsyncCompletedEventArgs {
        /// <summary>
        /// Holds the reply array as the service returned it, kept until Result is read.
        /// </summary>
        private object[] results;
        /// <summary>
        /// Internal, so only this assembly builds these arguments; exception and cancelled go to
        /// the base class, which Result consults before reading.
        /// </summary>
        internal f_str_pathReporteCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }
        /// <summary>
        /// RaiseExceptionIfNecessary throws first, with a TargetInvocationException wrapping the
        /// error or an InvalidOperationException when cancelled; otherwise Result gives element 0
        /// as the path string.
        /// </summary>
        public string Result { get { this.RaiseExceptionIfNecessary(); return ((string)(this.results[0])); } }
    }

    public partial class f_str_pathReporteDocumentoCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;
        /// <summary>
        /// Has the same layout as the class above, for the document path reply.
        /// </summary>
        internal f_str_pathReporteDocumentoCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }
        /// <summary>
        /// Check Error or Cancelled before reading this, or catch what it raises.
        /// </summary>
        public string Result { get { this.RaiseExceptionIfNecessary(); return ((string)(this.results[0])); } }
    }

    public partial class f_str_pathReporteGeneralCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;
        internal f_str_pathReporteGeneralCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }
        /// <summary>
        /// Gives element 0 of the general report reply only when the call ended without error or
        /// cancellation.
        /// </summary>
        public string Result { get { this.RaiseExceptionIfNecessary(); return ((string)(this.results[0])); } }
    }

    public partial class f_str_pathReporteByIdCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;
        internal f_str_pathReporteByIdCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }
        /// <summary>
        /// Behaves like the other Result properties: throws on error or cancellation, else returns
        /// the path text.
        /// </summary>
        public string Result { get { this.RaiseExceptionIfNecessary(); return ((string)(this.results[0])); } }
    }
}
