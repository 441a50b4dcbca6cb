<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelList.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<%@ Import Namespace="BrisaVia.BLL" %>
<%@ Import Namespace="System.Data" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店列表</title>
<script>
// The filters are read from the query string on a first load only, so searching navigates.
function Search() {
  var v = function (id) { return document.getElementById(id); };
  location = 'Admin_HotelList.aspx?CID=' + v('CityId').value + '&TID=' + v('CategoryId').value +
    '&Key=' + encodeURIComponent(v('Key').value) + (v('TJ').checked ? '&TJ=1' : '') + (v('Order').checked ? '&Order=1' : '');
  return false;
}
</script>
</head>
<body>
<h3>酒店列表 <asp:Label ID="navIgation" runat="server" /></h3>
<p><a href="Admin_Hotel.aspx">添加酒店</a></p>
<form id="BrisaViaForm" runat="server" onsubmit="return Search()">
<asp:HiddenField ID="CityId" runat="server" /><asp:HiddenField ID="CategoryId" runat="server" />
城市：<select onchange="document.getElementById('CityId').value=this.value"><option value="0">全部</option>
<% For Each r As DataRow In WebCache.Category.Read("City").Rows %><option value="<%= r("T_ID") %>"<%= IIf(r("T_ID").ToString() = CityId.Value, " selected=""selected""", "") %>><%= r("T_Name") %></option><% Next %>
</select>
分类：<select onchange="document.getElementById('CategoryId').value=this.value"><option value="0">全部</option>
<% For Each r As DataRow In WebCache.Category.Read("HotelCategory").Rows %><option value="<%= r("T_ID") %>"<%= IIf(r("T_ID").ToString() = CategoryId.Value, " selected=""selected""", "") %>><%= r("T_Name") %></option><% Next %>
</select>
关键字：<asp:TextBox ID="Key" runat="server" />
<asp:CheckBox ID="TJ" runat="server" Text="推荐" />
<asp:CheckBox ID="Order" runat="server" Text="按ID排序" />
<input type="submit" value="搜索" />
</form>
<form method="post" action="Admin_HotelList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>酒店名称</th><th>推荐</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("H_ID") %><input type="hidden" name="H_ID" value="<%# Eval("H_ID") %>" /></td>
<td><%# Eval("H_Name") %></td><td><%# IIf(Eval("H_Tj").ToString() = "1", "是", "") %></td>
<td><input name="H_OrderID_<%# Eval("H_ID") %>" value="<%# Eval("H_OrderID") %>" size="4" /></td>
<td><a href="Admin_Hotel.aspx?ID=<%# Eval("H_ID") %>">修改</a>
<a href="Admin_RoomList.aspx?ID=<%# Eval("H_ID") %>">房间</a>
<a href="Admin_Room.aspx?HID=<%# Eval("H_ID") %>">添加房间</a>
<a href="Admin_HotelPicList.aspx?HID=<%# Eval("H_ID") %>">图片</a>
<a href="Admin_HotelPic.aspx?Id=<%# Eval("H_ID") %>">上传图片</a>
<a href="Admin_HotelOrder.aspx?HId=<%# Eval("H_ID") %>">订单</a>
<a href="Admin_HotelList.aspx?act=del&amp;H_ID=<%# Eval("H_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存排序" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
