''' <summary>
''' Connect is expected to return False and report exactly "License error" in its message.
''' </summary>
Public Class QuickBooksTests

    <Fact>
    Public Sub Connect_IsRefusedByTheLicenceCheck()
        Dim msg As String = ""
        Assert.False(New QBConnection().Connect("YourAppName", "ANY-KEY", "", msg))
        Assert.Equal("License error", msg)
    End Sub

End Class
