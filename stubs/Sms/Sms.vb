' A stand-in for an SMS gateway, which can't be had here. Instead of sending a text message it
' records it: one line (time, mobile number, text) appended to App_Data/Sms.txt under the running
' application's folder (the site root; a test's bin folder for in-process calls).
Public Class Sms
    Private Shared ReadOnly Lock As New Object

    ''' <summary>The file the messages are recorded in.</summary>
    Public Shared ReadOnly Property OutboxFile As String
        Get
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "Sms.txt")
        End Get
    End Property

    ''' <summary>"Sends" Text to the mobile number Mobile.</summary>
    Public Shared Sub Send(ByVal Mobile As String, ByVal Text As String)
        SyncLock Lock
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(OutboxFile))
            IO.File.AppendAllText(OutboxFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & Mobile & vbTab & Text.Replace(vbCr, " ").Replace(vbLf, " ") & vbCrLf, New System.Text.UTF8Encoding(False))
        End SyncLock
    End Sub
End Class
