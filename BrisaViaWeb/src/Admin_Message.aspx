<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Message.aspx.vb" Inherits="BrisaVia.Web.Admin_Message" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>公告</title></head>
<body>
<h3>发布公告</h3>
<p><a href="Admin_MessageList.aspx">公告列表</a></p>
<% If Val(Request.QueryString("ID")) = 0 Then %>
<form method="get" action="Admin_Message.aspx">
  发给会员ID <input type="text" name="UserID" value="<%= Val(Request.QueryString("UserID")) %>" size="6" /> <input type="submit" value="指定" /> (0 为全部会员)
</form>
<% End If %>
<form id="BrisaViaForm" runat="server">
<table>
  <tr><td>接收会员</td><td><asp:Label ID="M_UserName" runat="server" /></td></tr>
  <tr><td>标题</td><td><asp:TextBox ID="M_Title" runat="server" Columns="50" /></td></tr>
  <tr><td>内容</td><td><asp:TextBox ID="M_Text" runat="server" TextMode="MultiLine" Rows="8" Columns="60" /></td></tr>
  <tr><td>排序</td><td><asp:TextBox ID="M_OrderID" runat="server" Columns="6" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="提交" /></td></tr>
</table>
</form>
</body>
</html>
