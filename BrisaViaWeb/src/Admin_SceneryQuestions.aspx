<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryQuestions.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryQuestions" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>景点问答</title></head>
<body>
<h3>景点问答</h3>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<form method="post" action="Admin_SceneryQuestions.aspx?act=save&amp;ID=<%# Eval("Q_ID") %>">
<table border="1" width="100%">
<tr><td width="120">景点</td><td><%# Eval("S_Name") %>（<%# Eval("U_Name") %> 提问于 <%# Eval("Q_QDate") %>）</td></tr>
<tr><td>问题</td><td><input type="text" name="Q_Questions" value="<%# Eval("Q_Questions") %>" size="80" /></td></tr>
<tr><td>回答</td><td><textarea name="Q_Answers" rows="3" cols="80"><%# Eval("Q_Answers").ToString().Replace("<br />", vbCrLf) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存回答" />
<a href="Admin_SceneryQuestions.aspx?act=del&amp;Q_ID=<%# Eval("Q_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</table>
</form>
</ItemTemplate></asp:Repeater>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
