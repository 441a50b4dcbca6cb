Public Class ZzKScratch
    <Fact>
    Public Sub A_Empty()
        InProcess.NewRequest()
        Assert.NotNull(System.Configuration.ConfigurationManager.AppSettings("TECacheName"))
    End Sub
    <Fact>
    Public Sub B_Query()
        InProcess.NewRequest("act=save&Id=5", "x", "y")
        Assert.NotNull(System.Configuration.ConfigurationManager.AppSettings("TECacheName"))
    End Sub
    <Fact>
    Public Sub C_QueryOnly()
        InProcess.NewRequest("act=save&Id=5")
        Assert.NotNull(System.Configuration.ConfigurationManager.AppSettings("TECacheName"))
    End Sub
End Class
