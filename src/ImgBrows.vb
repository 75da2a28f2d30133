' SKELETON (temporary, to be replaced by real code)
Public Class ImgBrows
    Inherits Form
    Friend WithEvents tolTh As New ToolStripButton
End Class
