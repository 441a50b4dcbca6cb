<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_BonusDetails.aspx.vb" Inherits="BrisaVia.Web.Admin_BonusDetails" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>奖金明细</title></head>
<body>
类型：<a href="Admin_BonusDetails.aspx">全部</a> <a href="?T=1">酒店点评图片</a> <a href="?T=2">酒店订单</a>
<a href="?T=3">景点点评图片</a> <a href="?T=4">门票订单</a> <a href="?T=5">线路点评图片</a> <a href="?T=6">线路订单</a>
<a href="?T=7">注册</a> <a href="?T=8">完善资料</a>
<table border="1">
<tr><th>ID</th><th>会员</th><th>类型</th><th>奖金</th><th>时间</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("B_ID") %></td><td><a href="Admin_BonusDetails.aspx?UserId=<%# Eval("U_Id") %>"><%# Eval("U_Name") %></a></td>
<td><%# Eval("B_Type") %></td><td><%# Eval("B_BonusCount") %></td><td><%# Eval("B_Date") %></td>
<td><a href="Admin_BonusDetails.aspx?act=del&amp;ID=<%# Eval("B_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
