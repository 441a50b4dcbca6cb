<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelPicList.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelPicList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店图片</title></head>
<body>
<h3>酒店图片：<%= HotelName %></h3>
<p><a href="Admin_HotelPic.aspx?Id=<%= HId %>">上传图片</a> <a href="Admin_HotelList.aspx">酒店列表</a></p>
<table border="1">
<tr><th>图片</th><th>标题</th><th>排序</th><th>封面</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><a href="<%# StringExt.UpFolder & Eval("P_Pic") %>" target="_blank"><img src="<%# StringExt.FormatPic(StringExt.UpFolder & Eval("P_Pic"), "b") %>" height="60" alt="" /></a>
<form id="f<%# Eval("P_ID") %>" method="post" action="Admin_HotelPicList.aspx?act=edit&amp;HID=<%# HId %>"><input type="hidden" name="P_ID" value="<%# Eval("P_ID") %>" /></form></td>
<td><input name="P_Title" form="f<%# Eval("P_ID") %>" value="<%# Eval("P_Title") %>" /></td>
<td><input name="P_OrderId" form="f<%# Eval("P_ID") %>" value="<%# Eval("P_OrderId") %>" size="4" /></td>
<td><%# IIf(Eval("P_Default").ToString() = "1", "封面", "") %></td>
<td><input type="submit" form="f<%# Eval("P_ID") %>" value="保存" />
<a href="Admin_HotelPicList.aspx?act=default&amp;HID=<%# HId %>&amp;P_ID=<%# Eval("P_ID") %>">设为封面</a>
<a href="Admin_HotelPicList.aspx?act=del&amp;HID=<%# HId %>&amp;P_ID=<%# Eval("P_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
