<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelCategory.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelCategory" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店分类</title></head>
<body>
<h3>酒店分类 <asp:Label ID="navIgation" runat="server" /></h3>
<form method="post" action="Admin_HotelCategory.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>名称</th><th>图片</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><input name="T_Pic_<%# Eval("T_ID") %>" value="<%# Eval("T_Pic") %>" /></td>
<td><input name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_HotelList.aspx?TID=<%# Eval("T_ID") %>">酒店</a>
<a href="Admin_HotelCategory.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('删除分类将同时删除其下所有酒店，确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<form id="BrisaViaForm" runat="server">
<h4>添加分类</h4>
名称：<input name="T_Name" /> 图片：<input name="T_Pic" /> 排序：<input name="T_OrderId" value="0" size="4" />
<asp:Button ID="Button1" runat="server" Text="添加" />
</form>
</body>
</html>
