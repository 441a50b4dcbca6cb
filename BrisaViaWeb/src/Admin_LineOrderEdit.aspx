<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_LineOrderEdit.aspx.vb" Inherits="BrisaVia.Web.Admin_LineOrderEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>线路订单</title></head>
<body>
<h3>线路订单</h3>
<p><a href="Admin_LineOrder.aspx">订单列表</a></p>
<form id="BrisaViaForm" runat="server">
<table>
  <tr><td>线路</td><td><asp:Label ID="O_LineName" runat="server" /></td></tr>
  <tr><td>会员</td><td><asp:Label ID="O_UserName" runat="server" /></td></tr>
  <tr><td>出团日期</td><td><asp:Label ID="O_StartDate" runat="server" /></td></tr>
  <tr><td>人数</td><td><asp:Label ID="O_Quantity" runat="server" /></td></tr>
  <tr><td>联系人</td><td><asp:Label ID="O_Contact" runat="server" /></td></tr>
  <tr><td>手机</td><td><asp:Label ID="O_Mobile" runat="server" /></td></tr>
  <tr><td>邮箱</td><td><asp:Label ID="O_Email" runat="server" /></td></tr>
  <tr><td>出游人</td><td><asp:Label ID="O_Visitor" runat="server" /></td></tr>
  <tr><td>备注</td><td><asp:Label ID="O_Text" runat="server" /></td></tr>
  <tr><td>金额</td><td><asp:Label ID="O_FeesCount" runat="server" /> 元</td></tr>
  <tr><td>积分</td><td><asp:Label ID="O_BonusCount" runat="server" /></td></tr>
  <tr><td>状态</td><td><asp:Label ID="MarkStr" runat="server" /> <asp:HyperLink ID="ReviewsLink" runat="server" />
    <asp:RadioButtonList ID="O_Mark" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
      <asp:ListItem Value="0">处理中</asp:ListItem>
      <asp:ListItem Value="1">已取消</asp:ListItem>
      <asp:ListItem Value="2">已处理(待出团)</asp:ListItem>
      <asp:ListItem Value="3">已出团(待点评)</asp:ListItem>
    </asp:RadioButtonList></td></tr>
  <tr><td>取消原因</td><td><asp:TextBox ID="O_CancelReason" runat="server" Columns="50" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
