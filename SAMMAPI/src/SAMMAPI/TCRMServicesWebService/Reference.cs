// Contract types of the exchange-rate (TCRM) SOAP service client, the part of the generated proxy
// that TcrmServicesInterfaceClient.cs lacks. Only tcrmResponse.value is read (Utilitario.s_actualizarTRM).
// The endpoint address is a setting: Web.config <system.serviceModel><client>.
namespace SAMMAPI.TCRMServicesWebService {

    /// <summary>
    /// ConfigurationName must equal the contract attribute of the endpoint entry in &lt;client&gt;;
    /// without a match the client finds no endpoint and throws InvalidOperationException.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/", ConfigurationName="TCRMServicesWebService.TcrmServicesInterface")]
    public interface TcrmServicesInterface {

        /// <summary>
        /// Action "" sends an empty SOAPAction and ReplyAction "*" accepts a reply of any action;
        /// SupportFaults lets XmlSerializer read SOAP faults as well.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SAMMAPI.TCRMServicesWebService.queryTCRMResponse queryTCRM(SAMMAPI.TCRMServicesWebService.queryTCRM request);

        /// <summary>
        /// Task-based twin of queryTCRM using the same message types; its task completes with the
        /// same response object.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<SAMMAPI.TCRMServicesWebService.queryTCRMResponse> queryTCRMAsync(SAMMAPI.TCRMServicesWebService.queryTCRM request);
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/")]
    public partial class tcrmResponse {

        /// <summary>
        /// A float keeps about seven significant digits, so a rate of 4123.456789 comes back near
        /// 4123.457; Unqualified means the element carries no namespace.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public float value { get; set; }
    }

    [System.ServiceModel.MessageContractAttribute(WrapperName="queryTCRM", WrapperNamespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/", IsWrapped=true)]
    public partial class queryTCRM {

        /// <summary>
        /// Sole body part, sent unqualified inside the queryTCRM wrapper as whatever text the
        /// caller sets.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/", Order=0)]
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tcrmQueryAssociatedDate;
    }

    [System.ServiceModel.MessageContractAttribute(WrapperName="queryTCRMResponse", WrapperNamespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/", IsWrapped=true)]
    public partial class queryTCRMResponse {

        /// <summary>
        /// The @ lets the keyword return serve as a field name, and the element is named return; a
        /// reply without it leaves this field null.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/", Order=0)]
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SAMMAPI.TCRMServicesWebService.tcrmResponse @return;
    }
}
