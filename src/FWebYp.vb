''' <summary>
''' Browser window: the sheet music (mnuCkyp), the Baidu music search (mnuBdSeek) and, titled
''' 注册会员 (mnuZchy), an empty window; its callers navigate WebBrowser1 themselves.
''' </summary>
Public Class FWebYp
    Private Sub FWebYp_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        WebBrowser1.ScriptErrorsSuppressed = True
    End Sub
End Class
