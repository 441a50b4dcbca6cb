<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_WithdrawList.aspx.vb" Inherits="BrisaVia.Web.Admin_WithdrawList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>提现申请</title></head>
<body>
<form id="BrisaViaForm" runat="server">
<asp:Label ID="navIgation" runat="server" />
状态：<asp:DropDownList ID="Mark" runat="server" onchange="location='Admin_WithdrawList.aspx?t='+this.value">
<asp:ListItem Value="0">全部</asp:ListItem><asp:ListItem Value="1">待处理</asp:ListItem>
<asp:ListItem Value="2">已拒绝</asp:ListItem><asp:ListItem Value="3">已提现</asp:ListItem>
</asp:DropDownList>
<table border="1">
<tr><th>ID</th><th>会员</th><th>金额</th><th>开户名</th><th>卡号</th><th>时间</th><th>状态</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("W_ID") %></td><td><a href="Admin_WithdrawList.aspx?UserId=<%# Eval("U_ID") %>"><%# Eval("U_Name") %></a></td>
<td><%# Eval("W_Money") %></td><td><%# Eval("W_KardName") %></td><td><%# Eval("W_KardID") %></td><td><%# Eval("W_Date") %></td>
<td><%# Choose(Val(Eval("W_Mark")) + 1, "待处理", "已拒绝", "已提现") %></td>
<td><a href="Admin_Withdraw.aspx?Id=<%# Eval("W_ID") %>">处理</a>
<a href="Admin_WithdrawList.aspx?act=del&amp;ID=<%# Eval("W_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</form>
</body>
</html>
