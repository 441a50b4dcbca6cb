<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LinePicList.aspx.vb" Inherits="BrisaVia.Web.Admin_LinePicList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路图片</title></head>
<body>
<h3>线路图片：<%= LineName %></h3>
<p><a href="Admin_LinePic.aspx?Id=<%= LID %>">上传图片</a> <a href="Admin_LineList.aspx">线路列表</a></p>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<form method="post" action="Admin_LinePicList.aspx?LID=<%# LID %>&amp;act=edit">
  <img src="<%# BrisaVia.DbHelpers.StringExt.UpFolder & Eval("P_Pic") %>" alt="" height="80" />
  <input type="hidden" name="P_ID" value="<%# Eval("P_ID") %>" />
  标题 <input type="text" name="P_Title" value="<%# Eval("P_Title") %>" />
  排序 <input type="text" name="P_OrderId" value="<%# Eval("P_OrderId") %>" size="4" />
  <input type="submit" value="修改" />
  <%# IIf(Eval("P_Default") = 1, "封面", "<a href=""Admin_LinePicList.aspx?LID=" & LID & "&amp;act=default&amp;P_ID=" & Eval("P_ID") & """>设为封面</a>") %>
  <a href="Admin_LinePicList.aspx?LID=<%# LID %>&amp;act=del&amp;P_ID=<%# Eval("P_ID") %>" onclick="return confirm('确定删除这张图片吗？')">删除</a>
</form>
</ItemTemplate></asp:Repeater>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
