<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HelpList.aspx.vb" Inherits="BrisaVia.Web.Admin_HelpList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>帮助列表</title></head>
<body>
<h3>帮助列表 <asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_Help.aspx">添加帮助</a> | <a href="Admin_HelpList.aspx">全部分类</a> | <a href="Admin_HelpCategory.aspx">帮助分类</a></p>
<form id="BrisaViaForm" runat="server" onsubmit="location='Admin_HelpList.aspx?TID='+document.getElementById('CategoryId').value+'&Key='+encodeURIComponent(document.getElementById('Key').value);return false;">
<asp:HiddenField ID="CategoryId" runat="server" />
搜索标题：<asp:TextBox ID="Key" runat="server" /> <input type="submit" value="搜索" />
</form>
<form method="post" action="Admin_HelpList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>标题</th><th>分类</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("H_ID") %><input type="hidden" name="H_ID" value="<%# Eval("H_ID") %>" /></td>
<td><input type="text" name="H_Title_<%# Eval("H_ID") %>" value="<%# Eval("H_Title") %>" size="40" /></td>
<td><a href="Admin_HelpList.aspx?TID=<%# Eval("H_CategoryId") %>"><%# Eval("T_Name") %></a></td>
<td><input type="text" name="H_OrderID_<%# Eval("H_ID") %>" value="<%# Eval("H_OrderId") %>" size="4" /></td>
<td><a href="Admin_Help.aspx?ID=<%# Eval("H_ID") %>">修改</a>
<a href="Admin_HelpList.aspx?act=del&amp;H_ID=<%# Eval("H_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
