' SKELETON (temporary, to be replaced by real code)
Public Class FWebYp
    Inherits Form
    Friend WithEvents WebBrowser1 As New WebBrowser
End Class
