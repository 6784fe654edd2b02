' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer of the
' interop assembly AxInterop.WMPLib), which needs COM and Windows. It shows no picture: it reads
' the media's duration with ffprobe (Debian package ffmpeg) and keeps a play position that runs
' with the clock while playing and stays at the end when the media ends. Only the members that
' the VirtualOSD and OSDSync windows use are here.

Namespace AxWMPLib
    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ISupportInitialize

        Private _url As String = ""

        Public Property OcxState As AxHost.State
        Public Property uiMode As String
        Public Property Ctlenabled As Boolean
        ''' <summary>Nothing until a file is loaded through URL.</summary>
        Public Property currentMedia As WMPMedia
        Public ReadOnly Property Ctlcontrols As WMPControls
        Public ReadOnly Property currentPlaylist As WMPPlaylist

        Public Sub New()
            Ctlcontrols = New WMPControls(Me)
            currentPlaylist = New WMPPlaylist(Me)
        End Sub

        ''' <summary>Setting it loads the file and starts playing from 0 (the control's autoStart).</summary>
        Public Property URL As String
            Get
                Return _url
            End Get
            Set(value As String)
                _url = value
                Ctlcontrols.stop()
                currentMedia = New WMPMedia(Probe(value))
                Ctlcontrols.play()
            End Set
        End Property

        ''' <summary>Duration in seconds as ffprobe reads it from the file; 0 if it reads none.</summary>
        Private Shared Function Probe(file As String) As Double
            Dim psi As New ProcessStartInfo("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & file & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.CreateNoWindow = True
            Using p As Process = Process.Start(psi)
                Dim text As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return Val(text)
            End Using
        End Function

        ''' <summary>Seconds as the control shows them: "mm:ss", or "hh:mm:ss" from one hour on.</summary>
        Friend Shared Function TimeString(seconds As Double) As String
            Dim t As TimeSpan = TimeSpan.FromSeconds(Math.Round(seconds))
            If t.TotalHours >= 1 Then Return t.ToString("hh\:mm\:ss", CultureInfo.InvariantCulture)
            Return t.ToString("mm\:ss", CultureInfo.InvariantCulture)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class WMPMedia
        Public ReadOnly Property duration As Double

        Public Sub New(duration As Double)
            Me.duration = duration
        End Sub

        Public ReadOnly Property durationString As String
            Get
                Return AxWindowsMediaPlayer.TimeString(duration)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Play, pause, stop and the position in seconds. While playing the position is the one last
    ''' set plus the time passed since, up to the duration, where playing ends.
    ''' </summary>
    Public Class WMPControls
        Private ReadOnly player As AxWindowsMediaPlayer
        Private ReadOnly clock As New Stopwatch
        Private position As Double

        Friend Sub New(player As AxWindowsMediaPlayer)
            Me.player = player
        End Sub

        Private ReadOnly Property duration As Double
            Get
                If player.currentMedia Is Nothing Then Return 0
                Return player.currentMedia.duration
            End Get
        End Property

        Public Sub play()
            If player.currentMedia Is Nothing Then Exit Sub
            ' Play at the end starts again from the beginning.
            If currentPosition >= duration Then position = 0
            clock.Restart()
        End Sub

        Public Sub pause()
            position = currentPosition
            clock.Reset()
        End Sub

        Public Sub [stop]()
            clock.Reset()
            position = 0
        End Sub

        Public Property currentPosition As Double
            Get
                If clock.IsRunning Then
                    position = Math.Min(position + clock.Elapsed.TotalSeconds, duration)
                    clock.Restart()
                    If position >= duration Then clock.Reset()
                End If
                Return position
            End Get
            Set(value As Double)
                position = Math.Max(0, Math.Min(value, duration))
                If clock.IsRunning Then clock.Restart()
            End Set
        End Property

        Public ReadOnly Property currentPositionString As String
            Get
                Return AxWindowsMediaPlayer.TimeString(currentPosition)
            End Get
        End Property
    End Class

    Public Class WMPPlaylist
        Private ReadOnly player As AxWindowsMediaPlayer

        Friend Sub New(player As AxWindowsMediaPlayer)
            Me.player = player
        End Sub

        ''' <summary>Stops and unloads the media; the next URL loads a file again.</summary>
        Public Sub clear()
            player.Ctlcontrols.stop()
            player.currentMedia = Nothing
        End Sub
    End Class
End Namespace
