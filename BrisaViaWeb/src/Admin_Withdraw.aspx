<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Withdraw.aspx.vb" Inherits="BrisaVia.Web.Admin_Withdraw" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>处理提现申请</title></head>
<body>
<form id="BrisaViaForm" runat="server">
<table border="1">
<tr><td>金额</td><td><asp:Label ID="W_Money" runat="server" /></td></tr>
<tr><td>开户银行</td><td><asp:Label ID="W_BankName" runat="server" /></td></tr>
<tr><td>开户名</td><td><asp:Label ID="W_KardName" runat="server" /></td></tr>
<tr><td>卡号</td><td><asp:Label ID="W_KardID" runat="server" /></td></tr>
<tr><td>身份证号</td><td><asp:Label ID="W_CardId" runat="server" /></td></tr>
<tr><td>手机</td><td><asp:Label ID="W_Mobile" runat="server" /></td></tr>
<tr><td>备注</td><td><asp:Label ID="W_Bak" runat="server" /></td></tr>
<tr><td>状态</td><td><asp:Label ID="MarkStr" runat="server" />
<asp:RadioButtonList ID="W_Mark" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">待处理</asp:ListItem><asp:ListItem Value="1">拒绝</asp:ListItem><asp:ListItem Value="2">已提现</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>拒绝原因</td><td><asp:TextBox ID="W_RejectReason" runat="server" Columns="50" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存" /> <a href="Admin_WithdrawList.aspx">返回列表</a></td></tr>
</table>
</form>
</body>
</html>
