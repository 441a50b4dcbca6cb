<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineList.aspx.vb" Inherits="BrisaVia.Web.Admin_LineList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路列表</title></head>
<body>
<h3>线路列表</h3>
<p><a href="Admin_Line.aspx">添加线路</a></p>
<form id="BrisaViaForm" runat="server" onsubmit="Search();return false;">
<asp:HiddenField ID="CategoryId" runat="server" /><asp:HiddenField ID="TopicsId" runat="server" />
分类 <select onchange="document.getElementById('CategoryId').value=this.value">
  <option value="0">全部分类</option>
<% For Each Row As System.Data.DataRow In New System.Data.DataView(BrisaVia.BLL.WebCache.Category.Read("LineCategory"), "", "T_Path", System.Data.DataViewRowState.CurrentRows).ToTable().Rows %>
  <option value="<%= Row("T_ID") %>"<%= IIf(Row("T_ID").ToString() = CategoryId.Value, " selected=""selected""", "") %>><%= New String("-"c, Math.Max(0, Split(Row("T_Path").ToString(), ",").Length - 3) * 2) & Row("T_Name") %></option>
<% Next %>
</select>
主题 <select onchange="document.getElementById('TopicsId').value=this.value">
  <option value="0">全部主题</option>
<% For Each Row As System.Data.DataRow In BrisaVia.BLL.WebCache.Category.Read("LineTopics").Rows %>
  <option value="<%= Row("T_ID") %>"<%= IIf(Row("T_ID").ToString() = TopicsId.Value, " selected=""selected""", "") %>><%= Row("T_Name") %></option>
<% Next %>
</select>
关键字 <asp:TextBox ID="Key" runat="server" />
<asp:CheckBox ID="TJ" runat="server" Text="推荐" />
<asp:CheckBox ID="Order" runat="server" Text="按最新排序" />
<input type="button" value="搜索" onclick="Search()" />
</form>
<script>
function Search() {
  location = 'Admin_LineList.aspx?TID1=' + document.getElementById('CategoryId').value + '&TID2=' + document.getElementById('TopicsId').value
    + '&Key=' + encodeURIComponent(document.getElementById('Key').value) + '&TJ=' + (document.getElementById('TJ').checked ? 1 : 0)
    + '&Order=' + (document.getElementById('Order').checked ? 1 : 0);
}
</script>
<form method="post" action="Admin_LineList.aspx?act=edit">
<table border="1">
  <tr><th>ID</th><th>线路名称</th><th>推荐</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><%# Eval("L_ID") %><input type="hidden" name="L_ID" value="<%# Eval("L_ID") %>" /></td>
    <td><%# Eval("L_Name") %></td>
    <td><%# IIf(Eval("L_TJ") = 1, "推荐", "") %></td>
    <td><input type="text" name="L_OrderID_<%# Eval("L_ID") %>" value="<%# Eval("L_OrderID") %>" size="4" /></td>
    <td><a href="Admin_Line.aspx?ID=<%# Eval("L_ID") %>">修改</a>
      <a href="Admin_LinePic.aspx?Id=<%# Eval("L_ID") %>">上传图片</a>
      <a href="Admin_LinePicList.aspx?LID=<%# Eval("L_ID") %>">图片</a>
      <a href="Admin_LineOrder.aspx?SId=<%# Eval("L_ID") %>">订单</a>
      <a href="Admin_LineList.aspx?act=del&amp;L_ID=<%# Eval("L_ID") %>" onclick="return confirm('删除线路将同时删除其图片、订单和问答，确定删除吗？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存排序" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
