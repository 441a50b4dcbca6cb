<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryOrder.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryOrder" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>门票订单</title></head>
<body>
<h3>门票订单</h3>
<form id="BrisaViaForm" runat="server">
<asp:DropDownList ID="T" runat="server">
<asp:ListItem Value="0">搜索方式</asp:ListItem><asp:ListItem Value="1">订单号</asp:ListItem><asp:ListItem Value="2">会员名</asp:ListItem>
</asp:DropDownList>
<asp:TextBox ID="Key" runat="server" />
<input type="button" value="搜索" onclick="location='Admin_SceneryOrder.aspx?t='+document.getElementById('T').value+'&key='+encodeURIComponent(document.getElementById('Key').value)" />
<a href="Admin_SceneryOrder.aspx">全部订单</a>
</form>
<form method="get" action="Admin_SceneryOrder.aspx">
<input type="hidden" name="act" value="del" />
<table border="1">
<tr><th></th><th>订单号</th><th>会员</th><th>景点</th><th>门票</th><th>游玩日期</th><th>数量</th><th>金额</th><th>奖金</th><th>状态</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><input type="checkbox" name="ID" value="<%# Eval("O_ID") %>" /></td>
<td><%# Eval("O_Number") %></td>
<td><a href="Admin_SceneryOrder.aspx?UId=<%# Eval("U_ID") %>"><%# Eval("U_Name") %></a></td>
<td><a href="Admin_SceneryOrder.aspx?SId=<%# Eval("O_SceneryId") %>"><%# Eval("S_Name") %></a></td>
<td><a href="Admin_SceneryOrder.aspx?TId=<%# Eval("O_TicketsId") %>"><%# Eval("T_Name") %></a></td>
<td><%# Eval("O_PlayDate", "{0:yyyy-MM-dd}") %></td><td><%# Eval("O_Quantity") %></td>
<td><%# Eval("O_FeesCount") %></td><td><%# Eval("O_BonusCount") %></td>
<td><%# Choose(Val(Eval("O_Mark")) + 1, "处理中", "已取消", "已确认", "已消费", "已点评(待审核)", "已完成") %></td>
<td><a href="Admin_SceneryOrderEdit.aspx?Id=<%# Eval("O_ID") %>">查看</a>
<a href="Admin_SceneryOrder.aspx?act=del&amp;ID=<%# Eval("O_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="删除所选" onclick="return confirm('确定删除所选订单？')" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
