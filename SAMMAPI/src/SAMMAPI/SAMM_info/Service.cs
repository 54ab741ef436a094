namespace SAMMAPI.SAMM_info {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")]
    public delegate void f_str_pathReporteCompletedEventHandler(object sender, f_str_pathReporteCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")]
    public delegate void f_str_pathReporteDocumentoCompletedEventHandler(object sender, f_str_pathReporteDocumentoCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")]
    public delegate void f_str_pathReporteGeneralCompletedEventHandler(object sender, f_str_pathReporteGeneralCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")]
    public delegate void f_str_pathReporteByIdCompletedEventHandler(object sender, f_str_pathReporteByIdCompletedEventArgs e);
}
