<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LinePic.aspx.vb" Inherits="BrisaVia.Web.Admin_LinePic" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>上传线路图片</title></head>
<body>
<h3>上传线路图片：<asp:Label ID="LineName" runat="server" /></h3>
<p><a href="Admin_LinePicList.aspx?LID=<%= Val(Request.QueryString("Id")) %>">图片列表</a> <a href="Admin_LineList.aspx">线路列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="P_RanNum" runat="server" />
<asp:HiddenField ID="P_Ups" runat="server" Value="5" />
<table>
  <tr><th>图片</th><th>标题</th><th>预览</th></tr>
<% For I As Integer = 0 To 4 %>
  <tr><td><iframe src="Upload.aspx?r=<%= P_RanNum.Value %>&amp;t=line&amp;ID=<%= I %>" width="320" height="40" frameborder="0" scrolling="no"></iframe>
      <input type="hidden" name="P_Pic_<%= I %>" id="P_Pic_<%= I %>" /></td>
    <td><input type="text" name="P_Title_<%= I %>" /></td>
    <td><img id="P_Img_<%= I %>" alt="" height="60" style="display:none" /></td></tr>
<% Next %>
</table>
<asp:Button ID="Button1" runat="server" Text="保存图片" />
</form>
<script>
// Called by Upload.aspx in the frame of slot Id once its file is stored.
function UpReturn(Err, Pic, Id) {
  if (Err != '') { alert(Err); return; }
  document.getElementById('P_Pic_' + Id).value = Pic;
  var Img = document.getElementById('P_Img_' + Id);
  Img.src = '<%= BrisaVia.DbHelpers.StringExt.UpFolder %>' + Pic; Img.style.display = '';
}
</script>
</body>
</html>
