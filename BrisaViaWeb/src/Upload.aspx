<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Upload.aspx.vb" Inherits="BrisaVia.Web.UploadPage" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>上传</title></head>
<body style="margin:0">
<form id="BrisaViaForm" runat="server" enctype="multipart/form-data">
<asp:FileUpload ID="FileUpload1" runat="server" onchange="this.form.submit()" />
</form>
</body>
</html>
