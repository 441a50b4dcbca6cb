<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryPic.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryPic" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>上传景点图片</title>
<script>
// Upload.aspx (in the frame below) calls this after each upload: one row per picture, P_Pic_n and P_Title_n, counted in P_Ups.
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  var ups = document.getElementById('P_Ups'), n = Number(ups.value) || 0;
  var row = document.getElementById('Pics').insertRow(-1);
  row.insertCell(0).innerHTML = '<img src="<%= StringExt.UpFolder %>' + path + '" height="60" alt="" /><input type="hidden" name="P_Pic_' + n + '" value="' + path + '" />';
  row.insertCell(1).innerHTML = '图片标题：<input type="text" name="P_Title_' + n + '" />';
  ups.value = n + 1;
}
</script>
</head>
<body>
<h3>上传景点图片：<asp:Label ID="SceneryName" runat="server" /></h3>
<a href="Admin_SceneryPicList.aspx?SId=<%= Val(Request.QueryString("Id")) %>">图片列表</a>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="P_RanNum" runat="server" />
<asp:HiddenField ID="P_Ups" runat="server" Value="0" />
选择图片：<iframe src="Upload.aspx?r=<%= P_RanNum.Value %>&amp;t=scenery" width="300" height="30" frameborder="0"></iframe>
<table id="Pics" border="1"></table>
<asp:Button ID="Button1" runat="server" Text="保存图片" />
</form>
</body>
</html>
