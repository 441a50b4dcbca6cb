<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_RoomList.aspx.vb" Inherits="BrisaVia.Web.Admin_RoomList" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>房间列表</title></head>
<body>
<h3>房间列表 <asp:Label ID="navIgation" runat="server" /></h3>
<form id="BrisaViaForm" runat="server">
<p><asp:HyperLink ID="AddRoom" runat="server" Text="添加房间" /> <a href="Admin_HotelList.aspx">酒店列表</a></p>
</form>
<form method="post" action="Admin_RoomList.aspx?act=edit&amp;ID=<%= Val(Request.QueryString("ID")) %>">
<table border="1">
<tr><th>ID</th><th>房型</th><th>床型</th><th>门市价</th><th>平日价</th><th>奖金</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("R_ID") %><input type="hidden" name="R_ID" value="<%# Eval("R_ID") %>" /></td>
<td><input name="R_Name_<%# Eval("R_ID") %>" value="<%# Server.HtmlEncode(Eval("R_Name").ToString()) %>" /></td>
<td><%# Eval("R_BedCategory") %></td><td><%# Eval("R_RackRate") %></td><td><%# Eval("R_Price") %></td><td><%# Eval("R_Bonus") %></td>
<td><input name="R_OrderID_<%# Eval("R_ID") %>" value="<%# Eval("R_OrderID") %>" size="4" /></td>
<td><a href="Admin_Room.aspx?ID=<%# Eval("R_ID") %>">修改</a>
<a href="Admin_HotelOrder.aspx?RId=<%# Eval("R_ID") %>">订单</a>
<a href="Admin_RoomList.aspx?act=del&amp;ID=<%# Val(Request.QueryString("ID")) %>&amp;R_ID=<%# Eval("R_ID") %>" onclick="return confirm('删除房间将同时删除其订单，确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
</body>
</html>
