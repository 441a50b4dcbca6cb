<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HelpCategory.aspx.vb" Inherits="BrisaVia.Web.Admin_HelpCategory" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>帮助分类</title></head>
<body>
<h3>帮助分类</h3>
<form method="post" action="Admin_HelpCategory.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>名称</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input type="text" name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><input type="text" name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_HelpList.aspx?TID=<%# Eval("T_ID") %>">帮助列表</a>
<a href="Admin_HelpCategory.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('确定删除？删除分类会同时删除该分类下的帮助！')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<h4>添加帮助分类</h4>
<form method="post" action="Admin_HelpCategory.aspx?act=add">
<input type="hidden" name="CountRows" value="2" />
<table border="1">
<tr><th>名称</th><th>排序</th></tr>
<tr><td><input type="text" name="Name_0" /></td><td><input type="text" name="OrderID_0" value="0" size="4" /></td></tr>
<tr><td><input type="text" name="Name_1" /></td><td><input type="text" name="OrderID_1" value="0" size="4" /></td></tr>
<tr><td><input type="text" name="Name_2" /></td><td><input type="text" name="OrderID_2" value="0" size="4" /></td></tr>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
