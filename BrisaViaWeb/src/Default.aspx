<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Import Namespace="BrisaVia.BLL" %>
<% If Admin.CheckLogin() = 0 Then Response.Redirect("Admin_Login.aspx") %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>BrisaVia 后台管理</title></head>
<frameset cols="200,*">
  <frame name="menu" src="Admin_Menu.html" />
  <frame name="main" src="Admin_Main.html" />
</frameset>
</html>
