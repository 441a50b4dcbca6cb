<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryReviews.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryReviews" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>审核景点点评</title></head>
<body>
<h3>审核点评：<asp:Label ID="SceneryName" runat="server" /></h3>
<a href="Admin_SceneryOrder.aspx">订单列表</a>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="R_Rating_0" runat="server" /><asp:HiddenField ID="R_Rating_1" runat="server" />
<asp:HiddenField ID="R_Rating_2" runat="server" /><asp:HiddenField ID="R_Rating_3" runat="server" />
<table border="1">
<tr><td>评分（1-5）</td><td>
评分1：<select id="Rating_0" onchange="document.getElementById('R_Rating_0').value=this.value"><option value="1">1</option><option value="2">2</option><option value="3">3</option><option value="4">4</option><option value="5">5</option></select>
评分2：<select id="Rating_1" onchange="document.getElementById('R_Rating_1').value=this.value"><option value="1">1</option><option value="2">2</option><option value="3">3</option><option value="4">4</option><option value="5">5</option></select>
评分3：<select id="Rating_2" onchange="document.getElementById('R_Rating_2').value=this.value"><option value="1">1</option><option value="2">2</option><option value="3">3</option><option value="4">4</option><option value="5">5</option></select>
评分4：<select id="Rating_3" onchange="document.getElementById('R_Rating_3').value=this.value"><option value="1">1</option><option value="2">2</option><option value="3">3</option><option value="4">4</option><option value="5">5</option></select></td></tr>
<tr><td>印象</td><td><asp:CheckBoxList ID="R_Impression" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>点评内容</td><td><asp:TextBox ID="R_Text" runat="server" TextMode="MultiLine" Rows="6" Columns="80" /></td></tr>
<tr><td>图片</td><td>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<p><img src="<%= StringExt.UpFolder %><%# Eval("P_Pic") %>" height="80" alt="" />
<label><input type="checkbox" name="P_Preview_<%# Eval("P_ID") %>" value="1" checked="checked" />采用</label>
描述：<input type="text" name="P_Title_<%# Eval("P_ID") %>" value="<%# Eval("P_Title") %>" /></p>
</ItemTemplate></asp:Repeater>
未勾选“采用”的图片审核后删除。</td></tr>
<tr><td></td><td><asp:Button ID="Submit1" runat="server" Text="审核通过" /></td></tr>
</table>
</form>
<script>
for (var i = 0; i < 4; i++) {
  var h = document.getElementById('R_Rating_' + i), s = document.getElementById('Rating_' + i);
  if (h.value >= 1 && h.value <= 5) s.value = h.value; else h.value = s.value;
}
</script>
</body>
</html>
