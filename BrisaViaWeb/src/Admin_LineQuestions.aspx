<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineQuestions.aspx.vb" Inherits="BrisaVia.Web.Admin_LineQuestions" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路问答</title></head>
<body>
<h3>线路问答</h3>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<form method="post" action="Admin_LineQuestions.aspx?act=save&amp;ID=<%# Eval("Q_ID") %>">
<table border="1">
  <tr><td>线路</td><td><a href="Admin_Line.aspx?ID=<%# Eval("L_ID") %>"><%# Eval("L_Name") %></a>
    会员 <a href="Admin_LineOrder.aspx?UId=<%# Eval("U_ID") %>"><%# Eval("U_Name") %></a> <%# Eval("Q_QDate") %></td></tr>
  <tr><td>问题</td><td><textarea name="Q_Questions" rows="2" cols="60"><%# Eval("Q_Questions") %></textarea></td></tr>
  <tr><td>回答</td><td><textarea name="Q_Answers" rows="3" cols="60"><%# Replace(Eval("Q_Answers").ToString(), "<br />", vbLf) %></textarea></td></tr>
  <tr><td></td><td><input type="submit" value="保存回答" />
    <a href="Admin_LineQuestions.aspx?act=del&amp;Q_ID=<%# Eval("Q_ID") %>" onclick="return confirm('确定删除这条问答吗？')">删除</a></td></tr>
</table>
</form>
</ItemTemplate></asp:Repeater>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
