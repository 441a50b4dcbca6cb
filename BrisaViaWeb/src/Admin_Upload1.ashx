<%@ WebHandler Language="VB" CodeBehind="Admin_Upload1.ashx.vb" Class="BrisaVia.Web.Admin_Upload1" %>
