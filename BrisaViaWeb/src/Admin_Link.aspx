<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Link.aspx.vb" Inherits="BrisaVia.Web.Admin_Link" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>友情链接</title>
<script>
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  document.getElementById('L_Logo').value = path;
  document.getElementById('LogoPic').src = '<%= UpFolder %>' + path;
}
</script>
</head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_TextLinkList.aspx">文字链接</a> | <a href="Admin_PicLinkList.aspx">Logo链接</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<asp:HiddenField ID="L_Logo" runat="server" />
<table border="1">
<tr><td>网站名称</td><td><asp:TextBox ID="L_Name" runat="server" MaxLength="100" Columns="40" /></td></tr>
<tr><td>类型</td><td><asp:RadioButtonList ID="L_Type" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="0" Selected="True">文字链接</asp:ListItem>
<asp:ListItem Value="1">Logo链接</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>网址</td><td><asp:TextBox ID="L_Url" runat="server" MaxLength="255" Columns="40" Text="http://" /></td></tr>
<tr><td>Logo（Logo链接）</td><td><img id="LogoPic" src="<%= IIf(L_Logo.Value = "", "", UpFolder & L_Logo.Value) %>" alt="" /><br />
<iframe src="Upload.aspx?r=<%= RanNum.Value %>" width="400" height="40" frameborder="0" scrolling="no"></iframe></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="L_OrderId" runat="server" Text="0" Columns="4" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
