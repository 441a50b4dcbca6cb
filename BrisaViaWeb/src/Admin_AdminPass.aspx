<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_AdminPass.aspx.vb" Inherits="BrisaVia.Web.Admin_AdminPass" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>修改密码</title></head>
<body>
<h3>修改用户名和密码</h3>
<form id="BrisaViaForm" runat="server">
<table>
  <tr><td>用户名</td><td><asp:TextBox ID="UserName" runat="server" /></td></tr>
  <tr><td>新密码</td><td><asp:TextBox ID="UserPass" runat="server" TextMode="Password" /> 不修改请留空</td></tr>
  <tr><td>确认密码</td><td><asp:TextBox ID="oPass" runat="server" TextMode="Password" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="修改" OnClientClick="if(document.getElementById('UserPass').value!=document.getElementById('oPass').value){alert('两次密码不一致');return false;}" /></td></tr>
</table>
</form>
</body>
</html>
