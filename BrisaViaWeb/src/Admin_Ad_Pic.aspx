<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Ad_Pic.aspx.vb" Inherits="BrisaVia.Web.Admin_Ad_Pic" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>图片广告</title>
<script>
// Upload.aspx calls this with the uploaded file's name; id 0 is the add form, else the advert's A_ID.
function UpReturn(err, path, id) {
  if (err != '') { alert(err); return; }
  document.getElementById(id > 0 ? 'A_Text_' + id : 'A_Text').value = path;
  document.getElementById('Pic_' + id).src = '<%= UpFolder %>' + path;
}
</script>
</head>
<body>
<h3>图片广告</h3>
<p><a href="Admin_Ad_Text.aspx">文字广告</a> | <a href="Admin_Ad_Code1.aspx">代码广告</a></p>
<form method="post" action="Admin_Ad_Pic.aspx?act=edit">
<table border="1">
<tr><th>编号</th><th>图片</th><th>链接地址</th><th>说明</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("A_OrderId") %><input type="hidden" name="A_ID" value="<%# Eval("A_ID") %>" /></td>
<td><img id="Pic_<%# Eval("A_ID") %>" src="<%# UpFolder & Eval("A_Pic") %>" alt="" height="60" />
<input type="hidden" id="A_Text_<%# Eval("A_ID") %>" name="A_Text_<%# Eval("A_ID") %>" value="<%# Eval("A_Pic") %>" /><br />
<iframe src="Upload.aspx?r=<%# Eval("A_RanNum") %>&amp;ID=<%# Eval("A_ID") %>" width="300" height="40" frameborder="0" scrolling="no"></iframe></td>
<td><input type="text" name="A_Url_<%# Eval("A_ID") %>" value="<%# Server.HtmlEncode(Eval("A_Url")) %>" size="30" /></td>
<td><input type="text" name="A_Description_<%# Eval("A_ID") %>" value="<%# Server.HtmlEncode(Eval("A_Description")) %>" size="20" /></td>
<td><a href="Admin_Ad_Pic.aspx?act=del&amp;ID=<%# Eval("A_ID") %>" onclick="return confirm('确定删除？只能从最后一条开始删除。')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存修改" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
<h4>添加图片广告（编号自动排在最后）</h4>
<form method="post" action="Admin_Ad_Pic.aspx?act=add">
<input type="hidden" name="A_RanNum" value="<%= RanNum %>" />
<input type="hidden" id="A_Text" name="A_Text" />
<table border="1">
<tr><td>图片</td><td><img id="Pic_0" src="" alt="" height="60" /><br />
<iframe src="Upload.aspx?r=<%= RanNum %>&amp;ID=0" width="300" height="40" frameborder="0" scrolling="no"></iframe></td></tr>
<tr><td>链接地址</td><td><input type="text" name="A_Url" value="http://" size="40" /></td></tr>
<tr><td>说明</td><td><input type="text" name="A_Description" size="40" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
