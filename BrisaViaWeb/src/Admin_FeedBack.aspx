<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_FeedBack.aspx.vb" Inherits="BrisaVia.Web.Admin_FeedBack" %>
<%@ Register Assembly="AspNetPager" Namespace="Wuqi.Webdiyer" TagPrefix="webdiyer" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>访客留言</title></head>
<body>
<h3>访客留言</h3>
<form runat="server" onsubmit="location='Admin_FeedBack.aspx?Type='+encodeURIComponent(document.getElementById('Type').value)+'&Key='+encodeURIComponent(document.getElementById('Key').value);return false;">
  类型 <asp:DropDownList ID="Type" runat="server">
    <asp:ListItem Value="">全部</asp:ListItem>
    <asp:ListItem>建议</asp:ListItem>
    <asp:ListItem>咨询</asp:ListItem>
    <asp:ListItem>投诉</asp:ListItem>
    <asp:ListItem>其他</asp:ListItem>
  </asp:DropDownList>
  内容 <asp:TextBox ID="Key" runat="server" /> <input type="submit" value="搜索" />
</form>
<form method="get" action="Admin_FeedBack.aspx">
<input type="hidden" name="act" value="del" />
<table border="1">
  <tr><th>选择</th><th>类型</th><th>内容</th><th>联系方式</th><th>IP</th><th>时间</th><th>操作</th></tr>
<asp:Repeater ID="Repeater" runat="server"><ItemTemplate>
  <tr><td><input type="checkbox" name="F_ID" value="<%# Eval("F_ID") %>" /></td><td><%# Eval("F_Type") %></td><td><%# Eval("F_Text") %></td><td><%# Eval("F_Contact") %></td><td><%# Eval("F_IP") %></td><td><%# Eval("F_Date") %></td>
  <td><a href="Admin_FeedBack.aspx?act=del&amp;F_ID=<%# Eval("F_ID") %>" onclick="return confirm('确定删除?')">删除</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="删除所选" onclick="return confirm('确定删除所选?')" />
</form>
<webdiyer:AspNetPager ID="BrisaViaPage" runat="server" PageSize="20" UrlPaging="true" OnPageChanged="BindData" />
</body>
</html>
