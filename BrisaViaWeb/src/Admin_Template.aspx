<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Template.aspx.vb" Inherits="BrisaVia.Web.Admin_Template" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="BrisaVia.BLL" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>模板管理</title>
<script>
function Rename(path, name) {
  var n = prompt('新名称（不含扩展名）', name);
  if (n) location = 'Admin_Template.aspx?act=movefile&ID=<%= ThisID %>&Path=' + encodeURIComponent(path) + '&Name=' + encodeURIComponent(n);
}
</script>
</head>
<body>
<asp:Label ID="js" runat="server" />
<h3>模板管理</h3>
<p><a href="Admin_Template.aspx?act=generate" onclick="return confirm('重新生成当前模板的全部页面？')">生成全站页面</a></p>
<table border="1">
<tr><th>ID</th><th>模板名称</th><th>目录</th><th>状态</th><th>操作</th></tr>
<% For Each Row As DataRow In WebCache.Category.Read("Template").Rows %>
<tr><td><%= Row("T_ID") %></td>
<td><form method="post" action="Admin_Template.aspx?act=edit&amp;ID=<%= Row("T_ID") %>"><input name="Edit_T_Name" value="<%= Row("T_Name") %>" /> <input type="submit" value="改名" /></form></td>
<td><%= Row("T_Folder") %></td>
<td><%= IIf(Row("T_ID") = T_DefaultID, "默认模板", "") %></td>
<td><a href="Admin_Template.aspx?ID=<%= Row("T_ID") %>">浏览文件</a>
<% If Row("T_ID") <> T_DefaultID Then %>
<a href="Admin_Template.aspx?act=default&amp;ID=<%= Row("T_ID") %>" onclick="return confirm('设为默认模板将重新生成全站页面，确定？')">设为默认</a>
<a href="Admin_Template.aspx?act=del&amp;ID=<%= Row("T_ID") %>" onclick="return confirm('删除模板及其全部文件，确定？')">删除</a>
<% End If %></td></tr>
<% Next %>
</table>
<h4>添加模板</h4>
<form method="post" action="Admin_Template.aspx?act=add">
名称：<input name="T_Name" /> 目录：<input name="T_Folder" /> <input type="submit" value="添加" />
</form>
<h4>模板文件：<asp:Label ID="navIgation" runat="server" /></h4>
<table border="1">
<tr><th>名称</th><th>类型</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# IIf(Eval("T_Ext") = "", "<a href=""Admin_Template.aspx?ID=" & ThisID & "&amp;Path=" & Eval("T_FilePath") & """>" & Eval("T_Name") & "</a>", Eval("T_Name") & Eval("T_Ext")) %></td>
<td><%# IIf(Eval("T_Ext") = "", "文件夹", Eval("T_Ext")) %></td>
<td><%# IIf(",.html,.css,.js,".Contains("," & Eval("T_Ext") & ",") AndAlso Eval("T_Ext") <> "", "<a href=""Admin_TemplateEdit.aspx?ID=" & ThisID & "&amp;Path=" & Eval("T_FilePath") & """>编辑</a>", "") %>
<a href="javascript:Rename('<%# Eval("T_FilePath") %>','<%# Eval("T_Name") %>')">改名</a>
<a href="Admin_Template.aspx?act=delfile&amp;ID=<%# ThisID %>&amp;Path=<%# Eval("T_FilePath") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<h4>新建文件或文件夹</h4>
<form method="post" action="Admin_Template.aspx?act=addfile&amp;ID=<%= ThisID %>&amp;Path=<%= Path %>">
名称：<input name="T_Name" /> (如 index.html、style.css；不带扩展名为文件夹) <input type="submit" value="新建" />
</form>
<h4>上传文件</h4>
<form method="post" enctype="multipart/form-data" action="Admin_Template.aspx?act=upfile&amp;ID=<%= ThisID %>&amp;Path=<%= Path %>">
<input type="file" name="File1" /> <input type="file" name="File2" /> <input type="file" name="File3" /> <input type="submit" value="上传" />
</form>
</body>
</html>
