<%@ Application Codebehind="Global.asax.cs" Inherits="LorviNor.WebSite.Global" Language="C#" %>
