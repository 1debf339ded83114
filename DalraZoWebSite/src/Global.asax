<%@ Application Codebehind="Global.asax.cs" Inherits="DalraZo.WebSite.Global" Language="C#" %>
