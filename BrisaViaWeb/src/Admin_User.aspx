<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_User.aspx.vb" Inherits="BrisaVia.Web.Admin_User" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>修改会员资料</title>
<script>function UpReturn(err, file, id) { if (err) { alert(err); } else { document.getElementById('U_Face').value = file; document.getElementById('FaceImg').src = '<%= UpFolder %>' + file; } }</script>
</head>
<body>
<form id="BrisaViaForm" runat="server">
<asp:HiddenField ID="U_RanNum" runat="server" />
<table border="1">
<tr><td>用户名</td><td><asp:Label ID="U_Name" runat="server" /></td></tr>
<tr><td>新密码</td><td><asp:TextBox ID="U_Pass" runat="server" TextMode="Password" /> 不改请留空</td></tr>
<tr><td>确认密码</td><td><asp:TextBox ID="oPass" runat="server" TextMode="Password" /></td></tr>
<tr><td>头像</td><td><asp:HiddenField ID="U_Face" runat="server" /><img id="FaceImg" src="<%= IIf(U_Face.Value = "", "", UpFolder & U_Face.Value) %>" alt="" height="60" />
<iframe src="Upload.aspx?r=<%= U_RanNum.Value %>&amp;ID=0" width="400" height="30" frameborder="0" scrolling="no"></iframe></td></tr>
<tr><td>身份证号</td><td><asp:TextBox ID="U_CardId" runat="server" /></td></tr>
<tr><td>真实姓名</td><td><asp:TextBox ID="U_RealName" runat="server" /></td></tr>
<tr><td>性别</td><td><asp:RadioButtonList ID="U_Sex" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>男</asp:ListItem><asp:ListItem>女</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>电话</td><td><asp:TextBox ID="U_Phone" runat="server" /></td></tr>
<tr><td>手机</td><td><asp:TextBox ID="U_Mobile" runat="server" /></td></tr>
<tr><td>Email</td><td><asp:TextBox ID="U_Email" runat="server" /></td></tr>
<tr><td>地址</td><td><asp:TextBox ID="U_Address" runat="server" Columns="50" /></td></tr>
<tr><td>邮编</td><td><asp:TextBox ID="U_Zip" runat="server" /></td></tr>
<tr><td>职业</td><td><asp:DropDownList ID="U_Working" runat="server"><asp:ListItem Value="">请选择</asp:ListItem><asp:ListItem>学生</asp:ListItem><asp:ListItem>公司职员</asp:ListItem><asp:ListItem>公务员</asp:ListItem><asp:ListItem>自由职业</asp:ListItem><asp:ListItem>其他</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>学历</td><td><asp:DropDownList ID="U_EDU" runat="server"><asp:ListItem Value="">请选择</asp:ListItem><asp:ListItem>高中及以下</asp:ListItem><asp:ListItem>大专</asp:ListItem><asp:ListItem>本科</asp:ListItem><asp:ListItem>硕士及以上</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>月收入</td><td><asp:RadioButtonList ID="U_ShouRu" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>3000以下</asp:ListItem><asp:ListItem>3000-8000</asp:ListItem><asp:ListItem>8000以上</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>婚姻</td><td><asp:RadioButtonList ID="U_Marry" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>未婚</asp:ListItem><asp:ListItem>已婚</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>出游原因</td><td><asp:CheckBoxList ID="U_YuanYin" runat="server" RepeatDirection="Horizontal"><asp:ListItem>休闲度假</asp:ListItem><asp:ListItem>商务出差</asp:ListItem><asp:ListItem>探亲访友</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td>了解途径</td><td><asp:CheckBoxList ID="U_TuJing" runat="server" RepeatDirection="Horizontal"><asp:ListItem>搜索引擎</asp:ListItem><asp:ListItem>朋友介绍</asp:ListItem><asp:ListItem>广告</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td>审核</td><td><asp:CheckBox ID="U_Mark" runat="server" Text="已审核" /></td></tr>
<tr><td></td><td><asp:Button ID="Button2" runat="server" Text="保存" /> <a href="Admin_UserList.aspx">返回列表</a></td></tr>
</table>
</form>
</body>
</html>
