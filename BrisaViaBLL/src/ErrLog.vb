Imports System.IO
Public Class ErrLog

    ''' <summary>
    ''' Being Shared, this lock orders writes from every ErrLog instance, so concurrent requests
    ''' append one at a time.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object

    ''' <summary>
    ''' 写入日志
    ''' </summary>
    Public Sub WriteLog(ByVal sLog As String)
        Dim file As FileStream
        ' One file per day, named yyyyMMdd.log and opened in Append mode, so entries accumulate.
        Dim fileName As String = Format(Now(), "yyyyMMdd") & ".log"
        Dim sw As StreamWriter
        SyncLock LogLock
            file = New FileStream(System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/ErrLog/" & fileName), FileMode.Append)
            sw = New StreamWriter(file)
            sw.WriteLine(Now.ToString + "  " + sLog)
            sw.Close()
            file.Close()
        End SyncLock
    End Sub

End Class
