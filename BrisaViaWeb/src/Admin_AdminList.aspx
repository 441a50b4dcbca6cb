<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_AdminList.aspx.vb" Inherits="BrisaVia.Web.Admin_AdminList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>管理员列表</title></head>
<body>
<h3>管理员列表</h3>
<p><a href="Admin_Admin.aspx">添加管理员</a></p>
<form method="get" action="Admin_AdminList.aspx">
  用户名 <input type="text" runat="server" id="Key" /> <input type="submit" value="搜索" />
</form>
<form method="get" action="Admin_AdminList.aspx">
<input type="hidden" name="act" value="del" />
<table border="1">
  <tr><th>选择</th><th>ID</th><th>用户名</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><input type="checkbox" name="ID" value="<%# Eval("A_ID") %>" /></td><td><%# Eval("A_ID") %></td><td><%# Eval("A_UserName") %></td>
  <td><a href="Admin_Admin.aspx?ID=<%# Eval("A_ID") %>">修改</a> <a href="Admin_AdminList.aspx?act=del&amp;ID=<%# Eval("A_ID") %>" onclick="return confirm('确定删除?')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="删除所选" onclick="return confirm('确定删除所选?')" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
