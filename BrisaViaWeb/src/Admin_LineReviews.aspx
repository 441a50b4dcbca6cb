<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineReviews.aspx.vb" Inherits="BrisaVia.Web.Admin_LineReviews" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>审核线路点评</title></head>
<body>
<h3>审核线路点评：<asp:Label ID="LineName" runat="server" /></h3>
<p><a href="Admin_LineOrder.aspx">订单列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="R_Rating_0" runat="server" /><asp:HiddenField ID="R_Rating_1" runat="server" />
<asp:HiddenField ID="R_Rating_2" runat="server" /><asp:HiddenField ID="R_Rating_3" runat="server" />
<table>
<% For I As Integer = 0 To 3 %>
  <tr><td>评分<%= I + 1 %></td><td><select id="Rating_<%= I %>" onchange="document.getElementById('R_Rating_<%= I %>').value=this.value">
    <option value="1">1分</option><option value="2">2分</option><option value="3">3分</option><option value="4">4分</option><option value="5">5分</option>
  </select></td></tr>
<% Next %>
  <tr><td>印象</td><td><asp:CheckBoxList ID="R_Impression" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
  <tr><td>点评内容</td><td><asp:TextBox ID="R_Text" runat="server" TextMode="MultiLine" Rows="5" Columns="60" /></td></tr>
  <tr><td>照片</td><td>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
    <p><img src="<%# BrisaVia.DbHelpers.StringExt.UpFolder & Eval("P_Pic") %>" alt="" height="80" />
      <label><input type="checkbox" name="P_Preview_<%# Eval("P_ID") %>" value="<%# Eval("P_Preview") %>" checked="checked" />采用</label>
      描述 <input type="text" name="P_Title_<%# Eval("P_ID") %>" value="<%# Eval("P_Title") %>" /></p>
</ItemTemplate></asp:Repeater>
    未勾选“采用”的照片将被删除</td></tr>
  <tr><td></td><td><asp:Button ID="Submit1" runat="server" Text="审核通过并发布" /></td></tr>
</table>
</form>
<script>
for (var i = 0; i < 4; i++) {
  var v = document.getElementById('R_Rating_' + i).value;
  if (v < 1 || v > 5) { v = 5; document.getElementById('R_Rating_' + i).value = v; }
  document.getElementById('Rating_' + i).value = v;
}
</script>
</body>
</html>
