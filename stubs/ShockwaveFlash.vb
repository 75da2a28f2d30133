' Stands in for the Shockwave Flash ActiveX control (AxShockwaveFlashObjects interop), which cannot
' run here. A plain stand-in: no Flash rendering, the control stays blank; it only keeps the movie
' name and whether it is playing (never when the movie file is missing).
Namespace Global.AxShockwaveFlashObjects
    Public Class AxShockwaveFlash
        Inherits Control
        Implements ComponentModel.ISupportInitialize

        Public Property OcxState As AxHost.State
        Public Property Movie As String
        Public ReadOnly Property Playing As Boolean

        Public Sub Play()
            _Playing = Movie <> "" AndAlso IO.File.Exists(Movie)
        End Sub

        Public Sub StopPlay()
            _Playing = False
        End Sub

        ' The designer brackets its settings with these; the stand-in applies settings at once.
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
