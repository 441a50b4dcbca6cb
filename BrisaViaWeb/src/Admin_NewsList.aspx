<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_NewsList.aspx.vb" Inherits="BrisaVia.Web.Admin_NewsList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="BrisaVia.BLL" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>新闻列表</title>
<script>
function Search() {
  location = 'Admin_NewsList.aspx?TID=' + document.getElementById('TIDSelect').value
    + '&Key=' + encodeURIComponent(document.getElementById('Key').value)
    + (document.getElementById('TJ').checked ? '&TJ=1' : '') + (document.getElementById('Top').checked ? '&Top=1' : '');
}
</script>
</head>
<body>
<h3>新闻列表</h3>
<p><a href="Admin_News.aspx">添加新闻</a> <a href="Admin_NewsCategory.aspx">新闻分类</a> <a href="Admin_NewsReviewsList.aspx">新闻评论</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="CategoryId" runat="server" />
分类：<select id="TIDSelect" onchange="document.getElementById('CategoryId').value=this.value">
<option value="0">全部</option>
<% For Each Row As DataRow In WebCache.Category.Read("NewsCategory").Select("", "T_Path") %>
<option value="<%= Row("T_ID") %>"<%= IIf(Row("T_ID").ToString() = Request.QueryString("TID"), " selected=""selected""", "") %>><%= New String("-"c, (Split(Row("T_Path").ToString(), ",").Length - 3) * 2) & Row("T_Name") %></option>
<% Next %>
</select>
标题：<asp:TextBox ID="Key" runat="server" />
<asp:CheckBox ID="TJ" runat="server" Text="推荐" /> <asp:CheckBox ID="Top" runat="server" Text="置顶" />
<input type="button" value="搜索" onclick="Search()" />
</form>
<form method="post" action="Admin_NewsList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>标题</th><th>推荐</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("N_ID") %><input type="hidden" name="N_ID" value="<%# Eval("N_ID") %>" /></td>
<td><%# Eval("N_Title") %></td>
<td><%# IIf(Eval("N_Tj").ToString() = "1", "是", "") %></td>
<td><input name="N_OrderID_<%# Eval("N_ID") %>" value="<%# Eval("N_OrderID") %>" size="4" /></td>
<td><a href="Admin_News.aspx?ID=<%# Eval("N_ID") %>">修改</a>
<a href="Admin_NewsReviewsList.aspx?Nid=<%# Eval("N_ID") %>">评论</a>
<a href="Admin_NewsList.aspx?act=del&amp;N_ID=<%# Eval("N_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存排序" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
