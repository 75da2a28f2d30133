' SKELETON (temporary, to be replaced by real code)
Namespace Global.AxWMPLib
    Public Class AxWindowsMediaPlayer
        Inherits Control
        Public Event PlayStateChange As EventHandler(Of _WMPOCXEvents_PlayStateChangeEvent)
        Public Property OcxState As AxHost.State
        Public Property URL As String
        Public Ctlcontrols As Object
        Public settings As Object
        Public currentMedia As Object
    End Class
    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Inherits EventArgs
        Public newState As Integer
    End Class
End Namespace
Namespace Global.WMPLib
    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
        wmppsBuffering = 6
        wmppsMediaEnded = 8
        wmppsTransitioning = 9
        wmppsReady = 10
    End Enum
End Namespace
