<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_UserLogin.aspx.vb" Inherits="BrisaVia.Web.Admin_UserLogin" %>
