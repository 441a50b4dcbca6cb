<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelBrand.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelBrand" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店品牌</title>
<script>
// Upload.aspx (in the iframes below) calls this after each upload; id 0 is the new brand's logo, else the brand's T_ID.
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  var f = document.getElementsByName(id == 0 ? 'T_Logo' : 'T_Logo_' + id)[0];
  f.value = path;
  document.getElementById('Logo_' + id).src = '<%= StringExt.UpFolder %>' + path;
}
</script>
</head>
<body>
<h3>酒店品牌</h3>
<form method="post" action="Admin_HotelBrand.aspx?act=edit">
<table border="1">
<tr><th>ID</th><th>名称</th><th>Logo</th><th>排序</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("T_ID") %><input type="hidden" name="T_ID" value="<%# Eval("T_ID") %>" /></td>
<td><input name="T_Name_<%# Eval("T_ID") %>" value="<%# Eval("T_Name") %>" /></td>
<td><img id="Logo_<%# Eval("T_ID") %>" src="<%# StringExt.UpFolder & Eval("T_Logo") %>" height="30" alt="" />
<input type="hidden" name="T_Logo_<%# Eval("T_ID") %>" value="<%# Eval("T_Logo") %>" />
<iframe src="Upload.aspx?r=<%# Eval("T_RanNum") %>&amp;t=&amp;ID=<%# Eval("T_ID") %>" width="260" height="30" frameborder="0"></iframe></td>
<td><input name="T_OrderID_<%# Eval("T_ID") %>" value="<%# Eval("T_OrderId") %>" size="4" /></td>
<td><a href="Admin_HotelBrand.aspx?act=del&amp;T_ID=<%# Eval("T_ID") %>" onclick="return confirm('删除品牌将同时删除其下所有酒店，确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<form id="BrisaViaForm" runat="server">
<h4>添加品牌</h4>
<asp:HiddenField ID="T_RanNum" runat="server" />
名称：<input name="T_Name" /> 排序：<input name="T_OrderID" value="0" size="4" /><br />
Logo：<img id="Logo_0" height="30" alt="" /><input type="hidden" name="T_Logo" value="" />
<iframe src="Upload.aspx?r=<%= T_RanNum.Value %>&amp;t=&amp;ID=0" width="260" height="30" frameborder="0"></iframe><br />
<asp:Button ID="Button1" runat="server" Text="添加" />
</form>
</body>
</html>
