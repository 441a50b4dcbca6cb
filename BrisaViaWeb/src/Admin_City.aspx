<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_City.aspx.vb" Inherits="BrisaVia.Web.Admin_City" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>城市管理</title></head>
<body>
<h3>城市管理</h3>
<form method="post" action="Admin_City.aspx?act=edit">
<table border="1">
  <tr><th>ID</th><th>城市名称</th><th>拼音</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><input type="hidden" name="ID" value="<%# Eval("T_ID") %>" /><%# Eval("T_ID") %></td>
  <td><input type="text" name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
  <td><input type="text" name="T_Py_<%# Eval("T_ID") %>" value="<%# Eval("T_Py") %>" /></td>
  <td><input type="text" name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
  <td><a href="Admin_City.aspx?act=del&amp;ID=<%# Eval("T_ID") %>" onclick="return confirm('删除城市将同时删除该城市的酒店和景点，确定删除?')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<h4>添加城市</h4>
<form method="post" action="Admin_City.aspx?act=add">
<input type="hidden" name="CountRows" value="4" />
<table>
  <tr><th>城市名称</th><th>拼音</th><th>排序</th></tr>
<% For i As Integer = 0 To 4 %>
  <tr><td><input type="text" name="Name_<%= i %>" /></td><td><input type="text" name="Py_<%= i %>" /></td><td><input type="text" name="OrderID_<%= i %>" value="0" size="4" /></td></tr>
<% Next %>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
