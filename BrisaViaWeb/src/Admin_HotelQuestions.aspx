<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelQuestions.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelQuestions" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店问答</title></head>
<body>
<h3>酒店问答</h3>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<form method="post" action="Admin_HotelQuestions.aspx?act=save&amp;ID=<%# Eval("Q_ID") %>">
<fieldset><legend>#<%# Eval("Q_ID") %> <a href="Admin_HotelList.aspx?Key=<%# Server.UrlEncode(Eval("H_Name").ToString()) %>"><%# Eval("H_Name") %></a>
 — <%# Eval("U_Name") %>（<%# Eval("U_ID") %>） <%# Eval("Q_QDate") %></legend>
问题：<br /><textarea name="Q_Questions" rows="2" cols="70"><%# Server.HtmlEncode(Eval("Q_Questions").ToString()) %></textarea><br />
回答：<br /><textarea name="Q_Answers" rows="3" cols="70"><%# Server.HtmlEncode(Eval("Q_Answers").ToString().Replace("<br />", vbLf)) %></textarea><br />
<input type="submit" value="保存回答" />
<a href="Admin_HotelQuestions.aspx?act=del&amp;Q_ID=<%# Eval("Q_ID") %>" onclick="return confirm('确定删除？')">删除</a>
</fieldset>
</form>
</ItemTemplate></asp:Repeater>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
