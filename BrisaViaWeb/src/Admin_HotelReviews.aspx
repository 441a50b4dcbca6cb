<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelReviews.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelReviews" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店点评审核</title>
<script>
// Each rating is a hidden field; the select beside it shows and sets it.
window.onload = function () {
  for (var i = 0; i < 4; i++) document.getElementById('Rate_' + i).value = document.getElementById('R_Rating_' + i).value;
};
function SetRate(i, v) { document.getElementById('R_Rating_' + i).value = v; }
</script>
</head>
<body>
<h3>酒店点评审核：<asp:Label ID="HotelName" runat="server" /></h3>
<p><a href="Admin_HotelOrder.aspx">订单列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="R_Rating_0" runat="server" /><asp:HiddenField ID="R_Rating_1" runat="server" />
<asp:HiddenField ID="R_Rating_2" runat="server" /><asp:HiddenField ID="R_Rating_3" runat="server" />
<table border="1">
<% Dim Names() As String = {"位置", "设施", "服务", "卫生"} %>
<% For i As Integer = 0 To 3 %>
<tr><td><%= Names(i) %>评分</td><td><select id="Rate_<%= i %>" onchange="SetRate(<%= i %>, this.value)">
<option value="1">1</option><option value="2">2</option><option value="3">3</option><option value="4">4</option><option value="5">5</option></select></td></tr>
<% Next %>
<tr><td>印象</td><td><asp:CheckBoxList ID="R_Impression" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /><br />只能保留会员选过的印象</td></tr>
<tr><td>点评内容</td><td><asp:TextBox ID="R_Text" runat="server" TextMode="MultiLine" Rows="6" Columns="60" /></td></tr>
<tr><td>图片</td><td>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<div><a href="<%# StringExt.UpFolder & Eval("P_Pic") %>" target="_blank"><img src="<%# StringExt.UpFolder & Eval("P_Pic") %>" height="80" alt="" /></a><br />
<label><input type="checkbox" name="P_Preview_<%# Eval("P_ID") %>" value="<%# Eval("P_Preview") %>" checked="checked" /> 通过<%# IIf(Eval("P_Preview").ToString() = "0", "（尺寸不符，需裁剪）", "") %></label>
描述：<input name="P_Title_<%# Eval("P_ID") %>" value="<%# Eval("P_Title") %>" /></div>
</ItemTemplate></asp:Repeater>
未勾选的图片将被删除</td></tr>
<tr><td></td><td><asp:Button ID="Submit1" runat="server" Text="审核通过并发布" /></td></tr>
</table>
</form>
</body>
</html>
