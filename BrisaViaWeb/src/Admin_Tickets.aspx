<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Tickets.aspx.vb" Inherits="BrisaVia.Web.Admin_Tickets" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>门票</title></head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<asp:HyperLink ID="ListUrl" runat="server" Text="门票列表" />
<form id="BrisaViaForm" runat="server">
<table border="1">
<tr><td>门票名称</td><td><asp:TextBox ID="T_Name" runat="server" Columns="40" /></td></tr>
<tr><td>门市价</td><td><asp:TextBox ID="T_RackRate" runat="server" Columns="8" /> 元</td></tr>
<tr><td>网上价</td><td><asp:TextBox ID="T_Price" runat="server" Columns="8" /> 元</td></tr>
<tr><td>团购价（10张以上）</td><td><asp:TextBox ID="T_DiscountPrice" runat="server" Columns="8" /> 元</td></tr>
<tr><td>奖金</td><td><asp:TextBox ID="T_Bonus" runat="server" Text="0" Columns="8" /></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="T_OrderId" runat="server" Text="0" Columns="8" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
