<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Login.aspx.vb" Inherits="BrisaVia.Web.Admin_Login" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>BrisaVia 后台登录</title></head>
<body>
<form id="Form2" runat="server">
<table>
  <tr><th colspan="2">后台管理登录</th></tr>
  <tr><td>用户名</td><td><asp:TextBox ID="UserName" runat="server" /></td></tr>
  <tr><td>密码</td><td><asp:TextBox ID="UserPass" runat="server" TextMode="Password" /></td></tr>
  <tr><td>验证码</td><td><asp:TextBox ID="Proof" runat="server" MaxLength="4" />
    <img src="CheckCode.ashx" alt="验证码" title="看不清？点击刷新" onclick="this.src='CheckCode.ashx?'+Math.random()" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="登录" /></td></tr>
</table>
</form>
</body>
</html>
