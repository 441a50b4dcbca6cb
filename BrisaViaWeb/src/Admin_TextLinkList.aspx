<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_TextLinkList.aspx.vb" Inherits="BrisaVia.Web.Admin_TextLinkList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>文字链接</title></head>
<body>
<h3>文字链接</h3>
<p><a href="Admin_Link.aspx?T=0">添加文字链接</a> | <a href="Admin_PicLinkList.aspx">Logo链接</a></p>
<form id="BrisaViaForm" runat="server" onsubmit="location='Admin_TextLinkList.aspx?Key='+encodeURIComponent(document.getElementById('Key').value);return false;">
搜索名称：<asp:TextBox ID="Key" runat="server" /> <input type="submit" value="搜索" />
</form>
<form method="post" action="Admin_TextLinkList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>名称</th><th>网址</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("L_ID") %><input type="hidden" name="L_ID" value="<%# Eval("L_ID") %>" /></td>
<td><input type="text" name="L_Name_<%# Eval("L_ID") %>" value="<%# Eval("L_Name") %>" /></td>
<td><input type="text" name="L_Url_<%# Eval("L_ID") %>" value="<%# Eval("L_Url") %>" size="40" /></td>
<td><input type="text" name="L_OrderID_<%# Eval("L_ID") %>" value="<%# Eval("L_OrderID") %>" size="4" /></td>
<td><a href="Admin_Link.aspx?ID=<%# Eval("L_ID") %>">修改</a>
<a href="Admin_TextLinkList.aspx?act=del&amp;L_ID=<%# Eval("L_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
