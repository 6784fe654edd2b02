' Plays a video in an embedded Windows Media Player control and keeps a GPX track position in step
' with it, with an OSD form kept as an overlay on the video. Two video times, startSync and
' endSync, map to the first and last track point, and getSyncTime turns the current position into
' a track index by linear scaling. Timer1 ticks about every 100 ms: every tenth tick refreshes the
' time label, slider and track index, and the others only move the OSD cursor. The tsbPlay caption
' ("Play" or "Pause") serves as the playback state that the handlers test. Sync values are stored
' as two lines in a .sync file beside the video.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class VirtualOSD

#Region "Privates"


    Friend Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Int32, ByRef lpRect As Rectangle) As Boolean
    <DllImport("user32.dll", EntryPoint:="GetSystemMetrics", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function GetSystemMetrics(ByVal nIndex As Int32) As Int32
    End Function
    'getSystemMetrica constants
    Const SM_CYSIZE As Integer = 31
    'Public Variables
    Public CorrectTime As Integer
    'Private variables
    Dim CaptionHeight As Long
    Private BorderWidth As Size
    Private RECT As Rectangle
    ''' <summary>
    ''' Set by Pause and cleared by Stop, by opening a video and by resuming, so the next Play
    ''' resumes instead of reloading or rewinding.
    ''' </summary>
    Private videopaused As Boolean
    ''' <summary>
    ''' True while the mouse is held on the time slider, so Timer1_Tick does not overwrite the value
    ''' being dragged.
    ''' </summary>
    Private doNotUpdate As Boolean
    ''' <summary>
    ''' Video seconds that map to the first track point; endSync maps to the last. With the log
    ''' source selected they come from Main(Me) instead.
    ''' </summary>
    Public startSync As Double
    Public endSync As Double
    ''' <summary>
    ''' Tells Play whether the file's URL is already loaded, so it can seek to 0 rather than set the
    ''' URL again.
    ''' </summary>
    Private alreadyPlayed As Boolean
    ''' <summary>
    ''' Becomes true once the slider has moved past 0, so the end of the media is detected only
    ''' after playback has actually advanced.
    ''' </summary>
    Private playingStarted As Boolean
    ''' <summary>
    ''' Cycles 0 to 9 over roughly 100 ms ticks; 0 marks a full second.
    ''' </summary>
    Private timer1counter As Short
#End Region
#Region "Form-handlings"

    ''' <summary>
    ''' Pauses playback if running, then cancels the close and hides this form and the overlay, so
    ''' the same form instance can be shown again.
    ''' </summary>
    Private Sub VirtualOSD_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If tsbPlay.Text = "Pause" Then
            tsbPlay_Click(Me, Nothing)
        End If
        e.Cancel = True
        Me.Visible = False
        OSD.Visible = False
    End Sub
    Private Sub VirtualOSD_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        ' Wheel steps change overlay opacity by 0.1, clamped to 0..1; for example 0.05 scrolled
        ' down becomes 0, not -0.05.
        If e.Delta < 0 Then
            If OSD.Opacity - 0.1 < 0 Then
                OSD.Opacity = 0
            Else
                OSD.Opacity -= 0.1
            End If
        Else
            If OSD.Opacity + 0.1 > 1 Then
                OSD.Opacity = 1
            Else
                OSD.Opacity += 0.1
            End If

        End If
    End Sub

    Private Sub VirtualOSD_Move(sender As Object, e As System.EventArgs) Handles Me.Move
        ' Position and size are saved to Main only when the form is not minimized; the overlay is
        ' realigned in every case.
        If Me.WindowState = FormWindowState.Minimized Then
        Else
            Main.MKOSDPos = Me.Location
            Main.MKOSDSiz = Me.Size
        End If

        Call SyncOSDOverlay()
    End Sub
    Private Sub tsbOpenVideo_Click(sender As System.Object, e As System.EventArgs) Handles tsbOpenVideo.Click
        ' Stops current playback, clears the playlist and resets the slider and label before
        ' looking for a .sync file with the video's base name.
        If OpenFileDialog1.ShowDialog(Me) <> vbCancel Then
            If tsbPlay.Text = "Pause" Then
                tsbStop_Click(Me, Nothing)
            End If
            tsbSaveSync.Text = "Save sync"
            Me.AxWMP.currentPlaylist.clear()
            ' Forces the next Play to load the new URL instead of restarting or resuming the old one.
            Me.alreadyPlayed = False
            videopaused = False
            Try
                tbTime.Enabled = False
                lblTimeCode.Text = "00:00/00:00"
                Me.tbTime.Maximum = 10
                Me.tbTime.Value = 0
                If File.Exists(Path.GetDirectoryName(OpenFileDialog1.FileName) & "\" & Path.GetFileNameWithoutExtension(OpenFileDialog1.FileName) & ".sync") Then
                    Using sfs As New FileStream(Path.GetDirectoryName(OpenFileDialog1.FileName) & "\" & Path.GetFileNameWithoutExtension(OpenFileDialog1.FileName) & ".sync", FileMode.Open, FileAccess.Read), srs As New StreamReader(sfs)
                        ' The two lines are read as start then end and converted to Double; a line
                        ' that does not convert lands in the Catch and the sync buttons stay as
                        ' they were.
                        startSync = srs.ReadLine()
                        endSync = srs.ReadLine()
                        ' Playing from sync needs both a saved sync and a loaded track.
                        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
                            tsbPlayFromSync.Enabled = True

                        End If
                    End Using
                Else
                    tsbPlayFromSync.Enabled = False
                End If
                btnSyncEnd.Enabled = True
                btnSyncStart.Enabled = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub VirtualOSD_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
        Else
            Main.MKOSDPos = Me.Location
            Main.MKOSDSiz = Me.Size
        End If
     
        Call SyncOSDOverlay()
    End Sub
#End Region

    Private Sub VirtualOSD_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Call SyncOSDOverlay()
        ' Moves the panel down by the difference between 25 and the caption height measured by
        ' SyncOSDOverlay just above.
        Me.Panel1.Top += (25 - CaptionHeight)
        OSD.Visible = False
        ' Shown with this form as owner so the overlay stays above the video window.
        OSD.Show(Me)
        ' Hides the player's own controls; playback is driven only from the tool strip.
        Me.AxWMP.uiMode = "none"
        Me.AxWMP.Ctlenabled = False
        OSD.Visible = True
    End Sub

    Private Sub tsbPlay_Click(sender As System.Object, e As System.EventArgs) Handles tsbPlay.Click

        ' With no file chosen yet, the open dialog comes first; if it is cancelled, File.Exists
        ' below fails and nothing happens.
        If OpenFileDialog1.FileName = "" Then
            tsbOpenVideo_Click(Me, Nothing)
        End If
        If File.Exists(OpenFileDialog1.FileName) Then

            ' Stops the other player's timed playback so only one drives the track.
            If Player.TimerPlayer.Enabled = True Then
                Player.btnStop_Click()
            End If
            If tsbPlay.Text = "Play" Then
                ' The button is disabled around DoEvents so a second click cannot re-enter while
                ' the player starts.
                tsbPlay.Enabled = False
                Application.DoEvents()
                If videopaused Then
                    Me.AxWMP.Ctlcontrols.play()
                    videopaused = False
                ElseIf alreadyPlayed Then
                    Me.AxWMP.Ctlcontrols.currentPosition = 0
                    Me.AxWMP.Ctlcontrols.play()
                Else
                    ' The first play of a file only assigns the URL, relying on the player
                    ' starting when a URL is set.
                    Me.AxWMP.URL = OpenFileDialog1.FileName
                    alreadyPlayed = True
                End If
                Timer1.Enabled = True
                tsbPlay.Text = "Pause"
                tsbPlay.Enabled = True
            Else
                tsbPlay.Text = "Play"
                Me.AxWMP.Ctlcontrols.pause()
                videopaused = True
                Timer1.Enabled = False
            End If

        End If
    End Sub
    Public Sub tsbStop_Click(sender As System.Object, e As System.EventArgs) Handles tsbStop.Click
        ' Acts only while the caption reads "Pause", that is, during playback.
        If tsbPlay.Text <> "Play" Then
            ' The timer is stopped first so no tick runs against the stopping player.
            Timer1.Enabled = False
            tsbPlay.Text = "Play"
            Application.DoEvents()
            lblTimeCode.Text = "00:00/" + Me.AxWMP.currentMedia.durationString
            Me.AxWMP.Ctlcontrols.stop()
            videopaused = False
            Me.tbTime.Value = 0
            playingStarted = False
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        'Player is set to Play so do nothing

        If tsbPlay.Text = "Play" Then Exit Sub
        ' Ticks skip all work while the slider is dragged, no media is loaded or no track exists.
        If doNotUpdate Then Exit Sub
        If Me.AxWMP.currentMedia Is Nothing Then Exit Sub
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Then Exit Sub
       
        If timer1counter > 9 Then timer1counter = 0
        Dim wholeSeconds As Integer
        Dim tenths As Double
        wholeSeconds = Math.Truncate(Me.AxWMP.Ctlcontrols.currentPosition)
        tenths = (Me.AxWMP.Ctlcontrols.currentPosition - wholeSeconds) * 10
        ' Aligns ticks to tenths of a second. Example: position 12.34 gives tenths 3.4 and an
        ' interval of 96.6, stored as 97 ms.
        Timer1.Interval = 100 - tenths
        ' Returning early when Maximum is 0 also skips the counter increment, so the next tick
        ' tries the full-second branch again.
        If timer1counter = 0 Then

            'Full Second passed so do the full track updates here
            tbTime.Enabled = True
            lblTimeCode.Text = Me.AxWMP.Ctlcontrols.currentPositionString & "/" & Me.AxWMP.currentMedia.durationString
            ' Duration in seconds becomes the slider range; the slider works in whole seconds.
            Me.tbTime.Maximum = Me.AxWMP.currentMedia.duration

            If Me.tbTime.Maximum = 0 Then Exit Sub
            'If one would scroll video at once, avoid exception
            Me.tbTime.Value = Me.AxWMP.Ctlcontrols.currentPosition
            If tbTime.Value > 0 Then playingStarted = True
            ' When a grid range is selected and the track value reaches its last index, the video
            ' jumps back to firstselected plus startSync, so the selection repeats.
            If (GridView.firstselected <> 0 Or GridView.lastselected <> 0) Then
                If Main(Me) >= GridView.lastselected Then
                    Me.AxWMP.Ctlcontrols.currentPosition = GridView.firstselected + startSync
                End If

            End If


            Call SyncAll()
            ' The end is taken after SyncAll: once the caption reads "Play", getSyncTime gives point 0.
            If tbTime.Value = tbTime.Maximum And playingStarted = True Then
                tsbPlay.Text = "Play"
                playingStarted = False
                Timer1.Enabled = False
            End If

        Else 'only update OSD cursor
            ' Between full seconds only the OSD cursor moves, with the tick count passed for
            ' sub-second placement.
            If Main(Me) >= 0 And endSync > 0 Then
                OSD.UpdateOSD(Main(Me), True, timer1counter)
            End If

        End If
        timer1counter += +1

    End Sub
    ''' <summary>
    ''' Recomputes the track index for the current position and the index one second ahead; a zero
    ''' sync span disables saving and avoids dividing by zero in getSyncTime.
    ''' </summary>
    Public Sub SyncAll()

        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then

            If endSync - startSync = 0 Then
                tsbSaveSync.Enabled = False
            Else
                tsbSaveSync.Enabled = True

                Main(Me) = getSyncTime(0)
                NextInterpSyncTime = getSyncTime(1)
            End If
        End If


    End Sub
    Public NextInterpSyncTime As Integer
    ''' <summary>
    ''' Scales video time to a track index: (position + addSecs - startSync) / (endSync - startSync)
    ''' * (point count - 1), rounded by CInt and clamped to the array. Example: start 10, end 110,
    ''' 501 points, position 35 gives 25/100*500 = 125. Returns 0 whenever the caption reads "Play".
    ''' </summary>
    Public Function getSyncTime(ByVal addSecs As Integer) As Integer

        'this function should return the trkpt array index for the slider of the player
        'MKGPX.trk.trkseg.trkpt is the track array
        '@the time of the player ≠ time of the trkpt array in MKGPX
        '
        'Me.AxWMP.Ctlcontrols.currentPosition gives the time position in the video abs - to sync start


        If tsbPlay.Text = "Play" Then
            Return 0
        Else
            'So a point must be calculated
            Dim trackIndex As Integer = CInt((Me.AxWMP.Ctlcontrols.currentPosition + addSecs - startSync) * (100 / (Me.endSync - Me.startSync) * ((Main.MKGPX.trk.trkseg.trkpt.Length - 1) / 100)))

            'bounds check
            If trackIndex < 0 Then
                trackIndex = 0
            End If
            If trackIndex > Main.MKGPX.trk.trkseg.trkpt.Length - 1 Then
                trackIndex = Main.MKGPX.trk.trkseg.trkpt.Length - 1
            End If
            Return trackIndex
        End If

       
    End Function


    ''' <summary>
    ''' Reads the system caption height and 3D border size used for placing the overlay.
    ''' </summary>
    Private Sub GetCaptionBarHeight()
        'This can be called only at runtime when the form is active
        'You can save it has a form level variable for later access
        'Since the border size is same on each windows
        'we can also save it rather than calling each time

        '// Caption Height would give total height of caption bar
        CaptionHeight = SystemInformation.CaptionHeight
        '// Border3DSize would give the 3D border around the form area
        BorderWidth = SystemInformation.Border3DSize
    End Sub
    Private Sub SyncOSDOverlay()
        GetCaptionBarHeight()
        ' Top is the form top plus its non-client height and the tool strip, which puts the
        ' overlay on the video area.
        OSD.Top = Me.Top + (Me.Height - Me.ClientRectangle.Height + ToolStrip1.Height)
        OSD.Width = AxWMP.Width - 2
        OSD.Height = AxWMP.Height
        ' Left adds half the horizontal frame width, the left border only.
        OSD.Left = Me.Left + ((Me.Width - Me.ClientRectangle.Width) / 2)

    End Sub


   
    Private Sub tbTime_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles tbTime.MouseDown
        doNotUpdate = True
    End Sub

    Private Sub tbTime_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles tbTime.MouseUp
        ' The seek happens on release, so dragging previews time without moving the video.
        Me.AxWMP.Ctlcontrols.currentPosition = Me.tbTime.Value
        doNotUpdate = False
    End Sub

    Private Sub btnSyncStart_Click(sender As System.Object, e As System.EventArgs) Handles btnSyncStart.Click
        If tsmVideo.Checked = True Then
            startSync = Me.AxWMP.Ctlcontrols.currentPosition
        Else
            ' From the log source, the start is stored as the negated Main(Me) value.
            startSync = -(Main(Me))
        End If
        ' The asterisk marks sync values not yet written to the .sync file.
        tsbSaveSync.Text = "Save sync*"
        OSDSync.lblSyncStart.Text = "SyncStart: " & startSync
    End Sub

    Private Sub btnSyncEnd_Click(sender As System.Object, e As System.EventArgs) Handles btnSyncEnd.Click

        tsbPlayFromSync.Enabled = True
        If tsmVideo.Checked = True Then
            endSync = Me.AxWMP.Ctlcontrols.currentPosition
        Else
            endSync = Main(Me)
        End If

        tsbSaveSync.Text = "Save sync*"
        OSDSync.lblSyncEnd.Text = "SyncEnd: " & endSync
    End Sub

    Private Sub tsbSaveSync_Click(sender As System.Object, e As System.EventArgs) Handles tsbSaveSync.Click
        Try

            If Me.AxWMP.URL = "" Then Exit Sub
            ' Writes start and end as two lines, the format tsbOpenVideo_Click reads back; on any
            ' error the caption keeps its asterisk.
            Dim SFS As New FileStream(Path.GetDirectoryName(OpenFileDialog1.FileName) & "\" & Path.GetFileNameWithoutExtension(OpenFileDialog1.FileName) & ".sync", FileMode.Create, FileAccess.Write)
            Dim SW As StreamWriter = New StreamWriter(SFS)
            SW.WriteLine(startSync & vbCrLf & endSync)
            SW.Close()
            SFS.Close()
            tsbSaveSync.Text = "Save sync"

        Catch ex As Exception

        End Try
    End Sub

    Private Sub tbTime_Scroll(sender As System.Object, e As System.EventArgs) Handles tbTime.Scroll
        ' While dragging during playback, the counter is reset so the next tick does a full
        ' update, and the label previews the slider time.
        If doNotUpdate = True And Me.AxWMP.URL <> "" And tsbPlay.Text <> "Play" Then
            timer1counter = 0
            ' Only the minutes and seconds components are shown, so 3725 seconds reads "02:05".
            lblTimeCode.Text = Format(TimeSpan.FromSeconds(Me.tbTime.Value).Minutes(), "00") & ":" & Format(TimeSpan.FromSeconds(Me.tbTime.Value).Seconds, "00") & "/" & Me.AxWMP.currentMedia.durationString
            Exit Sub
        End If
        If tsbPlay.Text = "Play" Then
            lblTimeCode.Text = Format(TimeSpan.FromSeconds(Me.tbTime.Value).Minutes(), "00") & ":" & Format(TimeSpan.FromSeconds(Me.tbTime.Value).Seconds, "00") & "/" & Me.AxWMP.currentMedia.durationString
        End If
    End Sub

    Private Sub tsbPlayFromSync_Click(sender As System.Object, e As System.EventArgs) Handles tsbPlayFromSync.Click

        Timer1.Enabled = False
        Dim startSyncSeconds As Integer = Math.Truncate(startSync)
        ' Starts the counter at the tenths of startSync so full-second updates line up with it;
        ' 12.7 gives 7.
        timer1counter = (startSync - startSyncSeconds) * 10
        If tsbPlay.Text = "Play" Then
            tsbPlay.Text = "Pause"
            If alreadyPlayed Then
                Me.AxWMP.Ctlcontrols.play()
            Else
                Me.AxWMP.URL = OpenFileDialog1.FileName
                alreadyPlayed = True
            End If
        End If
        ' After the URL is set, which loads the file from 0.
        Me.AxWMP.Ctlcontrols.currentPosition = startSync
        Timer1.Enabled = True
        lblTimeCode.Text = Format(TimeSpan.FromSeconds(startSync).Minutes(), "00") & ":" & Format(TimeSpan.FromSeconds(startSync).Seconds, "00") & "/" & Me.AxWMP.currentMedia.durationString
    End Sub

    Private Sub lblTimeCode_Click(sender As System.Object, e As System.EventArgs) Handles lblTimeCode.Click
        ' The sync buttons are enabled once a video has been opened, so the dialog shows only
        ' after that.
        If btnSyncStart.Enabled = True Then
            OSDSync.Visible = True
            OSDSync.lblSyncStart.Text = "StartSync: " & startSync
            OSDSync.lblSyncEnd.Text = "EndSync: " & endSync
        End If
    End Sub

    ''' <summary>
    ''' Moves the slider to the current player position and shows it as mm:ss with the duration.
    ''' </summary>
    Public Sub SyncBarText()

        Me.tbTime.Value = Me.AxWMP.Ctlcontrols.currentPosition
        lblTimeCode.Text = Format(TimeSpan.FromSeconds(Me.tbTime.Value).Minutes(), "00") & ":" & Format(TimeSpan.FromSeconds(Me.tbTime.Value).Seconds, "00") & "/" & Me.AxWMP.currentMedia.durationString
    End Sub

    Private Sub tsddbSyncFrom_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsddbSyncFrom.DropDownItemClicked
        ' Keeps the two source items exclusive; any tag other than "Video" selects the log.
        If e.ClickedItem.Tag = "Video" Then
            Me.tsmVideo.Checked = True
            Me.tsmLog.Checked = False
        Else
            Me.tsmLog.Checked = True
            Me.tsmVideo.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Repaints the form and the player when the player gets focus.
    ''' </summary>
    Private Sub AxWMP_GotFocus(sender As Object, e As System.EventArgs) Handles AxWMP.GotFocus
        Me.Refresh()
        Me.AxWMP.Update()
    End Sub

   
    
End Class
