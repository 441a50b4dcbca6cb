<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_HotelOrderEdit.aspx.vb" Inherits="BrisaVia.Web.Admin_HotelOrderEdit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>酒店订单处理</title></head>
<body>
<h3>酒店订单处理</h3>
<p><a href="Admin_HotelOrder.aspx">订单列表</a></p>
<form id="BrisaViaForm" runat="server">
<table border="1">
<tr><td>酒店</td><td><asp:Label ID="O_HotelName" runat="server" /></td></tr>
<tr><td>房间</td><td><asp:Label ID="O_RoomName" runat="server" /></td></tr>
<tr><td>间数</td><td><asp:Label ID="O_Rooms" runat="server" /></td></tr>
<tr><td>会员</td><td><asp:Label ID="O_UserName" runat="server" /></td></tr>
<tr><td>入住日期</td><td><asp:Label ID="O_StartDate" runat="server" /></td></tr>
<tr><td>离店日期</td><td><asp:Label ID="O_StopDate" runat="server" /></td></tr>
<tr><td>最晚到店</td><td><asp:Label ID="O_Arrivelatetime" runat="server" /></td></tr>
<tr><td>入住人</td><td><asp:Label ID="O_ComeNames" runat="server" /></td></tr>
<tr><td>联系人</td><td><asp:Label ID="O_Contact" runat="server" /></td></tr>
<tr><td>手机</td><td><asp:Label ID="O_Mobile" runat="server" /></td></tr>
<tr><td>邮箱</td><td><asp:Label ID="O_Email" runat="server" /></td></tr>
<tr><td>备注</td><td><asp:Label ID="O_Text" runat="server" /></td></tr>
<tr><td>金额</td><td><asp:Label ID="O_FeesCount" runat="server" /></td></tr>
<tr><td>奖金</td><td><asp:Label ID="O_BonusCount" runat="server" /></td></tr>
<tr><td>状态</td><td><asp:RadioButtonList ID="O_Mark" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="0">待处理</asp:ListItem><asp:ListItem Value="1">已取消</asp:ListItem><asp:ListItem Value="2">已确认</asp:ListItem><asp:ListItem Value="3">已入住</asp:ListItem>
</asp:RadioButtonList><asp:Label ID="MarkStr" runat="server" /> <asp:HyperLink ID="ReviewsLink" runat="server" /></td></tr>
<tr><td>取消原因</td><td><asp:TextBox ID="O_CancelReason" runat="server" Columns="50" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
</table>
</form>
</body>
</html>
