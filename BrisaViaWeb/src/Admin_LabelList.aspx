<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LabelList.aspx.vb" Inherits="BrisaVia.Web.Admin_LabelList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>标签管理</title></head>
<body>
<h3>标签管理</h3>
<p>模板中用 &lt;brisavia:mytag name="标签名"/&gt; 引用标签；修改标签后会重新生成当前模板。</p>
<form method="get" action="Admin_LabelList.aspx">
标签名：<input name="Key" value="<%= HttpUtility.HtmlAttributeEncode(Key) %>" /> <input type="submit" value="搜索" />
</form>
<form method="post" action="Admin_LabelList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>标签名</th><th>说明</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("L_ID") %><input type="hidden" name="L_ID" value="<%# Eval("L_ID") %>" /></td>
<td><input name="L_Name_<%# Eval("L_ID") %>" value="<%# Eval("L_Name") %>" /></td>
<td><input name="L_Title_<%# Eval("L_ID") %>" value="<%# Eval("L_Title") %>" size="40" /></td>
<td><a href="Admin_LabelEdit.aspx?ID=<%# Eval("L_ID") %>">编辑</a>
<a href="Admin_LabelList.aspx?act=del&amp;L_ID=<%# Eval("L_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
<h4>添加标签</h4>
<form method="post" action="Admin_LabelList.aspx?act=add">
<table>
<tr><td>标签名</td><td><input name="L_Name" /> (字母、数字、下划线)</td></tr>
<tr><td>说明</td><td><input name="L_Title" size="40" /></td></tr>
<tr><td>内容</td><td><textarea name="L_Text" rows="10" cols="80"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
