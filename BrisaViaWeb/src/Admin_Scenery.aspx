<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Scenery.aspx.vb" Inherits="BrisaVia.Web.Admin_Scenery" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>景点</title><script>
// The text is edited as UBB; stored text is HTML, turned back here as the editor would.
window.addEventListener('load', function () {
  var t = document.getElementById('S_Text');
  t.value = t.value.replace(/<br \/>/g, '\n').replace(/<img src="([^"]*)"[^>]*>/g, '[img]$1[/img]')
    .replace(/<(\/?)(b|u|i|s|sup|sub)>/g, '[$1$2]').replace(/<hr \/>/g, '[hr/]').replace(/&nbsp;/g, ' ').replace(/&lt;/g, '<').replace(/&gt;/g, '>').replace(/&amp;/g, '&');
});
</script>
</head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<a href="Admin_SceneryList.aspx">景点列表</a>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<table border="1">
<tr><td>景点名称</td><td><asp:TextBox ID="S_Name" runat="server" Columns="40" /></td></tr>
<tr><td>所在城市</td><td><asp:DropDownList ID="S_CityID" runat="server" /></td></tr>
<tr><td>景点等级</td><td><asp:DropDownList ID="S_Level" runat="server" /></td></tr>
<tr><td>景点分类</td><td><asp:CheckBoxList ID="S_Category" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>适合人群</td><td><asp:CheckBoxList ID="S_FitCrowd" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>地址</td><td><asp:TextBox ID="S_Add" runat="server" Columns="60" /></td></tr>
<tr><td>地图坐标</td><td><asp:HiddenField ID="S_Nid" runat="server" />
  <input type="text" id="NidText" size="30" onchange="document.getElementById('S_Nid').value=this.value" /> （经度,纬度）</td></tr>
<tr><td>景点介绍</td><td><asp:TextBox ID="S_Text" runat="server" TextMode="MultiLine" Rows="10" Columns="80" /><br />
  插入图片：<iframe id="UpFrame" width="400" height="30" frameborder="0" scrolling="no"></iframe></td></tr>
<tr><td>游玩方式</td><td><asp:TextBox ID="S_TakeWay" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /></td></tr>
<tr><td>交通指南</td><td><asp:TextBox ID="S_Traffic" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /></td></tr>
<tr><td>购票须知</td><td><asp:TextBox ID="S_BuyNotes" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /></td></tr>
<tr><td>购物</td><td><asp:TextBox ID="S_Shop" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /></td></tr>
<tr><td>美食</td><td><asp:TextBox ID="S_Gourmet" runat="server" TextMode="MultiLine" Rows="3" Columns="80" /></td></tr>
<tr><td>视频地址</td><td><asp:TextBox ID="S_Video" runat="server" Columns="60" /></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="S_OrderId" runat="server" Text="0" Columns="6" /></td></tr>
<tr><td>推荐</td><td><asp:CheckBox ID="S_Tj" runat="server" Text="推荐景点" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
<script>
// A new spot gets its upload key here; an edited spot keeps the one stored with it.
var r = document.getElementById('RanNum');
if (!r.value) { r.value = new Date().toISOString().replace(/\D/g, '').substr(0, 14) + Math.floor(Math.random() * 900 + 100); }
document.getElementById('NidText').value = document.getElementById('S_Nid').value;
document.getElementById('UpFrame').src = 'Upload.aspx?r=' + r.value + '&t=';
// Called by Upload.aspx in the frame after each upload.
function UpReturn(err, path, id) {
  if (err) { alert(err); return; }
  document.getElementById('S_Text').value += '[img]<%= StringExt.UpFolder %>' + path + '[/img]';
}
</script>
</body>
</html>
