Public Class ZzDiag
    <Fact>
    Public Sub DiagA()
        Dim Id As Integer
        DbHelper.ExecuteNonQuery(Id, "Select 1")
    End Sub
    <Fact>
    Public Sub DiagB()
        Dim Id As Integer
        DbHelper.ExecuteNonQuery(Id, "Select 1")
    End Sub
End Class
