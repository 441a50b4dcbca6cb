<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_TemplateEdit.aspx.vb" Inherits="BrisaVia.Web.Admin_TemplateEdit" ValidateRequest="false" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>编辑模板文件</title></head>
<body>
<h3><a href="Admin_Template.aspx">模板管理</a><asp:Label ID="navIgation" runat="server" /></h3>
<form id="BrisaViaForm" runat="server">
<asp:TextBox ID="T_Text" runat="server" TextMode="MultiLine" Rows="30" Columns="120" /><br />
<asp:Button ID="Button1" runat="server" Text="保存" /> (当前模板的 html 文件保存后立即重新生成)
</form>
</body>
</html>
