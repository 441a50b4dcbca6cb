<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_SceneryOrderEdit.aspx.vb" Inherits="BrisaVia.Web.Admin_SceneryOrderEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>门票订单</title></head>
<body>
<h3>门票订单</h3>
<a href="Admin_SceneryOrder.aspx">订单列表</a>
<form id="BrisaViaForm" runat="server">
<table border="1">
<tr><td>景点</td><td><asp:Label ID="O_SceneryName" runat="server" /></td></tr>
<tr><td>门票</td><td><asp:Label ID="O_TicketsName" runat="server" /></td></tr>
<tr><td>数量</td><td><asp:Label ID="O_Quantity" runat="server" /></td></tr>
<tr><td>会员</td><td><asp:Label ID="O_UserName" runat="server" /></td></tr>
<tr><td>游玩日期</td><td><asp:Label ID="O_PlayDate" runat="server" /></td></tr>
<tr><td>联系人</td><td><asp:Label ID="O_Contact" runat="server" /></td></tr>
<tr><td>手机</td><td><asp:Label ID="O_Mobile" runat="server" /></td></tr>
<tr><td>邮箱</td><td><asp:Label ID="O_Email" runat="server" /></td></tr>
<tr><td>金额</td><td><asp:Label ID="O_FeesCount" runat="server" /></td></tr>
<tr><td>奖金</td><td><asp:Label ID="O_BonusCount" runat="server" /></td></tr>
<tr><td>状态</td><td><asp:RadioButtonList ID="O_Mark" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="0">处理中</asp:ListItem><asp:ListItem Value="1">已取消</asp:ListItem>
<asp:ListItem Value="2">已确认</asp:ListItem><asp:ListItem Value="3">已消费</asp:ListItem>
</asp:RadioButtonList><asp:Label ID="MarkStr" runat="server" /> <asp:HyperLink ID="ReviewsLink" runat="server" /></td></tr>
<tr><td>取消原因</td><td><asp:TextBox ID="O_CancelReason" runat="server" Columns="60" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
