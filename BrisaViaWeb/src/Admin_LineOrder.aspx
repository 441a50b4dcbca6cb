<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineOrder.aspx.vb" Inherits="BrisaVia.Web.Admin_LineOrder" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路订单</title></head>
<body>
<h3><a href="Admin_LineOrder.aspx">线路订单</a></h3>
<form id="BrisaViaForm" runat="server" onsubmit="Search();return false;">
<asp:DropDownList ID="T" runat="server">
  <asp:ListItem Value="0">搜索方式</asp:ListItem>
  <asp:ListItem Value="1">订单号</asp:ListItem>
  <asp:ListItem Value="2">会员名</asp:ListItem>
</asp:DropDownList>
<asp:TextBox ID="Key" runat="server" />
<input type="button" value="搜索" onclick="Search()" />
</form>
<script>
function Search() {
  location = 'Admin_LineOrder.aspx?SId=<%= Val(Request.QueryString("SId")) %>&UId=<%= Val(Request.QueryString("UId")) %>&t='
    + document.getElementById('T').value + '&key=' + encodeURIComponent(document.getElementById('Key').value);
}
</script>
<table border="1">
  <tr><th>订单号</th><th>线路</th><th>会员</th><th>出团日期</th><th>成人</th><th>儿童</th><th>金额</th><th>积分</th><th>状态</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><a href="Admin_LineOrderEdit.aspx?Id=<%# Eval("O_ID") %>"><%# Eval("O_Number") %></a></td>
    <td><a href="Admin_LineOrder.aspx?SId=<%# Eval("O_LineId") %>"><%# Eval("L_Name") %></a></td>
    <td><a href="Admin_LineOrder.aspx?UId=<%# Eval("U_ID") %>"><%# Eval("U_Name") %></a></td>
    <td><%# Eval("O_StartDate", "{0:yyyy-MM-dd}") %></td>
    <td><%# Eval("o_adult") %></td>
    <td><%# Eval("o_children") %></td>
    <td><%# Eval("O_FeesCount") %></td>
    <td><%# Eval("O_BonusCount") %></td>
    <td><%# Choose(Eval("O_Mark") + 1, "处理中", "已取消", "已处理(待出团)", "已出团(待点评)", "<a href=""Admin_LineReviews.aspx?id=" & Eval("O_ID") & """>已点评(待审核)</a>", "已结束") %></td>
    <td><a href="Admin_LineOrderEdit.aspx?Id=<%# Eval("O_ID") %>">查看</a>
      <a href="Admin_LineOrder.aspx?act=del&amp;ID=<%# Eval("O_ID") %>" onclick="return confirm('确定删除这个订单吗？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
