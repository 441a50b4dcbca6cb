<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_TicketsList.aspx.vb" Inherits="BrisaVia.Web.Admin_TicketsList" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>门票列表</title></head>
<body>
<h3>门票列表 <asp:Label ID="navIgation" runat="server" /></h3>
<form id="BrisaViaForm" runat="server">
<asp:HyperLink ID="AddTickets" runat="server" Text="添加门票" /> <a href="Admin_SceneryList.aspx">景点列表</a>
<asp:TextBox ID="Key" runat="server" Visible="false" />
</form>
<form method="post" action="Admin_TicketsList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>门票名称</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input type="text" name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><input type="text" name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_Tickets.aspx?ID=<%# Eval("T_ID") %>">修改</a>
<a href="Admin_SceneryOrder.aspx?TId=<%# Eval("T_ID") %>">订单</a>
<a href="Admin_TicketsList.aspx?act=del&amp;ID=<%# Eval("T_ID") %>" onclick="return confirm('确定删除？该门票的订单会一并删除！')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
</body>
</html>
