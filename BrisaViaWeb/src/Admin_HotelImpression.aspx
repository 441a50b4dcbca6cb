<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelImpression.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelImpression" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店印象</title></head>
<body>
<h3>酒店印象</h3>
<form method="post" action="Admin_HotelImpression.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>名称</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><input name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_HotelImpression.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<form method="post" action="Admin_HotelImpression.aspx?act=add">
<h4>添加印象（可一次添加多个）</h4>
<input type="hidden" name="CountRows" value="4" />
<table>
<tr><td>名称：<input name="Name_0" /></td><td>排序：<input name="OrderID_0" value="0" size="4" /></td></tr>
<tr><td>名称：<input name="Name_1" /></td><td>排序：<input name="OrderID_1" value="0" size="4" /></td></tr>
<tr><td>名称：<input name="Name_2" /></td><td>排序：<input name="OrderID_2" value="0" size="4" /></td></tr>
<tr><td>名称：<input name="Name_3" /></td><td>排序：<input name="OrderID_3" value="0" size="4" /></td></tr>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
