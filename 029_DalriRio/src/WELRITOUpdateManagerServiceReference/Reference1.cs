namespace DalriRio.WELRITOUpdateManagerServiceReference
{
    // CODEGEN: Generating message contract since the wrapper name (GetUpdatepathRequest) of message GetUpdatepathRequest does not match the default value (GetUpdatepath)
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetUpdatepath", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetUpdatepathRequest
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequestBody Body;
        
        public GetUpdatepathRequest()
        {
        }
        
        public GetUpdatepathRequest(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequestBody Body)
        {
            this.Body = Body;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetUpdatepathRequestBody
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public string FromPath;
        
        public GetUpdatepathRequestBody()
        {
        }
        
        public GetUpdatepathRequestBody(string FromPath)
        {
            this.FromPath = FromPath;
        }
    }
    
    // CODEGEN: Generating message contract since the wrapper name (GetUpdatepathResponse) of message GetUpdatepathResponse does not match the default value (GetUpdatepathResponse1)
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetUpdatepathResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetUpdatepathResponse
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponseBody Body;
        
        public GetUpdatepathResponse()
        {
        }
        
        public GetUpdatepathResponse(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponseBody Body)
        {
            this.Body = Body;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetUpdatepathResponseBody
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public string GetUpdatepathResult;
        
        public GetUpdatepathResponseBody()
        {
        }
        
        public GetUpdatepathResponseBody(string GetUpdatepathResult)
        {
            this.GetUpdatepathResult = GetUpdatepathResult;
        }
    }
    
    // CODEGEN: Generating message contract since the wrapper name (GetProductXMLRequest) of message GetProductXMLRequest does not match the default value (GetProductXML)
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetProductXML", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetProductXMLRequest
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequestBody Body;
        
        public GetProductXMLRequest()
        {
        }
        
        public GetProductXMLRequest(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequestBody Body)
        {
            this.Body = Body;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetProductXMLRequestBody
    {
        
        public GetProductXMLRequestBody()
        {
        }
    }
    
    // CODEGEN: Generating message contract since the wrapper name (GetProductXMLResponse) of message GetProductXMLResponse does not match the default value (GetProductXMLResponse1)
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetProductXMLResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetProductXMLResponse
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponseBody Body;
        
        public GetProductXMLResponse()
        {
        }
        
        public GetProductXMLResponse(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponseBody Body)
        {
            this.Body = Body;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetProductXMLResponseBody
    {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public string GetProductXMLResult;
        
        public GetProductXMLResponseBody()
        {
        }
        
        public GetProductXMLResponseBody(string GetProductXMLResult)
        {
            this.GetProductXMLResult = GetProductXMLResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap")]
    public interface WELRITOUpdateManagerServiceRefrenceSoap
    {
        
        // CODEGEN: Generating message contract since the wrapper name (GetUpdatepathRequest) of message GetUpdatepathRequest does not match the default value (GetUpdatepath)
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetUpdatepath", ReplyAction="*")]
        DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse GetUpdatepath(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetUpdatepath", ReplyAction="*")]
        System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse> GetUpdatepathAsync(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest request);
        
        // CODEGEN: Generating message contract since the wrapper name (GetProductXMLRequest) of message GetProductXMLRequest does not match the default value (GetProductXML)
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProductXML", ReplyAction="*")]
        DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse GetProductXML(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProductXML", ReplyAction="*")]
        System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse> GetProductXMLAsync(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest request);
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class WELRITOUpdateManagerServiceRefrenceSoapClient : System.ServiceModel.ClientBase<DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap>, DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap
    {
        public WELRITOUpdateManagerServiceRefrenceSoapClient()
        {
        }
        
        public WELRITOUpdateManagerServiceRefrenceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName)
        {
        }
        
        public WELRITOUpdateManagerServiceRefrenceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        public WELRITOUpdateManagerServiceRefrenceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        public WELRITOUpdateManagerServiceRefrenceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap.GetUpdatepath(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest request)
        {
            return base.Channel.GetUpdatepath(request);
        }
        
        public string GetUpdatepath(string FromPath)
        {
            DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest inValue = new DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest();
            inValue.Body = new DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequestBody();
            inValue.Body.FromPath = FromPath;
            DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse retVal = ((DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap)(this)).GetUpdatepath(inValue);
            return retVal.Body.GetUpdatepathResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse> DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap.GetUpdatepathAsync(DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest request)
        {
            return base.Channel.GetUpdatepathAsync(request);
        }
        
        public System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathResponse> GetUpdatepathAsync(string FromPath)
        {
            DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest inValue = new DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequest();
            inValue.Body = new DalriRio.WELRITOUpdateManagerServiceReference.GetUpdatepathRequestBody();
            inValue.Body.FromPath = FromPath;
            return ((DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap)(this)).GetUpdatepathAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap.GetProductXML(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest request)
        {
            return base.Channel.GetProductXML(request);
        }
        
        public string GetProductXML()
        {
            DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest inValue = new DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest();
            inValue.Body = new DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequestBody();
            DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse retVal = ((DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap)(this)).GetProductXML(inValue);
            return retVal.Body.GetProductXMLResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse> DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap.GetProductXMLAsync(DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest request)
        {
            return base.Channel.GetProductXMLAsync(request);
        }
        
        public System.Threading.Tasks.Task<DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLResponse> GetProductXMLAsync()
        {
            DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest inValue = new DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequest();
            inValue.Body = new DalriRio.WELRITOUpdateManagerServiceReference.GetProductXMLRequestBody();
            return ((DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoap)(this)).GetProductXMLAsync(inValue);
        }
    }
}
