<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Admin_CacheClear.aspx.vb" Inherits="BrisaVia.Web.Admin_CacheClear" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>清除缓存</title></head>
<body>
<form id="form1" runat="server">
<p>以上缓存已清除。</p>
<p><a href="Admin_CacheClear.aspx">再次清除</a></p>
</form>
</body>
</html>
