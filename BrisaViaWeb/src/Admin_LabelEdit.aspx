<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LabelEdit.aspx.vb" Inherits="BrisaVia.Web.Admin_LabelEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>编辑标签</title></head>
<body>
<h3><a href="Admin_LabelList.aspx">标签管理</a> &gt; 编辑标签</h3>
<form id="BrisaViaForm" runat="server">
<table>
<tr><td>标签名</td><td><asp:TextBox ID="L_Name" runat="server" /></td></tr>
<tr><td>说明</td><td><asp:TextBox ID="L_Title" runat="server" Columns="40" /></td></tr>
<tr><td>内容</td><td><asp:TextBox ID="L_Text" runat="server" TextMode="MultiLine" Rows="20" Columns="100" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
