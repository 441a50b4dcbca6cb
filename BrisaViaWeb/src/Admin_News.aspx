<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_News.aspx.vb" Inherits="BrisaVia.Web.Admin_News" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="BrisaVia.BLL" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>新闻</title>
<script>
// Upload.aspx (in the iframe below) calls this after an upload.
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  document.getElementById('N_PreviewPic').value = path;
  document.getElementById('Preview').src = '<%= StringExt.UpFolder %>' + path;
}
</script>
<script>
// The text is edited as UBB; stored text is HTML, turned back here as the editor would.
window.addEventListener('load', function () {
  var t = document.getElementById('N_Text');
  t.value = t.value.replace(/<br \/>/g, '\n').replace(/<img src="([^"]*)"[^>]*>/g, '[img]$1[/img]')
    .replace(/<(\/?)(b|u|i|s|sup|sub)>/g, '[$1$2]').replace(/<hr \/>/g, '[hr/]').replace(/&nbsp;/g, ' ').replace(/&lt;/g, '<').replace(/&gt;/g, '>').replace(/&amp;/g, '&');
});
</script>
</head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_NewsList.aspx">新闻列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<asp:HiddenField ID="CropZoom" runat="server" />
<table>
<tr><td>标题</td><td><asp:TextBox ID="N_Title" runat="server" Columns="60" /></td></tr>
<tr><td>分类</td><td><asp:HiddenField ID="N_CategoryID" runat="server" />
<select onchange="document.getElementById('N_CategoryID').value=this.value">
<option value="0">请选择分类</option>
<% For Each Row As DataRow In WebCache.Category.Read("NewsCategory").Select("", "T_Path") %>
<option value="<%= Row("T_ID") %>"<%= IIf(Row("T_ID").ToString() = N_CategoryID.Value, " selected=""selected""", "") %>><%= New String("-"c, (Split(Row("T_Path").ToString(), ",").Length - 3) * 2) & Row("T_Name") %></option>
<% Next %>
</select></td></tr>
<tr><td>预览图片</td><td><asp:HiddenField ID="N_PreviewPic" runat="server" />
<img id="Preview" src="<%= IIf(N_PreviewPic.Value = "", "", StringExt.UpFolder & N_PreviewPic.Value) %>" height="60" alt="" />
<iframe src="Upload.aspx?r=<%= RanNum.Value %>&amp;t=news&amp;ID=0" width="300" height="30" frameborder="0"></iframe></td></tr>
<tr><td>跳转链接</td><td><asp:TextBox ID="N_Url" runat="server" Columns="60" /> (填写后不显示内容)</td></tr>
<tr><td>内容</td><td><asp:TextBox ID="N_Text" runat="server" TextMode="MultiLine" Rows="12" Columns="80" /><br />分页请插入 [hr/]</td></tr>
<tr><td>来源</td><td><asp:TextBox ID="N_Source" runat="server" /></td></tr>
<tr><td>作者</td><td><asp:TextBox ID="N_Author" runat="server" /></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="N_OrderID" runat="server" Text="0" Columns="4" /></td></tr>
<tr><td>属性</td><td><asp:CheckBox ID="N_Tj" runat="server" Text="推荐" /> <asp:CheckBox ID="N_Top" runat="server" Text="置顶" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
