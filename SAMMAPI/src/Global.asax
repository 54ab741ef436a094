<%@ Application Codebehind="Global.asax.cs" Inherits="SAMMAPI.Global" Language="C#" %>
