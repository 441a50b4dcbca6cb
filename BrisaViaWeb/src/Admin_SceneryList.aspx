<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryList.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>景点列表</title></head>
<body>
<h3>景点列表 <asp:Label ID="navIgation" runat="server" /></h3>
<a href="Admin_Scenery.aspx">添加景点</a>
<form id="BrisaViaForm" runat="server">
城市：<asp:DropDownList ID="SCity" runat="server"><asp:ListItem Value="0">全部城市</asp:ListItem></asp:DropDownList>
分类：<asp:DropDownList ID="SCategory" runat="server"><asp:ListItem Value="0">全部分类</asp:ListItem></asp:DropDownList>
名称：<asp:TextBox ID="Key" runat="server" />
<asp:CheckBox ID="TJ" runat="server" Text="只看推荐" />
<asp:CheckBox ID="Order" runat="server" Text="按ID排序" />
<input type="button" value="搜索" onclick="Search()" />
</form>
<form method="post" action="Admin_SceneryList.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>景点名称</th><th>推荐</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("S_ID") %><input type="hidden" name="S_ID" value="<%# Eval("S_ID") %>" /></td>
<td><%# Eval("S_Name") %></td>
<td><%# IIf(Eval("S_Tj").ToString() = "1", "推荐", "") %></td>
<td><input type="text" name="S_OrderID_<%# Eval("S_ID") %>" value="<%# Eval("S_OrderID") %>" size="4" /></td>
<td><a href="Admin_Scenery.aspx?ID=<%# Eval("S_ID") %>">修改</a>
<a href="Admin_TicketsList.aspx?ID=<%# Eval("S_ID") %>">门票</a>
<a href="Admin_Tickets.aspx?SID=<%# Eval("S_ID") %>">添加门票</a>
<a href="Admin_SceneryPicList.aspx?SId=<%# Eval("S_ID") %>">图片</a>
<a href="Admin_SceneryPic.aspx?Id=<%# Eval("S_ID") %>">上传图片</a>
<a href="Admin_SceneryOrder.aspx?SId=<%# Eval("S_ID") %>">订单</a>
<a href="Admin_SceneryList.aspx?act=del&amp;S_ID=<%# Eval("S_ID") %>" onclick="return confirm('确定删除？景点的门票、图片、订单和问答会一并删除！')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存排序" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
<script>
function Search() {
  var g = function (id) { return document.getElementById(id); };
  location = 'Admin_SceneryList.aspx?CID=' + g('SCity').value + '&TID=' + g('SCategory').value
    + '&Key=' + encodeURIComponent(g('Key').value) + '&TJ=' + (g('TJ').checked ? 1 : 0) + '&Order=' + (g('Order').checked ? 1 : 0);
}
</script>
</body>
</html>
