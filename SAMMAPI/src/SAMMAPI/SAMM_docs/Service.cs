namespace SAMMAPI.SAMM_docs {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_comentarioDocumentoCompletedEventHandler(object sender, f_str_comentarioDocumentoCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_comentarioDocumentosCompletedEventHandler(object sender, f_str_comentarioDocumentosCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_cambiarEstadoDocumentoCompletedEventHandler(object sender, f_str_cambiarEstadoDocumentoCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_cambiarEstadoDocumentosCompletedEventHandler(object sender, f_str_cambiarEstadoDocumentosCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_documentoCompletedEventHandler(object sender, f_str_documentoCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")]
    public delegate void f_str_documentosCompletedEventHandler(object sender, f_str_documentosCompletedEventArgs e);
}
