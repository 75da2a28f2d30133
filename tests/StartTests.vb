Public Class StartTests
    <Fact>
    Public Sub Resources_Load()
        Assert.NotNull(Global.AutoMV.My.Resources.bjtp)
    End Sub
End Class
