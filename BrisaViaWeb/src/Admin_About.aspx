<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_About.aspx.vb" Inherits="BrisaVia.Web.Admin_About" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>关于我们</title><script>
// The text is edited as UBB; stored text is HTML, turned back here as the editor would.
window.addEventListener('load', function () {
  var t = document.getElementById('A_Text');
  t.value = t.value.replace(/<br \/>/g, '\n').replace(/<img src="([^"]*)"[^>]*>/g, '[img]$1[/img]')
    .replace(/<(\/?)(b|u|i|s|sup|sub)>/g, '[$1$2]').replace(/<hr \/>/g, '[hr/]').replace(/&nbsp;/g, ' ').replace(/&lt;/g, '<').replace(/&gt;/g, '>').replace(/&amp;/g, '&');
});
</script>
</head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_AboutList.aspx">关于我们列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<table border="1">
<tr><td>标题</td><td><asp:TextBox ID="A_Title" runat="server" MaxLength="200" Columns="50" /></td></tr>
<tr><td>链接地址</td><td><asp:TextBox ID="A_Url" runat="server" MaxLength="255" Columns="50" /> 填写链接地址后内容无效</td></tr>
<tr><td>内容（UBB）</td><td><asp:TextBox ID="A_Text" runat="server" TextMode="MultiLine" Rows="12" Columns="80" /></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="A_OrderId" runat="server" Text="0" Columns="4" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
