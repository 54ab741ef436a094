namespace SAMMAPI.TCRMServicesWebService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class TcrmServicesInterfaceClient : System.ServiceModel.ClientBase<SAMMAPI.TCRMServicesWebService.TcrmServicesInterface>, SAMMAPI.TCRMServicesWebService.TcrmServicesInterface {
        
        public TcrmServicesInterfaceClient() {
        }
        
        public TcrmServicesInterfaceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public TcrmServicesInterfaceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public TcrmServicesInterfaceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public TcrmServicesInterfaceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SAMMAPI.TCRMServicesWebService.queryTCRMResponse SAMMAPI.TCRMServicesWebService.TcrmServicesInterface.queryTCRM(SAMMAPI.TCRMServicesWebService.queryTCRM request) {
            return base.Channel.queryTCRM(request);
        }
        
        public SAMMAPI.TCRMServicesWebService.tcrmResponse queryTCRM(string tcrmQueryAssociatedDate) {
            SAMMAPI.TCRMServicesWebService.queryTCRM inValue = new SAMMAPI.TCRMServicesWebService.queryTCRM();
            inValue.tcrmQueryAssociatedDate = tcrmQueryAssociatedDate;
            SAMMAPI.TCRMServicesWebService.queryTCRMResponse retVal = ((SAMMAPI.TCRMServicesWebService.TcrmServicesInterface)(this)).queryTCRM(inValue);
            return retVal.@return;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<SAMMAPI.TCRMServicesWebService.queryTCRMResponse> SAMMAPI.TCRMServicesWebService.TcrmServicesInterface.queryTCRMAsync(SAMMAPI.TCRMServicesWebService.queryTCRM request) {
            return base.Channel.queryTCRMAsync(request);
        }
        
        public System.Threading.Tasks.Task<SAMMAPI.TCRMServicesWebService.queryTCRMResponse> queryTCRMAsync(string tcrmQueryAssociatedDate) {
            SAMMAPI.TCRMServicesWebService.queryTCRM inValue = new SAMMAPI.TCRMServicesWebService.queryTCRM();
            inValue.tcrmQueryAssociatedDate = tcrmQueryAssociatedDate;
            return ((SAMMAPI.TCRMServicesWebService.TcrmServicesInterface)(this)).queryTCRMAsync(inValue);
        }
    }
}
