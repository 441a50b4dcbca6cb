<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Ad_Code1.aspx.vb" Inherits="BrisaVia.Web.Admin_Ad_Code" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>代码广告</title></head>
<body>
<h3>代码广告</h3>
<p><a href="Admin_Ad_Text.aspx">文字广告</a> | <a href="Admin_Ad_Pic.aspx">图片广告</a></p>
<form method="post" action="Admin_Ad_Code1.aspx?act=edit">
<table border="1">
<tr><th>编号</th><th>代码</th><th>说明</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("A_OrderId") %><input type="hidden" name="A_ID" value="<%# Eval("A_ID") %>" /></td>
<td><textarea name="A_Text_<%# Eval("A_ID") %>" rows="4" cols="60"><%# Server.HtmlEncode(Eval("A_Text")) %></textarea></td>
<td><input type="text" name="A_Description_<%# Eval("A_ID") %>" value="<%# Server.HtmlEncode(Eval("A_Description")) %>" size="20" /></td>
<td><a href="Admin_Ad_Code1.aspx?act=del&amp;ID=<%# Eval("A_ID") %>" onclick="return confirm('确定删除？只能从最后一条开始删除。')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
<h4>添加代码广告（编号自动排在最后）</h4>
<form method="post" action="Admin_Ad_Code1.aspx?act=add">
<table border="1">
<tr><td>代码（HTML/JS）</td><td><textarea name="A_Text" rows="6" cols="60"></textarea></td></tr>
<tr><td>说明</td><td><input type="text" name="A_Description" size="40" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
