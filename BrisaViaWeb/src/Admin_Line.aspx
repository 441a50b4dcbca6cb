<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Line.aspx.vb" Inherits="BrisaVia.Web.Admin_Line" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路</title></head>
<body>
<h3><asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_LineList.aspx">线路列表</a></p>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="RanNum" runat="server" />
<table>
  <tr><td>线路名称</td><td><asp:TextBox ID="L_Name" runat="server" Columns="50" /></td></tr>
  <tr><td>线路分类</td><td><asp:HiddenField ID="L_CategoryId" runat="server" />
    <select id="CategoryPicker" onchange="document.getElementById('L_CategoryId').value=this.value">
      <option value="0">请选择分类</option>
<% For Each Row As System.Data.DataRow In New System.Data.DataView(BrisaVia.BLL.WebCache.Category.Read("LineCategory"), "", "T_Path", System.Data.DataViewRowState.CurrentRows).ToTable().Rows %>
      <option value="<%= Row("T_ID") %>"<%= IIf(Row("T_ID").ToString() = L_CategoryId.Value, " selected=""selected""", "") %>><%= New String("-"c, Math.Max(0, Split(Row("T_Path").ToString(), ",").Length - 3) * 2) & Row("T_Name") %></option>
<% Next %>
    </select></td></tr>
  <tr><td>线路主题</td><td><asp:CheckBoxList ID="L_TopicsId" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
  <tr><td>门市价</td><td><asp:TextBox ID="L_RackRate" runat="server" /> 元</td></tr>
  <tr><td>成人价</td><td><asp:TextBox ID="L_Price" runat="server" /> 元</td></tr>
  <tr><td>儿童价</td><td><asp:TextBox ID="L_ChildrenPrice" runat="server" /> 元</td></tr>
  <tr><td>成人积分</td><td><asp:TextBox ID="L_Bonus" runat="server" /></td></tr>
  <tr><td>儿童积分</td><td><asp:TextBox ID="L_ChildrenBonus" runat="server" /></td></tr>
  <tr><td>出团日期</td><td><asp:TextBox ID="L_StartDate" runat="server" Columns="50" /><br />
    填“天天发团”，或日期如“5-1,5-15”，或星期如“一,三,六”，或每月几号如“1,15”</td></tr>
  <tr><td>特价</td><td><asp:TextBox ID="L_SpecialPrice" runat="server" TextMode="MultiLine" Rows="4" Columns="40" /><br />
    每行一条：月-日:成人价:儿童价，如“5-1:1999:999”</td></tr>
  <tr><td>交通</td><td><asp:TextBox ID="L_Traffic" runat="server" Columns="50" /></td></tr>
  <tr><td>早订优惠</td><td><asp:TextBox ID="L_EarlyBird" runat="server" Columns="50" /></td></tr>
  <tr><td>行程天数</td><td><asp:DropDownList ID="L_TravelDays" runat="server" onchange="Days()">
    <asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem>
    <asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem>
    <asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem>
  </asp:DropDownList> 天</td></tr>
  <tr><td>行程安排</td><td><div style="display:none"><asp:TextBox ID="L_Title" runat="server" /><asp:TextBox ID="L_Text" runat="server" TextMode="MultiLine" /></div>
    <div id="DayList"></div></td></tr>
  <tr><td>特色服务</td><td><asp:TextBox ID="L_SpecialServices" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>预订须知</td><td><asp:TextBox ID="L_BookNotes" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>温馨提示</td><td><asp:TextBox ID="L_Reminder" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>费用包含</td><td><asp:TextBox ID="L_FeeIncludes" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>费用不含</td><td><asp:TextBox ID="L_FeeNoIncludes" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>自费项目</td><td><asp:TextBox ID="L_OptionalActivities" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>购物安排</td><td><asp:TextBox ID="L_Shop" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
  <tr><td>推荐</td><td><asp:CheckBox ID="L_TJ" runat="server" Text="推荐线路" /></td></tr>
  <tr><td>排序</td><td><asp:TextBox ID="L_OrderId" runat="server" Text="0" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
<script>
// The day-by-day itinerary: one title and one text per day, posted as L_Title_n and L_Text_n.
// On edit the stored titles and texts arrive joined by "|" in the hidden L_Title and L_Text.
var Titles = document.getElementById('L_Title').value.split('|');
var Texts = document.getElementById('L_Text').value.split('|');
for (var d = 0; d < Texts.length; d++) Texts[d] = Texts[d].replace(/<br \/>/g, '\n').replace(/<(\/?)(b|u|i|s|sup|sub)>/g, '[$1$2]').replace(/&nbsp;/g, ' ').replace(/&lt;/g, '<').replace(/&gt;/g, '>').replace(/&amp;/g, '&');
function Days() {
  var n = parseInt(document.getElementById('L_TravelDays').value), i, e, html = '';
  for (i = 1; i <= n; i++) {
    e = document.getElementById('L_Title_' + i); if (e) Titles[i - 1] = e.value;
    e = document.getElementById('L_Text_' + i); if (e) Texts[i - 1] = e.value;
  }
  for (i = 1; i <= n; i++) {
    html += '<p>第' + i + '天 标题：<input type="text" size="50" name="L_Title_' + i + '" id="L_Title_' + i + '" /><br />'
      + '<textarea rows="4" cols="60" name="L_Text_' + i + '" id="L_Text_' + i + '"></textarea></p>';
  }
  document.getElementById('DayList').innerHTML = html;
  for (i = 1; i <= n; i++) {
    document.getElementById('L_Title_' + i).value = Titles[i - 1] || '';
    document.getElementById('L_Text_' + i).value = Texts[i - 1] || '';
  }
}
Days();
</script>
</body>
</html>
