<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_MessageList.aspx.vb" Inherits="BrisaVia.Web.Admin_MessageList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>公告列表</title></head>
<body>
<h3><asp:Label ID="navIgation" runat="server" Text="公告列表" /></h3>
<p><a href="Admin_Message.aspx">发布公告</a></p>
<form method="get" action="Admin_MessageList.aspx">
  会员ID <input type="text" name="UserId" value="<%= Request.QueryString("UserId") %>" size="6" /> <input type="submit" value="筛选" />
</form>
<form id="BrisaViaForm" runat="server" action="Admin_MessageList.aspx?act=edit">
<table border="1">
  <tr><th>ID</th><th>标题</th><th>内容</th><th>接收会员</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><input type="hidden" name="M_ID" value="<%# Eval("M_ID") %>" /><%# Eval("M_ID") %></td>
  <td><input type="text" name="M_Title_<%# Eval("M_ID") %>" value="<%# Eval("M_Title") %>" /></td>
  <td><%# Eval("M_Text") %></td>
  <td><a href="Admin_MessageList.aspx?UserId=<%# Eval("M_UserId") %>"><%# IIf(Eval("M_UserId") = 1, "全部会员", Eval("U_Name")) %></a></td>
  <td><input type="text" name="M_OrderID_<%# Eval("M_ID") %>" value="<%# Eval("M_OrderId") %>" size="4" /></td>
  <td><a href="Admin_Message.aspx?ID=<%# Eval("M_ID") %>">修改</a> <a href="Admin_MessageList.aspx?act=del&amp;M_ID=<%# Eval("M_ID") %>" onclick="return confirm('确定删除?')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存标题和排序" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
