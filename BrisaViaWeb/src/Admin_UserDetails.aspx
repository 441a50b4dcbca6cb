<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_UserDetails.aspx.vb" Inherits="BrisaVia.Web.Admin_UserDetails" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>会员奖金记录</title></head>
<body>
<form id="BrisaViaForm" runat="server">
<a href="Admin_UserList.aspx">会员列表</a>
<table border="1">
<tr><th>ID</th><th>奖金</th><th>类型</th><th>时间</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("B_ID") %></td><td><%# Eval("B_BonusCount") %></td><td><%# Eval("B_Type") %></td><td><%# Eval("B_Date") %></td>
<td><a href="Admin_UserDetails.aspx?act=del&amp;B_ID=<%# Eval("B_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</form>
</body>
</html>
