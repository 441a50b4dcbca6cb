<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelOrder.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelOrder" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店订单</title></head>
<body>
<h3>酒店订单</h3>
<script>
// The search is read from the query string, so it navigates instead of posting back.
function Search() {
  location = 'Admin_HotelOrder.aspx?t=' + document.getElementById('T').value + '&key=' + encodeURIComponent(document.getElementById('Key').value);
  return false;
}
</script>
<form id="BrisaViaForm" runat="server" onsubmit="return Search()">
<asp:DropDownList ID="T" runat="server">
<asp:ListItem Value="0">搜索方式</asp:ListItem><asp:ListItem Value="1">订单号</asp:ListItem><asp:ListItem Value="2">会员名</asp:ListItem>
</asp:DropDownList>
<asp:TextBox ID="Key" runat="server" /> <input type="submit" value="搜索" /> <a href="Admin_HotelOrder.aspx">全部订单</a>
</form>
<table border="1">
<tr><th>订单号</th><th>酒店</th><th>房间</th><th>会员</th><th>入住</th><th>离店</th><th>间数</th><th>最晚到店</th><th>金额</th><th>奖金</th><th>状态</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("O_Number") %></td>
<td><a href="Admin_HotelOrder.aspx?HId=<%# Eval("O_HotelId") %>"><%# Eval("H_Name") %></a></td>
<td><a href="Admin_HotelOrder.aspx?RId=<%# Eval("O_RoomId") %>"><%# Eval("R_Name") %></a></td>
<td><a href="Admin_HotelOrder.aspx?UId=<%# Eval("U_ID") %>"><%# Eval("U_Name") %></a></td>
<td><%# Eval("O_StartDate", "{0:yyyy-MM-dd}") %></td><td><%# Eval("O_StopDate", "{0:yyyy-MM-dd}") %></td><td><%# Eval("O_Rooms") %></td>
<td><%# Eval("O_Arrivelatetime", "{0:yyyy-MM-dd HH:mm}") %></td><td><%# Eval("O_FeesCount") %></td><td><%# Eval("O_BonusCount") %></td>
<td><%# Choose(Val(Eval("O_Mark")) + 1, "待处理", "已取消", "已确认", "已入住", "已点评(待审核)", "已结束") %></td>
<td><a href="Admin_HotelOrderEdit.aspx?Id=<%# Eval("O_ID") %>">查看/处理</a>
<a href="Admin_HotelOrder.aspx?act=del&amp;ID=<%# Eval("O_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
