<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineTopics.aspx.vb" Inherits="BrisaVia.Web.Admin_LineTopics" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路主题</title></head>
<body>
<h3>线路主题</h3>
<form method="post" action="Admin_LineTopics.aspx?act=edit">
<table border="1">
  <tr><th>ID</th><th>主题名称</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
    <td><input type="text" name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
    <td><input type="text" name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
    <td><a href="Admin_LineTopics.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('删除主题将同时删除该主题下的所有线路，确定删除吗？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<h4>添加主题</h4>
<form method="post" action="Admin_LineTopics.aspx?act=add">
<input type="hidden" name="CountRows" value="2" />
<table>
  <tr><th>主题名称</th><th>排序</th></tr>
  <tr><td><input type="text" name="Name_0" /></td><td><input type="text" name="OrderID_0" value="0" size="4" /></td></tr>
  <tr><td><input type="text" name="Name_1" /></td><td><input type="text" name="OrderID_1" value="0" size="4" /></td></tr>
  <tr><td><input type="text" name="Name_2" /></td><td><input type="text" name="OrderID_2" value="0" size="4" /></td></tr>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
