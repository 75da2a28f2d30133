' SKELETON (temporary, to be replaced by real code)
Namespace Global.AxShockwaveFlashObjects
    Public Class AxShockwaveFlash
        Inherits Control
        Public Property OcxState As AxHost.State
    End Class
End Namespace
