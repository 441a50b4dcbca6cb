<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Hotel.aspx.vb" Inherits="BrisaVia.Web.Admin_Hotel" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店</title>
<script>
// The text is edited as UBB; a stored hotel's text is HTML, turned back here as the editor would.
window.onload = function () {
  var t = document.getElementById('H_Text');
  t.value = t.value.replace(/<br \/>/g, '\n').replace(/<img src="([^"]*)"[^>]*>/g, '[img]$1[/img]')
    .replace(/<(\/?)(b|u|i|s|sup|sub)>/g, '[$1$2]').replace(/<hr \/>/g, '[hr/]').replace(/&nbsp;/g, ' ').replace(/&lt;/g, '<').replace(/&gt;/g, '>').replace(/&amp;/g, '&');
};
// Sends one picture to Admin_Upload1.ashx under the hotel's RanNum and puts it into the text.
function UpPic(f) {
  if (!f.files.length) return;
  var d = new FormData(); d.append('file', f.files[0]);
  var x = new XMLHttpRequest();
  x.open('POST', 'Admin_Upload1.ashx?r=' + document.getElementById('RanNum').value);
  x.onload = function () {
    var r = eval('(' + x.responseText + ')');
    if (r.err != '') { alert(r.err); return; }
    document.getElementById('H_Text').value += '[img]' + r.msg + '[/img]';
    f.value = '';
  };
  x.send(d);
}
</script>
</head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_HotelList.aspx">酒店列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<asp:HiddenField ID="H_Nid" runat="server" />
<table>
<tr><td>酒店名称</td><td><asp:TextBox ID="H_Name" runat="server" Columns="40" /></td></tr>
<tr><td>城市</td><td><asp:DropDownList ID="H_CityId" runat="server" /></td></tr>
<tr><td>分类</td><td><asp:DropDownList ID="H_CategoryId" runat="server" /></td></tr>
<tr><td>品牌</td><td><asp:DropDownList ID="H_BrandId" runat="server" /></td></tr>
<tr><td>酒店介绍</td><td><asp:TextBox ID="H_Text" runat="server" TextMode="MultiLine" Rows="8" Columns="70" /><br />
插入图片：<input type="file" accept="image/*" onchange="UpPic(this)" /></td></tr>
<tr><td>开业时间</td><td><asp:TextBox ID="H_OpeningDate" runat="server" /></td></tr>
<tr><td>地址</td><td><asp:TextBox ID="H_Add" runat="server" Columns="50" /></td></tr>
<tr><td>地图坐标</td><td><input id="NidText" value="<%= H_Nid.Value %>" onchange="document.getElementById('H_Nid').value=this.value" /></td></tr>
<tr><td>交通</td><td><asp:TextBox ID="H_Traffic" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>周边环境</td><td><asp:TextBox ID="H_Environment" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>距离</td><td><asp:TextBox ID="H_Distance" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>附加服务</td><td><asp:TextBox ID="H_AdditionalServices" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>温馨提示</td><td><asp:TextBox ID="H_Prompt" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>联系方式</td><td><asp:TextBox ID="H_ContactWay" runat="server" Columns="50" /></td></tr>
<tr><td>视频</td><td><asp:TextBox ID="H_Video" runat="server" Columns="50" /></td></tr>
<tr><td>信用卡</td><td><asp:CheckBoxList ID="H_SupportCards" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>设施</td><td><asp:CheckBox ID="H_Internet" runat="server" Text="宽带" />
<asp:CheckBox ID="H_Airbus" runat="server" Text="机场巴士" />
<asp:CheckBox ID="H_Restaurants" runat="server" Text="餐厅" />
<asp:CheckBox ID="H_Swimming" runat="server" Text="游泳池" />
<asp:CheckBox ID="H_Parking" runat="server" Text="停车场" />
<asp:CheckBox ID="H_Fitness" runat="server" Text="健身房" /></td></tr>
<tr><td>服务项目</td><td><asp:CheckBoxList ID="H_ServicesProject" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>餐饮服务</td><td><asp:CheckBoxList ID="H_CateringServices" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>娱乐设施</td><td><asp:CheckBoxList ID="H_Entertainment" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>酒店设施</td><td><asp:CheckBoxList ID="H_Facility" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>排序</td><td><asp:TextBox ID="H_OrderId" runat="server" Text="0" Columns="5" /></td></tr>
<tr><td>推荐</td><td><asp:CheckBox ID="H_TJ" runat="server" Text="推荐" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
