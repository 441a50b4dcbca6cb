<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Room.aspx.vb" Inherits="BrisaVia.Web.Admin_Room" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>房间</title></head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><asp:HyperLink ID="ListUrl" runat="server" Text="房间列表" /></p>
<form id="BrisaViaForm" runat="server">
<table>
<tr><td>房型名称</td><td><asp:TextBox ID="R_Name" runat="server" /></td></tr>
<tr><td>床型</td><td><asp:DropDownList ID="R_BedCategory" runat="server" /></td></tr>
<tr><td>门市价</td><td><asp:TextBox ID="R_RackRate" runat="server" Columns="6" /> 元</td></tr>
<tr><td>平日价</td><td><asp:TextBox ID="R_Price" runat="server" Columns="6" /> 元</td></tr>
<tr><td>周五价</td><td><asp:TextBox ID="R_Friday" runat="server" Columns="6" /> 元（空则同平日价）</td></tr>
<tr><td>周六价</td><td><asp:TextBox ID="R_Saturday" runat="server" Columns="6" /> 元（空则同平日价）</td></tr>
<tr><td>周日价</td><td><asp:TextBox ID="R_Weekend" runat="server" Columns="6" /> 元（空则同平日价）</td></tr>
<tr><td>特殊日期价</td><td><asp:TextBox ID="R_SpecialPrice" runat="server" TextMode="MultiLine" Rows="3" Columns="30" /><br />每行一个，格式：月-日:价格，如 10-1:688</td></tr>
<tr><td>面积</td><td><asp:TextBox ID="R_Area" runat="server" Columns="6" /> 平方米</td></tr>
<tr><td>奖金</td><td><asp:TextBox ID="R_Bonus" runat="server" Columns="6" Text="0" /> 每间每晚</td></tr>
<tr><td>早餐</td><td><asp:DropDownList ID="R_Breakfast" runat="server">
<asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">含早</asp:ListItem><asp:ListItem Value="2">双早</asp:ListItem><asp:ListItem Value="3">有(收费)</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td>宽带</td><td><asp:DropDownList ID="R_Internet" runat="server">
<asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有(免费)</asp:ListItem><asp:ListItem Value="3">有(收费)</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td>楼层</td><td><asp:TextBox ID="R_Floor" runat="server" /></td></tr>
<tr><td>窗户</td><td><asp:TextBox ID="R_Windows" runat="server" /></td></tr>
<tr><td>卫浴</td><td><asp:TextBox ID="R_Bathroom" runat="server" /></td></tr>
<tr><td>加床</td><td><asp:DropDownList ID="R_AddBed" runat="server">
<asp:ListItem Value="0">不可加床</asp:ListItem><asp:ListItem Value="1">可加床</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="R_OrderID" runat="server" Columns="6" Text="0" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
