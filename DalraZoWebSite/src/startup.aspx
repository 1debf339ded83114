<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="startup.aspx.cs" Inherits="DalraZo.WebSite.startup" %>
