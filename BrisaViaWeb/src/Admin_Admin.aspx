<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Admin.aspx.vb" Inherits="BrisaVia.Web.Admin_Admin" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>管理员</title></head>
<body>
<h3><asp:Label ID="navIgation" runat="server" Text="修改管理员" /></h3>
<p><a href="Admin_AdminList.aspx">管理员列表</a></p>
<form id="BrisaViaForm" runat="server">
<table>
  <tr><td>用户名</td><td><asp:TextBox ID="UserName" runat="server" /></td></tr>
  <tr><td>密码</td><td><asp:TextBox ID="UserPass" runat="server" TextMode="Password" /><% If ThisId > 0 Then %> 不修改请留空<% End If %></td></tr>
  <tr><td>确认密码</td><td><asp:TextBox ID="oPass" runat="server" TextMode="Password" /></td></tr>
  <tr><td>权限</td><td>
<% Dim Names() As String = Split("查看会员,编辑会员,删除会员,添加新闻,编辑新闻,删除新闻,新闻评论,添加酒店,编辑酒店,删除酒店,酒店订单和点评,删除酒店订单,上传酒店图片,编辑酒店图片,删除酒店图片,回复酒店问答,删除酒店问答,添加房型,编辑房型,删除房型,添加景点,编辑景点,删除景点,添加门票,编辑门票,删除门票,添加线路,编辑线路,删除线路,添加关于我们,编辑关于我们,删除关于我们,添加帮助,编辑帮助,删除帮助,添加链接,编辑链接,删除链接,添加图片广告,编辑图片广告,删除图片广告,编辑文字广告,添加文字广告,删除文字广告,添加代码广告,编辑代码广告,删除代码广告,门票订单和点评,删除门票订单,上传景点图片,编辑景点图片,删除景点图片,回复景点问答,删除景点问答,访客留言,线路订单和点评,删除线路订单,上传线路图片,编辑线路图片,删除线路图片,回复线路问答,删除线路问答,发布公告和提现审核,编辑公告和删除提现,删除公告,奖金明细", ",")
   For i As Integer = 1 To Names.Length %>
    <label><input type="checkbox" name="Permissions" value="<%= i %>"<%= IIf(Permissions.IndexOf("," & i & ",") <> -1, " checked=""checked""", "") %> /><%= Names(i - 1) %></label><% If i Mod 6 = 0 Then %><br /><% End If %>
<% Next %>
  </td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="提交" OnClientClick="if(document.getElementById('UserPass').value!=document.getElementById('oPass').value){alert('两次密码不一致');return false;}" /></td></tr>
</table>
</form>
</body>
</html>
