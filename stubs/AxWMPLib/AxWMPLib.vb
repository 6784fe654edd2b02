' PLACEHOLDER: replaced by the media player stand-in (issue 6).
Namespace AxWMPLib
    Public Class AxWindowsMediaPlayer
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize
        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property URL As String
        Public Property uiMode As String
        Public Property Ctlenabled As Boolean
        Public currentPlaylist As Object
        Public currentMedia As Object
        Public Ctlcontrols As Object
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
