''' <summary>
''' Helpers of the video and player tests: the sample log loaded through Program > Load GPX
''' file(s), a short video made with ffmpeg, the video opened through VirtualOSD's own dialog.
''' </summary>
Module VideoHelpers
    ''' <summary>Loads flight.GPX (40 points) as a user does, unless it is loaded already.</summary>
    Public Sub LoadFlight()
        ' Skips the menu when flight.GPX is already the current file, so a constructor that runs
        ' it again leaves the loaded log as it is.
        If Ui(Function() Forms.Main.CurrentGPXFile) = Sample("flight.GPX") Then Exit Sub
        Ui(Sub()
               ' The dialog answer is queued before the click that opens the dialog, because that
               ' click does not return until the dialog is closed.
               AnswerFileDialog(Sample("flight.GPX"))
               Forms.Main.LoadGPXFileToolStripMenuItem.PerformClick()
           End Sub)
        ' 40 points means valid indexes run 0 to 39, the range every sync and point assertion in
        ' these tests relies on.
        Assert.Equal(40, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Length))
    End Sub

    ''' <summary>A 5 second video made with ffmpeg in a folder of its own, without a .sync beside it.</summary>
    Public Function MakeVideo(folder As String) As String
        ' Every call starts from an empty folder. A clip.sync saved by an earlier test therefore
        ' cannot be read back by a later one.
        Dim dir As String = Path.Combine(AppHost.Dir, folder)
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Dim video As String = Path.Combine(dir, "clip.mp4")
        ' The lavfi testsrc source makes 5 seconds of 160x120 video at 10 frames a second, and -v
        ' error keeps ffmpeg quiet. Waiting for exit means the file is complete on return.
        Using p = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i testsrc=duration=5:size=160x120:rate=10 """ & video & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Return video
    End Function

    ''' <summary>Open Video, with the file name typed into the dialog and Open clicked.</summary>
    Public Sub OpenVideo(video As String)
        Ui(Sub()
               Dim dlg As FileDialog = Forms.VirtualOSD.OpenFileDialog1
               ' Declared before it is assigned, so the lambda can post itself again.
               Dim answer As Action = Nothing
               answer = Sub()
                            ' The dialog's form is read by name. It is missing or hidden until the
                            ' dialog has actually opened.
                            Dim form As Form = Call_(dlg, "form")
                            If form Is Nothing OrElse Not form.Visible Then
                                ' Too early: the same action is queued again, so it retries on
                                ' every pass of the message loop until the dialog shows.
                                Forms.Main.BeginInvoke(answer)
                            Else
                                ' The name is typed into the dialog's combo box and its Open
                                ' handler is called, as clicking Open would do.
                                CType(Call_(dlg, "fileNameComboBox"), ComboBox).Text = video
                                Call_(dlg, "OnClickOpenSaveButton", dlg, EventArgs.Empty)
                            End If
                        End Sub
               ' Queued first, then the button click opens the dialog. The modal dialog's loop is
               ' what runs the queued answer.
               Forms.Main.BeginInvoke(answer)
               Forms.VirtualOSD.tsbOpenVideo.PerformClick()
           End Sub)
    End Sub

    Public Function Position() As Double
        ' The Windows Media Player control's position in seconds, read through Ui.
        Return Ui(Function() Forms.VirtualOSD.AxWMP.Ctlcontrols.currentPosition)
    End Function

    Public Sub WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 10)
        Dim until As Date = Now.AddSeconds(seconds)
        ' Checks every 50 ms. The final assert evaluates the condition once more, so a condition
        ' that became true right at the deadline still passes.
        Do Until condition() OrElse Now > until
            Thread.Sleep(50)
        Loop
        Assert.True(condition(), "timed out")
    End Sub
End Module

''' <summary>VirtualOSD: a video synced to the log, the sync file, the sync arithmetic.</summary>
Public Class VideoSyncTests
    ''' <summary>
    ''' xunit creates a new instance for each Fact, so every test here starts from the same state.
    ''' flight.GPX is loaded and VirtualOSD is open and stopped, with tsmVideo chosen. Both sync
    ''' points are 0 and the current point is index 0.
    ''' </summary>
    Public Sub New()
        AppHost.Start()
        LoadFlight()
        Ui(Sub()
               If Not Forms.VirtualOSD.Visible Then Forms.Main.OpenOSDToolStripMenuItem.PerformClick()
               Forms.VirtualOSD.tsbStop.PerformClick()
               Forms.VirtualOSD.tsmVideo.PerformClick()
               Forms.VirtualOSD.startSync = 0
               Forms.VirtualOSD.endSync = 0
               ' Indexing Main with itself gives the current point that the other views follow.
               ' This setter is what the tests read back as Forms.Main(Forms.Main).
               Forms.Main(Forms.Main) = 0
           End Sub)
    End Sub

    <Fact>
    Public Sub VideoSyncedToTheLogDrivesTheViewsAndComesBackWithItsSyncFile()
        Dim video As String = MakeVideo("video")
        Ui(Sub() Forms.Main.ShowGridViewToolStripMenuItem.PerformClick())
        Assert.True(Ui(Function() Forms.VirtualOSD.Visible And Forms.OSD.Visible))
        OpenVideo(video)
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' The start is marked at about 0.5 s and the end at about 2 s of the 5 s clip. All 40
        ' points therefore map into roughly 1.5 s, and the clip runs on past the end point.
        WaitUntil(Function() Position() >= 0.5)
        Ui(Sub() Forms.VirtualOSD.btnSyncStart.PerformClick())
        WaitUntil(Function() Position() >= 2)
        Ui(Sub() Forms.VirtualOSD.btnSyncEnd.PerformClick())
        Dim image As Image = Ui(Function() Forms.OSD.pbOSD.Image)
        ' Waits until the synced position has moved the current point off 0 and the OSD has drawn
        ' a new image.
        WaitUntil(Function() Ui(Function() Forms.Main(Forms.Main) > 0 And Forms.OSD.pbOSD.Image IsNot image))
        Dim point As Integer = Ui(Function() Forms.Main(Forms.Main))
        ' The grid selects the row of the current point.
        Assert.Equal(point, Ui(Function() Forms.GridView.gView.SelectedRows(0).Index))
        ' The player's title gives the point 1-based out of 40, for example #1/40 for index 0.
        Assert.EndsWith("#" & point + 1 & "/40", Ui(Function() Forms.Player.Text))
        WaitUntil(Function() Ui(Function() Forms.VirtualOSD.tsbPlay.Text) = "Play")
        ' At the video's end the log stays at the end sync point and beyond: the last point.
        Assert.Equal(39, Ui(Function() Forms.Main(Forms.Main)))

        ' The start point is kept, saved to clip.sync, and then zeroed. Matching it again after
        ' reopening proves that the value came from the file.
        Dim start As Double = Ui(Function() Forms.VirtualOSD.startSync)
        Ui(Sub() Forms.VirtualOSD.tsbSaveSync.PerformClick())
        Ui(Sub() Forms.VirtualOSD.startSync = 0)
        OpenVideo(video)
        Assert.Equal(start, Ui(Function() Forms.VirtualOSD.startSync), 6)
        Ui(Sub() Forms.VirtualOSD.tsbPlayFromSync.PerformClick())
        ' Play from sync seeks to the start sync point. The extra 0.3 s allows for playback
        ' already under way.
        Assert.InRange(Position(), start, start + 0.3)
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' Play while playing pauses, so the position must not move over the next 300 ms.
        Dim paused As Double = Position()
        Thread.Sleep(300)
        Assert.Equal(paused, Position())
        Ui(Sub()
               Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
               ' Mouse down, a value change with Scroll, then mouse up, in the order a drag raises
               ' them. A value of 3 seeks to 3.0 s, and the label shows 00:03 of 00:05.
               Call_(Forms.VirtualOSD, "tbTime_MouseDown", Forms.VirtualOSD.tbTime, mouse)
               Forms.VirtualOSD.tbTime.Value = 3
               Call_(Forms.VirtualOSD, "tbTime_Scroll", Forms.VirtualOSD.tbTime, EventArgs.Empty)
               Call_(Forms.VirtualOSD, "tbTime_MouseUp", Forms.VirtualOSD.tbTime, mouse)
           End Sub)
        Assert.Equal("00:03/00:05", Ui(Function() Forms.VirtualOSD.lblTimeCode.Text))
        Assert.Equal(3.0, Position())
        Ui(Sub()
               ' Clicking the time code opens OSDSync. One plus and two minus seeks from 3.0 give
               ' 2.95, which makes each seek step 0.05 s.
               Call_(Forms.VirtualOSD.lblTimeCode, "OnClick", EventArgs.Empty)
               Forms.OSDSync.btnSeekPlus.PerformClick()
               Forms.OSDSync.btnSeekMinus.PerformClick()
               Forms.OSDSync.btnSeekMinus.PerformClick()
           End Sub)
        Assert.Equal(2.95, Position(), 6)
        ' One wheel notch down (delta -120) over VirtualOSD sets the OSD opacity to 0.9.
        Ui(Sub() Call_(Forms.VirtualOSD, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)))
        Assert.Equal(0.9, Ui(Function() Forms.OSD.Opacity), 6)
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' Play resumes, then Stop rewinds to 0 and resets the time code.
        Ui(Sub() Forms.VirtualOSD.tsbStop.PerformClick())
        Assert.Equal(0.0, Position())
        Assert.Equal("00:00/00:05", Ui(Function() Forms.VirtualOSD.lblTimeCode.Text))
        ' No message logged during the whole test may start with EXCEPTION.
        Assert.DoesNotContain(Messages, Function(m) m.StartsWith("EXCEPTION"))
    End Sub

    <Fact>
    Public Sub OverlayInRawUnitsShowsTheGroundSpeedInCmPerSecond()
        ' The right end of the text at rows 78-91 from x 480, where the overlay shows the speed.
        Dim right = Function(b As Bitmap) Enumerable.Range(480, 160).Last(Function(x) Enumerable.Range(78, 14).Any(Function(y) b.GetPixel(x, y).A > 0))
        Ui(Sub() Forms.Main.RAWToolStripMenuItem.PerformClick())
        Dim shown As Integer = Ui(Function()
                                      ' Point 1's raw ground speed is the 872 cm/s drawn below.
                                      Forms.Main(Forms.Main) = 1
                                      Return right(Forms.OSD.pbOSD.Image)
                                  End Function)
        ' The same text drawn alone; the overlay's outline adds a pixel.
        Using b As New Bitmap(640, 480), g As Graphics = Graphics.FromImage(b), f As New Font("Tahoma", 16)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Drawn from the same left edge, x 480, that right scans from. Its right end then
            ' depends only on the text's width.
            g.DrawString("Spd: 872 cm/s", f, Brushes.White, 480, 73)
            ' The overlay's text may end up to 2 columns further right than the plain text, but
            ' never to its left.
            Assert.InRange(shown - right(b), 0, 2)
        End Using
        ' Metric units are restored so the RAW setting does not carry into later tests in this
        ' process.
        Ui(Sub() Forms.Main.METRICToolStripMenuItem.PerformClick())
    End Sub

    <Fact>
    Public Sub SyncTimeMapsThePositionBetweenTheSyncPointsOntoTheTrack()
        OpenVideo(MakeVideo("video"))
        ' Playing is required: the last assert shows that a paused player maps every position to
        ' 0.
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' The index of a position: 39 track steps between the sync points.
        Dim at = Function(start As Double, [end] As Double, pos As Double, addSecs As Integer) Ui(Function()
                                                                                                      Forms.VirtualOSD.startSync = start
                                                                                                      Forms.VirtualOSD.endSync = [end]
                                                                                                      Forms.VirtualOSD.AxWMP.Ctlcontrols.currentPosition = pos
                                                                                                      Return Forms.VirtualOSD.getSyncTime(addSecs)
                                                                                                  End Function)
        ' (3.1 - 1) / (27 - 1) × 39 = 3.15, which gives point 3.
        Assert.Equal(3, at(1, 27, 3.1, 0))
        ' addSecs 1 looks one second ahead: (4.1 - 1) / 26 × 39 = 4.65 gives 5. The result is
        ' therefore rounded, not truncated, which would give 4.
        Assert.Equal(5, at(1, 27, 3.1, 1))
        ' 0.2 s lies before the start point, giving -1.8, which is held at the first point, 0.
        Assert.Equal(0, at(1, 27, 0.2, 0))
        ' (4.5 - 1) / (2 - 1) × 39 = 136.5 lies past the track, so it is held at the last point,
        ' 39.
        Assert.Equal(39, at(1, 2, 4.5, 0))
        Ui(Sub()
               Forms.VirtualOSD.endSync = 27
               Forms.VirtualOSD.AxWMP.Ctlcontrols.currentPosition = 3.1
               ' startSync is still 1 from the last at call, so SyncAll maps the same start 1, end
               ' 27, position 3.1.
               Forms.VirtualOSD.SyncAll()
           End Sub)
        Assert.Equal(3, Ui(Function() Forms.Main(Forms.Main)))
        ' Equals getSyncTime(1) for the same position: the point one second ahead.
        Assert.Equal(5, Ui(Function() Forms.VirtualOSD.NextInterpSyncTime))
        ' A sync with distinct points can be saved.
        Assert.True(Ui(Function() Forms.VirtualOSD.tsbSaveSync.Enabled))
        ' Equal sync points are no sync: the log stays where it is and nothing can be saved.
        Ui(Sub()
               Forms.Main(Forms.Main) = 7
               Forms.VirtualOSD.endSync = Forms.VirtualOSD.startSync
               Forms.VirtualOSD.SyncAll()
           End Sub)
        Assert.Equal(7, Ui(Function() Forms.Main(Forms.Main)))
        Assert.False(Ui(Function() Forms.VirtualOSD.tsbSaveSync.Enabled))
        ' Paused, the position maps to no point.
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' The same arguments that gave 3 while playing.
        Assert.Equal(0, at(1, 27, 3.1, 0))
    End Sub

    <Fact>
    Public Sub SyncPointsFromTheLogNudgedAreSavedBesideTheVideoAndReadBack()
        ' A folder name with a space, so the .sync path beside the video contains one.
        Dim video As String = MakeVideo("video dir")
        ' The sync file takes the video's name with .sync instead of .mp4, in the same folder.
        Dim sync As String = Path.Combine(Path.GetDirectoryName(video), "clip.sync")
        OpenVideo(video)
        ' No clip.sync exists yet, so Play from sync stays off.
        Assert.False(Ui(Function() Forms.VirtualOSD.tsbPlayFromSync.Enabled))
        Ui(Sub()
               ' tsmLog is the counterpart of the tsmVideo chosen in the constructor. The sync
               ' buttons are pressed while the player steps through the log.
               Forms.VirtualOSD.tsmLog.PerformClick()
               If Not Forms.Player.Visible Then Forms.Main.OpenPlayerToolStripMenuItem.PerformClick()
               ' From the first point, five single steps reach index 5 for the start. Two steps of
               ' ten then reach 25 for the end.
               Forms.Player.btnFirst.PerformClick()
               For i = 1 To 5
                   Forms.Player.btn1plus.PerformClick()
               Next
               Forms.VirtualOSD.btnSyncStart.PerformClick()
               Forms.Player.btn10plus.PerformClick()
               Forms.Player.btn10plus.PerformClick()
               Forms.VirtualOSD.btnSyncEnd.PerformClick()
               Call_(Forms.VirtualOSD.lblTimeCode, "OnClick", EventArgs.Empty)
               ' The start is nudged up and the end down before saving, so the file holds the
               ' nudged values.
               Forms.OSDSync.btnSynStartUp100.PerformClick()
               Forms.OSDSync.btnSynEndDown100.PerformClick()
           End Sub)
        ' The label shows end minus start: 24.9 - (-4.9) = 29.8.
        Assert.Equal("Sync difference: 29.8", Ui(Function() Forms.OSDSync.lblSyncDiff.Text))
        ' Saving is possible once the playing video has been synced.
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        WaitUntil(Function() Ui(Function() Forms.VirtualOSD.tsbSaveSync.Enabled))
        ' The second Play click pauses again, so nothing moves while saving.
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' The asterisk marks sync points that have not been written yet, and saving clears it.
        Assert.Equal("Save sync*", Ui(Function() Forms.VirtualOSD.tsbSaveSync.Text))
        Ui(Sub() Forms.VirtualOSD.tsbSaveSync.PerformClick())
        Assert.Equal("Save sync", Ui(Function() Forms.VirtualOSD.tsbSaveSync.Text))
        ' Start, then end, one value per line.
        Assert.Equal({"-4.9", "24.9"}, File.ReadAllLines(sync))
        Ui(Sub()
               Forms.VirtualOSD.startSync = 0
               Forms.VirtualOSD.endSync = 0
           End Sub)
        OpenVideo(video)
        ' Both points were zeroed before reopening, so these values can only come from clip.sync.
        Assert.Equal(-4.9, Ui(Function() Forms.VirtualOSD.startSync))
        Assert.Equal(24.9, Ui(Function() Forms.VirtualOSD.endSync))
        Assert.True(Ui(Function() Forms.VirtualOSD.tsbPlayFromSync.Enabled))
        ' It was paused when reopened: Play loads it anew.
        Ui(Sub() Forms.VirtualOSD.tsbPlay.PerformClick())
        ' A position above 0 shows that playback really restarted.
        WaitUntil(Function() Position() > 0)
    End Sub
End Class
