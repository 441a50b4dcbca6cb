<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineCategory.aspx.vb" Inherits="BrisaVia.Web.Admin_LineCategory" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路分类</title></head>
<body>
<h3><a href="Admin_LineCategory.aspx">线路分类</a><asp:Label ID="navIgation" runat="server" /></h3>
<% If TID > 0 Then %><p><a href="Admin_LineCategory.aspx?TID=<%= TPID %>">返回上一级</a></p><% End If %>
<form method="post" action="Admin_LineCategory.aspx?act=edit">
<table border="1">
  <tr><th>ID</th><th>分类名称</th><th>排序</th><th>热门</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
    <td><input type="text" name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
    <td><input type="text" name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
    <td><input type="checkbox" name="T_Top_<%# Eval("T_ID") %>" value="1"<%# IIf(Eval("T_Top") = 1, " checked=""checked""", "") %> /></td>
    <td><a href="Admin_LineCategory.aspx?TID=<%# Eval("T_ID") %>">子分类</a>
      <a href="Admin_LineList.aspx?TID1=<%# Eval("T_ID") %>">线路</a>
      <a href="Admin_LineCategory.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('删除分类将同时删除其子分类和分类下的所有线路，确定删除吗？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<h4>添加分类</h4>
<form method="post" action="Admin_LineCategory.aspx?act=add&amp;TID=<%= TID %>">
<input type="hidden" name="CountRows" value="2" />
<table>
  <tr><th>分类名称</th><th>排序</th><th>热门</th></tr>
  <tr><td><input type="text" name="Name_0" /></td><td><input type="text" name="OrderID_0" value="0" size="4" /></td><td><input type="checkbox" name="Top_0" value="1" /></td></tr>
  <tr><td><input type="text" name="Name_1" /></td><td><input type="text" name="OrderID_1" value="0" size="4" /></td><td><input type="checkbox" name="Top_1" value="1" /></td></tr>
  <tr><td><input type="text" name="Name_2" /></td><td><input type="text" name="OrderID_2" value="0" size="4" /></td><td><input type="checkbox" name="Top_2" value="1" /></td></tr>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
