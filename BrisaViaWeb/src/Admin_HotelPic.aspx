<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelPic.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelPic" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>上传酒店图片</title></head>
<body>
<script>
// Upload.aspx (one iframe per slot) calls this after each upload with the slot number as id.
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  document.getElementsByName('P_Pic_' + id)[0].value = path;
  var img = document.getElementById('Pic_' + id);
  img.src = '<%= StringExt.UpFolder %>' + path; img.style.display = '';
}
</script>
<h3>上传酒店图片：<asp:Label ID="HotelName" runat="server" /></h3>
<p><a href="Admin_HotelPicList.aspx?HID=<%= Val(Request.QueryString("Id")) %>">图片列表</a> <a href="Admin_HotelList.aspx">酒店列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="P_RanNum" runat="server" />
<asp:HiddenField ID="P_Ups" runat="server" Value="5" />
<table border="1">
<tr><th>#</th><th>图片</th><th>标题</th></tr>
<% For i As Integer = 0 To 4 %>
<tr><td><%= i + 1 %></td>
<td><iframe src="Upload.aspx?r=<%= P_RanNum.Value %>&amp;t=hotel&amp;ID=<%= i %>" width="260" height="30" frameborder="0"></iframe>
<input type="hidden" name="P_Pic_<%= i %>" value="" /><img id="Pic_<%= i %>" height="60" alt="" style="display:none" /></td>
<td><input name="P_Title_<%= i %>" /></td></tr>
<% Next %>
</table>
<asp:Button ID="Button1" runat="server" Text="保存图片" />
</form>
</body>
</html>
