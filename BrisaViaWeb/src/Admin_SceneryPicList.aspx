<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryPicList.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryPicList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>景点图片</title></head>
<body>
<h3>景点图片：<%= SceneryName %></h3>
<a href="Admin_SceneryPic.aspx?Id=<%= SId %>">上传图片</a> <a href="Admin_SceneryList.aspx">景点列表</a>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<form method="post" action="Admin_SceneryPicList.aspx?act=edit&amp;SId=<%= SId %>">
<p><img src="<%= StringExt.UpFolder %><%# Eval("P_Pic") %>" height="80" alt="" />
<input type="hidden" name="P_ID" value="<%# Eval("P_ID") %>" />
标题：<input type="text" name="P_Title" value="<%# Eval("P_Title") %>" />
排序：<input type="text" name="P_OrderId" value="<%# Eval("P_OrderId") %>" size="4" />
<input type="submit" value="保存" />
<%# IIf(Eval("P_Default").ToString() = "1", "默认图片", "<a href=""Admin_SceneryPicList.aspx?act=default&amp;SId=" & SId & "&amp;P_ID=" & Eval("P_ID") & """>设为默认</a>") %>
<a href="Admin_SceneryPicList.aspx?act=del&amp;SId=<%= SId %>&amp;P_ID=<%# Eval("P_ID") %>" onclick="return confirm('确定删除？')">删除</a></p>
</form>
</ItemTemplate></asp:Repeater>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
