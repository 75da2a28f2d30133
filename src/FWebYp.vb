''' <summary>
''' Browser window: the sheet music (mnuCkyp), the Baidu music search (mnuBdSeek) and, titled
''' 注册会员, the site's member page for this machine.
''' </summary>
Public Class FWebYp
    Private Sub FWebYp_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        WebBrowser1.ScriptErrorsSuppressed = True
        ' mnuZchy shows the window with this title and no page.
        If Me.Text = "注册会员" Then WebBrowser1.Navigate(MYNET & "reg.htm?jqm=" & jqm)
    End Sub
End Class
