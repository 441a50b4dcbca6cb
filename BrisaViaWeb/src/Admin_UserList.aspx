<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_UserList.aspx.vb" Inherits="BrisaVia.Web.Admin_UserList" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>会员列表</title></head>
<body>
<form id="BrisaViaForm" runat="server">
搜索会员（用户名、邮箱或手机）：<asp:TextBox ID="Key" runat="server" />
<input type="button" value="搜索" onclick="location='Admin_UserList.aspx?Key='+encodeURIComponent(document.getElementById('Key').value)" />
</form>
<form method="post" action="Admin_UserList.aspx?act=save">
<table border="1">
<tr><th>ID</th><th>用户名</th><th>邮箱</th><th>手机</th><th>奖金</th><th>审核</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
<tr><td><%# Eval("U_ID") %><input type="hidden" name="U_ID" value="<%# Eval("U_ID") %>" /></td>
<td><%# Eval("U_Name") %></td><td><%# Eval("U_Email") %></td><td><%# Eval("U_Mobile") %></td><td><%# Eval("U_Bonus") %></td>
<td><input type="checkbox" name="U_Mark_<%# Eval("U_ID") %>" value="1" <%# IIf(Eval("U_Mark").ToString() = "1", "checked=""checked""", "") %> /></td>
<td><a href="Admin_User.aspx?ID=<%# Eval("U_ID") %>">修改</a>
<a href="Admin_UserDetails.aspx?Uid=<%# Eval("U_ID") %>">奖金记录</a>
<a href="Admin_BonusDetails.aspx?UserId=<%# Eval("U_ID") %>">奖金明细</a>
<a href="Admin_WithdrawList.aspx?UserId=<%# Eval("U_ID") %>">提现</a>
<a href="Admin_Message.aspx?UserID=<%# Eval("U_ID") %>">发消息</a>
<a href="Admin_MessageList.aspx?UserId=<%# Eval("U_ID") %>">消息</a>
<a href="Admin_UserLogin.aspx?ID=<%# Eval("U_ID") %>" target="_blank">登录会员中心</a>
<a href="Admin_UserList.aspx?act=del&amp;U_ID=<%# Eval("U_ID") %>" onclick="return confirm('确定删除？')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="保存审核状态" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
