<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_NewsReviewsList.aspx.vb" Inherits="BrisaVia.Web.Admin_NewsReviewsList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>新闻评论</title></head>
<body>
<h3>新闻评论</h3>
<p><a href="Admin_NewsReviewsList.aspx">全部评论</a> <a href="Admin_NewsList.aspx">新闻列表</a></p>
<form method="get" action="Admin_NewsReviewsList.aspx">
<input type="hidden" name="act" value="del" />
<table border="1">
<tr><th>选择</th><th>ID</th><th>新闻</th><th>会员</th><th>内容</th><th>时间</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><input type="checkbox" name="ID" value="<%# Eval("R_ID") %>" /></td><td><%# Eval("R_ID") %></td>
<td><a href="Admin_NewsReviewsList.aspx?Nid=<%# Eval("R_NewsId") %>"><%# Eval("N_Title") %></a></td>
<td><a href="Admin_NewsReviewsList.aspx?Uid=<%# Eval("R_UserId") %>"><%# Eval("U_Name") %></a></td>
<td><%# Eval("R_Text") %></td><td><%# Eval("R_AddDate") %></td>
<td><a href="Admin_NewsReviewsList.aspx?act=del&amp;ID=<%# Eval("R_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="删除所选" onclick="return confirm('确定删除所选评论？')" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
