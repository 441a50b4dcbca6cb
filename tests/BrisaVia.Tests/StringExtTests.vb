''' <summary>
''' Pins the text helpers to fixed inputs. FilterStr turns Nothing into "" and trims ends. It turns
''' ' into U+2019 and " into U+201D. Without line breaks, a CRLF and the spaces after it become one
''' space. With them, each break becomes &lt;br /&gt;, and four in a row give only two. | becomes ｜
''' and § is dropped. ReTest takes a named pattern or a regular expression, matching "JPG" against
''' "jpg". The 16-character MD5 is characters 9 to 24 of the 32-character one. CheckIDCard refuses a
''' changed last character and month 13.
''' </summary>
Public Class StringExtTests
    <Fact>
    Public Sub FilterStrKeepsOrDropsLineBreaksAndEscapesQuotes()
        Assert.Equal("", StringExt.FilterStr(Nothing))
        Assert.Equal("it" & ChrW(&H2019) & "s a " & ChrW(&H201D) & "b" & ChrW(&H201D) & " c", StringExt.FilterStr("  it's a ""b""" & vbCrLf & "   c  ", False))
        Assert.Equal("a<br />b<br /><br />c", StringExt.FilterStr("a" & vbCrLf & "b" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "c", True))
        Assert.Equal("x｜y", StringExt.FilterStr("x|§y"))
    End Sub

    <Fact>
    Public Sub ReTestNamedPatternsSeparateEmailMobileAndUserName()
        Assert.True(StringExt.ReTest("zhang@example.com", "email"))
        Assert.True(StringExt.ReTest("13812345678", "mobile"))
        Assert.False(StringExt.ReTest("12812345678", "mobile"))
        Assert.True(StringExt.ReTest("张三", "realname"))
        Assert.True(StringExt.ReTest("zhang_san", "username"))
        Assert.False(StringExt.ReTest("13812345678", "username"))
        Assert.False(StringExt.ReTest("zhang@example.com", "username"))
        Assert.True(StringExt.ReTest("0755-12345678", "tel"))
        Assert.True(StringExt.ReTest("518000", "zipcode"))
        Assert.False(StringExt.ReTest("", "url"))
        Assert.True(StringExt.ReTest("photo.JPG", "\.(jpg|gif)$"))
    End Sub

    <Fact>
    Public Sub MD5IsLowerCaseHex()
        Assert.Equal("7fef6171469e80d32c0559f88b377245", StringExt.MD5("admin888", 32))
        Assert.Equal("469e80d32c0559f8", StringExt.MD5("admin888", 16))
    End Sub

    <Fact>
    Public Sub CheckIDCardTestsTheCheckDigitAndBirthDate()
        Assert.True(StringExt.CheckIDCard("11010519491231002X"))
        Assert.False(StringExt.CheckIDCard("110105194912310021"))
        Assert.False(StringExt.CheckIDCard("110105194913310028"))
    End Sub
End Class
