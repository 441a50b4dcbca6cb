<%@ WebHandler Language="vb" CodeBehind="CheckCode.ashx.vb" Class="BrisaVia.Web.CheckCodeImage" %>
