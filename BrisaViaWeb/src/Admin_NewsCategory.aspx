<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_NewsCategory.aspx.vb" Inherits="BrisaVia.Web.Admin_NewsCategory" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>新闻分类</title></head>
<body>
<h3><a href="Admin_NewsCategory.aspx">新闻分类</a><asp:Label ID="navIgation" runat="server" /></h3>
<form method="post" action="Admin_NewsCategory.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>分类名称</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><input name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_NewsCategory.aspx?TID=<%# Eval("T_ID") %>">下级分类</a>
<a href="Admin_NewsList.aspx?TID=<%# Eval("T_ID") %>">新闻</a>
<a href="Admin_NewsCategory.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('删除分类将同时删除其下级分类和新闻，确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<h4>添加分类</h4>
<form method="post" action="Admin_NewsCategory.aspx?act=add&amp;TID=<%= TID %>">
<input type="hidden" name="CountRows" value="4" />
<table>
<tr><th>分类名称</th><th>排序</th></tr>
<% For i As Integer = 0 To 4 %>
<tr><td><input name="Name_<%= i %>" /></td><td><input name="OrderID_<%= i %>" value="0" size="4" /></td></tr>
<% Next %>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
