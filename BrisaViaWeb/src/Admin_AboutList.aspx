<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_AboutList.aspx.vb" Inherits="BrisaVia.Web.Admin_AboutList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>关于我们列表</title></head>
<body>
<form id="BrisaViaForm" runat="server">
<h3>关于我们列表</h3>
<p><a href="Admin_AboutList.aspx">顶级页面</a> | <a href="Admin_About.aspx?PID=<%= ThisID %>">在此添加页面</a></p>
</form>
<form method="post" action="Admin_AboutList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>标题</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("A_ID") %><input type="hidden" name="A_ID" value="<%# Eval("A_ID") %>" /></td>
<td><input type="text" name="A_Title_<%# Eval("A_ID") %>" value="<%# Eval("A_Title") %>" size="40" /></td>
<td><input type="text" name="A_OrderID_<%# Eval("A_ID") %>" value="<%# Eval("A_OrderId") %>" size="4" /></td>
<td><a href="Admin_About.aspx?ID=<%# Eval("A_ID") %>">修改</a>
<a href="Admin_AboutList.aspx?id=<%# Eval("A_ID") %>">下级页面</a>
<a href="Admin_About.aspx?PID=<%# Eval("A_ID") %>">添加下级</a>
<a href="Admin_AboutList.aspx?act=del&amp;ID=<%# Eval("A_ID") %>" onclick="return confirm('确定删除？下级页面也会一起删除！')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
