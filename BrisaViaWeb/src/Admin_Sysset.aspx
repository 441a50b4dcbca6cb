<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_Sysset.aspx.vb" Inherits="BrisaVia.Web.Admin_Sysset" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>系统设置</title></head>
<body>
<h3>系统设置</h3>
<form id="form1" runat="server">
<table>
  <tr><th colspan="2">网站信息</th></tr>
  <tr><td>网站名称</td><td><asp:TextBox ID="WebSet_0" runat="server" /></td></tr>
  <tr><td>网站标题</td><td><asp:TextBox ID="WebSet_1" runat="server" /></td></tr>
  <tr><td>网站描述</td><td><asp:TextBox ID="WebSet_2" runat="server" /></td></tr>
  <tr><td>关键字</td><td><asp:TextBox ID="WebSet_3" runat="server" /></td></tr>
  <tr><td>所在地名称</td><td><asp:TextBox ID="WebSet_4" runat="server" /></td></tr>
  <tr><td>预留项(5)</td><td><asp:TextBox ID="WebSet_5" runat="server" /></td></tr>
  <tr><td>Logo 地址</td><td><asp:TextBox ID="WebSet_6" runat="server" /></td></tr>
  <tr><td>网站网址</td><td><asp:TextBox ID="WebSet_7" runat="server" /></td></tr>
  <tr><td>ICP 备案号</td><td><asp:TextBox ID="WebSet_8" runat="server" /></td></tr>
  <tr><td>网站状态</td><td><asp:RadioButtonList ID="WebSet_9" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">开放</asp:ListItem><asp:ListItem Value="0">关闭</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>关闭时的提示</td><td><asp:TextBox ID="WebSet_10" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /></td></tr>
  <tr><td>预留开关(11)</td><td><asp:RadioButtonList ID="WebSet_11" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">是</asp:ListItem><asp:ListItem Value="0">否</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>预留开关(12)</td><td><asp:RadioButtonList ID="WebSet_12" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">是</asp:ListItem><asp:ListItem Value="0">否</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>新闻评论间隔(秒)</td><td><asp:TextBox ID="WebSet_13" runat="server" /></td></tr>
  <tr><td>地图 Key</td><td><asp:TextBox ID="WebSet_24" runat="server" /></td></tr>
  <tr><td>预留项(25)</td><td><asp:HiddenField ID="WebSet_25" runat="server" /><input type="text" value="<%= Server.HtmlEncode(WebSet_25.Value) %>" onchange="document.getElementById('WebSet_25').value=this.value" /></td></tr>
  <tr><td>新闻图片宽度</td><td><asp:TextBox ID="WebSet_27" runat="server" /></td></tr>
  <tr><td>新闻图片高度</td><td><asp:TextBox ID="WebSet_28" runat="server" /></td></tr>
  <tr><td>新闻缩略图比例(%，用|分开)</td><td><asp:TextBox ID="WebSet_29" runat="server" /></td></tr>
  <tr><th colspan="2">奖金和提现</th></tr>
  <tr><td>奖金单位</td><td><asp:TextBox ID="WebSet_14" runat="server" /></td></tr>
  <tr><td>奖金名称</td><td><asp:TextBox ID="WebSet_15" runat="server" /></td></tr>
  <tr><td>最低提现金额</td><td><asp:TextBox ID="WebSet_16" runat="server" /></td></tr>
  <tr><td>提现金额</td><td><asp:CheckBox ID="WebSet_17" runat="server" Text="必须是100的整数倍" /></td></tr>
  <tr><td>可选银行(每行一个)</td><td><asp:TextBox ID="WebSet_18" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /></td></tr>
  <tr><td>注册奖励</td><td><asp:TextBox ID="WebSet_19" runat="server" /></td></tr>
  <tr><td>完善资料奖励</td><td><asp:TextBox ID="WebSet_20" runat="server" /></td></tr>
  <tr><th colspan="2">会员注册</th></tr>
  <tr><td>注册开关</td><td><asp:RadioButtonList ID="RegSwitch" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">开放注册</asp:ListItem><asp:ListItem Value="0">暂停注册</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>注册验证码</td><td><asp:RadioButtonList ID="RegCode" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">需要</asp:ListItem><asp:ListItem Value="0">不需要</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>暂停注册时的提示</td><td><asp:TextBox ID="RegClose" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /></td></tr>
  <tr><th colspan="2">联系方式</th></tr>
  <tr><td>电子邮件</td><td><asp:TextBox ID="WebContact_0" runat="server" /></td></tr>
  <tr><td>电话</td><td><asp:TextBox ID="WebContact_1" runat="server" /></td></tr>
  <tr><td>QQ</td><td><asp:TextBox ID="WebContact_2" runat="server" /></td></tr>
  <tr><td>地址</td><td><asp:TextBox ID="WebContact_3" runat="server" /></td></tr>
  <tr><th colspan="2">上传和水印</th></tr>
  <tr><td>加水印的最小图片宽度</td><td><asp:TextBox ID="UpSet_0" runat="server" /></td></tr>
  <tr><td>加水印的最小图片高度</td><td><asp:TextBox ID="UpSet_1" runat="server" /></td></tr>
  <tr><td>水印图片路径</td><td><asp:TextBox ID="UpSet_2" runat="server" /></td></tr>
  <tr><td>水印位置</td><td><asp:DropDownList ID="UpSet_3" runat="server"><asp:ListItem Value="0">右上</asp:ListItem><asp:ListItem Value="1">左上</asp:ListItem><asp:ListItem Value="2">左下</asp:ListItem><asp:ListItem Value="3">右下</asp:ListItem><asp:ListItem Value="4">居中</asp:ListItem></asp:DropDownList></td></tr>
  <tr><td>水印横向边距</td><td><asp:TextBox ID="UpSet_4" runat="server" /></td></tr>
  <tr><td>水印纵向边距</td><td><asp:TextBox ID="UpSet_5" runat="server" /></td></tr>
  <tr><td>JPEG 质量</td><td><asp:TextBox ID="UpSet_6" runat="server" /></td></tr>
  <tr><td>自动裁剪</td><td><asp:CheckBox ID="UpSet_7" runat="server" Text="上传时按新闻图片尺寸自动裁剪" /></td></tr>
  <tr><th colspan="2">酒店选项(用逗号分开)</th></tr>
  <tr><td>提前预订天数</td><td><asp:TextBox ID="HotelAdvance" runat="server" /></td></tr>
  <tr><td>最多预订房间数</td><td><asp:TextBox ID="HotelMaxBooking" runat="server" /></td></tr>
  <tr><td>支持的信用卡</td><td><asp:TextBox ID="HotelSupportCards" runat="server" Columns="60" /></td></tr>
  <tr><td>服务项目</td><td><asp:TextBox ID="HotelServicesProject" runat="server" Columns="60" /></td></tr>
  <tr><td>餐饮服务</td><td><asp:TextBox ID="HotelCateringServices" runat="server" Columns="60" /></td></tr>
  <tr><td>娱乐设施</td><td><asp:TextBox ID="HotelEntertainment" runat="server" Columns="60" /></td></tr>
  <tr><td>酒店设施</td><td><asp:TextBox ID="HotelFacility" runat="server" Columns="60" /></td></tr>
  <tr><td>床型</td><td><asp:TextBox ID="BedCategory" runat="server" Columns="60" /></td></tr>
  <tr><td>房型</td><td><asp:TextBox ID="RoomCategory" runat="server" Columns="60" /></td></tr>
  <tr><th colspan="2">酒店点评</th></tr>
  <tr><td>每条点评最多图片数</td><td><asp:TextBox ID="HotelReviews_0" runat="server" /></td></tr>
  <tr><td>图片最小宽度</td><td><asp:TextBox ID="HotelReviews_1" runat="server" /></td></tr>
  <tr><td>图片最小高度</td><td><asp:TextBox ID="HotelReviews_2" runat="server" /></td></tr>
  <tr><td>每张通过的图片奖励</td><td><asp:TextBox ID="HotelReviews_3" runat="server" /></td></tr>
  <tr><td>裁剪宽度</td><td><asp:TextBox ID="HotelReviews_4" runat="server" /></td></tr>
  <tr><td>裁剪高度</td><td><asp:TextBox ID="HotelReviews_5" runat="server" /></td></tr>
  <tr><td>缩略图比例(%，用|分开)</td><td><asp:TextBox ID="HotelReviews_6" runat="server" /></td></tr>
  <tr><td>点评最少字数</td><td><asp:TextBox ID="HotelReviews_7" runat="server" /></td></tr>
  <tr><td>点评最多字数</td><td><asp:TextBox ID="HotelReviews_8" runat="server" /></td></tr>
  <tr><td>好评分数线(总分≥)</td><td><asp:TextBox ID="HotelReviews_9" runat="server" /></td></tr>
  <tr><td>中评分数线(总分≥)</td><td><asp:TextBox ID="HotelReviews_10" runat="server" /></td></tr>
  <tr><th colspan="2">景点点评</th></tr>
  <tr><td>每条点评最多图片数</td><td><asp:TextBox ID="SceneryReviews_0" runat="server" /></td></tr>
  <tr><td>图片最小宽度</td><td><asp:TextBox ID="SceneryReviews_1" runat="server" /></td></tr>
  <tr><td>图片最小高度</td><td><asp:TextBox ID="SceneryReviews_2" runat="server" /></td></tr>
  <tr><td>每张通过的图片奖励</td><td><asp:TextBox ID="SceneryReviews_3" runat="server" /></td></tr>
  <tr><td>裁剪宽度</td><td><asp:TextBox ID="SceneryReviews_4" runat="server" /></td></tr>
  <tr><td>裁剪高度</td><td><asp:TextBox ID="SceneryReviews_5" runat="server" /></td></tr>
  <tr><td>缩略图比例(%，用|分开)</td><td><asp:TextBox ID="SceneryReviews_6" runat="server" /></td></tr>
  <tr><td>点评最少字数</td><td><asp:TextBox ID="SceneryReviews_7" runat="server" /></td></tr>
  <tr><td>点评最多字数</td><td><asp:TextBox ID="SceneryReviews_8" runat="server" /></td></tr>
  <tr><td>好评分数线(总分≥)</td><td><asp:TextBox ID="SceneryReviews_9" runat="server" /></td></tr>
  <tr><td>中评分数线(总分≥)</td><td><asp:TextBox ID="SceneryReviews_10" runat="server" /></td></tr>
  <tr><th colspan="2">线路点评</th></tr>
  <tr><td>每条点评最多图片数</td><td><asp:TextBox ID="LineReviews_0" runat="server" /></td></tr>
  <tr><td>图片最小宽度</td><td><asp:TextBox ID="LineReviews_1" runat="server" /></td></tr>
  <tr><td>图片最小高度</td><td><asp:TextBox ID="LineReviews_2" runat="server" /></td></tr>
  <tr><td>每张通过的图片奖励</td><td><asp:TextBox ID="LineReviews_3" runat="server" /></td></tr>
  <tr><td>裁剪宽度</td><td><asp:TextBox ID="LineReviews_4" runat="server" /></td></tr>
  <tr><td>裁剪高度</td><td><asp:TextBox ID="LineReviews_5" runat="server" /></td></tr>
  <tr><td>缩略图比例(%，用|分开)</td><td><asp:TextBox ID="LineReviews_6" runat="server" /></td></tr>
  <tr><td>点评最少字数</td><td><asp:TextBox ID="LineReviews_7" runat="server" /></td></tr>
  <tr><td>点评最多字数</td><td><asp:TextBox ID="LineReviews_8" runat="server" /></td></tr>
  <tr><td>好评分数线(总分≥)</td><td><asp:TextBox ID="LineReviews_9" runat="server" /></td></tr>
  <tr><td>中评分数线(总分≥)</td><td><asp:TextBox ID="LineReviews_10" runat="server" /></td></tr>
  <tr><td></td><td><asp:Button ID="Button1" runat="server" Text="保存设置" /></td></tr>
</table>
</form>
</body>
</html>
