Imports System.Web
Imports System.Web.Hosting
Public Class ZzDiag
    Private Shared Sub Work()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("x.aspx", "", New IO.StringWriter()))
        Dim S As String = " after=" & System.Configuration.ConfigurationManager.AppSettings("TETablePrefix") & " cs=" & (System.Configuration.ConfigurationManager.ConnectionStrings("BrisaVia") Is Nothing) & " web=" & System.Web.Configuration.WebConfigurationManager.AppSettings("TETablePrefix") & " map=" & HttpContext.Current.Server.MapPath("/")
        AppDomain.CurrentDomain.SetData("Result", S)
    End Sub
    <Fact>
    Public Sub Diag()
        Dim Root As String = "/tmp/bv-areah/"
        IO.File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, Root & "Web.config", True)
        IO.File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, Root & "web.config", True)
        Dim Domain As AppDomain = AppDomain.CreateDomain("AreaH", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Domain.SetData(".appPath", Root) : Domain.SetData(".appVPath", "/")
        Domain.DoCallBack(AddressOf Work)
        Throw New Exception(CStr(Domain.GetData("Result")))
    End Sub
End Class
