<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GetServerTime.aspx.cs" Inherits="DalraZo.WebSite.GetServerTime" %>
