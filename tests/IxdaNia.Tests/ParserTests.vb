''' <summary>
''' Helpers of the parser tests: the sample logs, a log folder holding them, the tree node of a
''' file, and the program's open-file dialog answered as a user types the names and clicks Open.
''' </summary>
Module ParserHelpers
    ''' <summary>
    ''' Builds the path inside the Data folder under AppHost.Dir without checking that the file
    ''' exists, so missing.GPX can be passed through here to load a file that cannot be read.
    ''' </summary>
    Public Function Sample(name As String) As String
        Return Path.Combine(AppHost.Dir, "Data", name)
    End Function

    ''' <summary>logs/20140619/GPX with the sample logs, KML/flight.KML beside; returns its ini.</summary>
    Public Function LogFolderIni() As String
        ' The day folder's name is the date the sample flight was logged.
        Dim day As String = Path.Combine(AppHost.Dir, "logs", "20140619")
        ' Deleting the day folder first lets the File.Copy calls below succeed, because File.Copy
        ' without overwrite throws when the target exists. It also removes a nofix.GPX that a
        ' summary test writes into the GPX folder.
        If Directory.Exists(day) Then Directory.Delete(day, True)
        Directory.CreateDirectory(Path.Combine(day, "GPX"))
        Directory.CreateDirectory(Path.Combine(day, "KML"))
        ' These are the four GPX samples the tree tests select: one good log, one with a cut-off
        ' end, one corrupt in the middle, and one that is no GPX log at all.
        For Each f In {"flight", "cutoff", "corrupt", "notgpx"}
            File.Copy(Sample(f & ".GPX"), Path.Combine(day, "GPX", f & ".GPX"))
        Next
        File.Copy(Sample("flight.KML"), Path.Combine(day, "KML", "flight.KML"))
        ' The ini line names the parent of the day folder, ended with CRLF, for AppHost.Start. For
        ' example, Dir\logs\20140619 gives LogsDirectory=Dir\logs.
        Return "LogsDirectory=" & Path.GetDirectoryName(day) & vbCrLf
    End Function

    ''' <summary>The tree node of a log file (call inside Ui).</summary>
    Public Function Node(file As String, Optional nodes As TreeNodeCollection = Nothing) As TreeNode
        ' Searches depth first, starting at the tree view's root nodes when no collection is
        ' passed. The first node in tree order whose Name ends with file is returned, so Name may
        ' hold a longer path than the file name.
        For Each n As TreeNode In If(nodes, Forms.Main.TVLog.Nodes)
            If n.Name.EndsWith(file) Then Return n
            ' A miss among the children falls through to the next sibling; only a match stops the
            ' search.
            Dim found As TreeNode = Node(file, n.Nodes)
            If found IsNot Nothing Then Return found
        Next
        ' Nothing means no node in this subtree matched; Tick relies on this to skip files the
        ' tree does not list.
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers the open-file dialog that the program shows next (call inside Ui, just before the
    ''' menu handler): types the names into its file name box and clicks Open.
    ''' </summary>
    Public Sub AnswerFileDialog(ParamArray files As String())
        Dim dlg As FileDialog = Forms.Main.OpenGPXFileDialog
        ' The dialog's form is read through Call_; it is Nothing or hidden until the menu handler
        ' has shown the dialog.
        Dim form As Form = Call_(dlg, "form")
        ' The menu handler is called after this sub, so the first call always finds no form shown.
        ' The sub then sleeps 20 ms and queues itself again with BeginInvoke, and it keeps
        ' retrying once the dialog's message loop pumps, until the form is visible.
        If form Is Nothing OrElse Not form.Visible Then
            Threading.Thread.Sleep(20)
            Forms.Main.BeginInvoke(New Action(Sub() AnswerFileDialog(files)))
            Exit Sub
        End If
        ' One name is typed as it is. Several names are each quoted and joined by a space: for
        ' example, a and b become "a" "b", the form a multi-select file name box reads.
        CType(Call_(dlg, "fileNameComboBox"), ComboBox).Text = If(files.Length = 1, files(0), """" & String.Join(""" """, files) & """")
        ' Open is pressed through the dialog's OnClickOpenSaveButton handler, with the dialog as
        ' the sender.
        Call_(dlg, "OnClickOpenSaveButton", dlg, EventArgs.Empty)
    End Sub

    ''' <summary>flight.GPX whose first point has no GPS fix yet (0/0) and an error code without a text.</summary>
    Public Function NoFixLog() As String
        ' The coordinates +48.1378120/+11.5755380, the start location the tree test expects,
        ' become 0/0 so the point reads as having no fix.
        Dim text As String = File.ReadAllText(Sample("flight.GPX")).Replace("lat=""+48.1378120"" lon=""+11.5755380""", "lat=""0"" lon=""0""")
        ' The tag <ErrorCode> is 11 characters long, so adding 11 to the index of the first
        ' "<ErrorCode>0" points at that first digit; an index of 100 gives 111.
        Dim at As Integer = text.IndexOf("<ErrorCode>0") + 11
        ' Only that one digit is swapped, so a code such as 000 becomes 900, which the summary
        ' comment describes as a code without a text.
        Return text.Remove(at, 1).Insert(at, "9")
    End Function

    ''' <summary>The Flight Summary text with its line ends as vbLf.</summary>
    Public Function Summary() As String
        ' Removing the CRs lets the asserts use vbLf alone.
        Return Ui(Function() Forms.Main.txtStats.Text.Replace(vbCr, ""))
    End Function
End Module

''' <summary>Opening logs from the tree of a log folder, as a user selects them.</summary>
Public Class ParserTreeTests
    ''' <summary>
    ''' Each test builds a fresh log folder and starts the program on it, so the tree always lists
    ''' the four samples.
    ''' </summary>
    Public Sub New()
        AppHost.Start(LogFolderIni())
    End Sub

    <Fact>
    Public Sub OpenFromTreeShowsSummaryExtraInfoAndEnablesGoogleEarth()
        ' Selecting the node loads the log as a user's click would; the asserts that follow read
        ' what that load displayed.
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("flight.GPX"))
        Dim stats As String = Summary()
        ' The expected time is the UTC start 13:47:02 turned to local time, so the assert holds in
        ' any time zone; ".3" is the fraction shown after the seconds.
        Assert.Contains("Flight time: " & New Date(2014, 6, 19, 13, 47, 2, DateTimeKind.Utc).ToLocalTime.ToLongTimeString & ".3", stats)
        Assert.Contains("Start Location  : +48.1378120 / +11.5755380 @518.5m", stats)
        Assert.Contains("Capacity: 1850 mAh", stats)
        Assert.Contains("Motor4: 0.5  3.6  4.6 A       Temp: 30  36  42 °C", stats)
        Assert.EndsWith("No errors found ;)", stats)
        Dim info As String = Ui(Function() Forms.Main.txtExtInfo.Text.Replace(vbCr, ""))
        Assert.StartsWith("GPX Creator: multicopter 2.0 SN:2.4371 (1.1)" & vbLf & vbLf & "[MK Hardware]" & vbLf & "FC HW:2.5 SW:2.19e" & vbLf & "NC HW:2.0 SW:2.19c" & vbLf & "MK3Mag SW:0.24" & vbLf & "GPS: UBX 7.03", info)
        Assert.Contains("Name    : Test Pilot", info)
        Assert.Contains("GNSS_System  : 1 (GPS+GLNAS)", info)
        Assert.Contains("FC temp end  : 31.0 °C", info)
        Assert.True(Ui(Function() Forms.Main.tsbGoogleEarth.Enabled))
        ' The status text is polled for up to 5 seconds in 100 ms steps; the assert after the loop
        ' fails if the wait ran out.
        Dim until As Date = Now.AddSeconds(5)
        Do Until Ui(Function() Forms.Main.tslblStatus.Text).EndsWith("flight.GPX") OrElse Now > until
            Threading.Thread.Sleep(100)
        Loop
        Assert.EndsWith("flight.GPX", Ui(Function() Forms.Main.tslblStatus.Text))
    End Sub

    <Fact>
    Public Sub BadCutOffAndCorruptLogsAreReported()
        ' A file that is no GPX log still gets a summary: the error line, then a header starting
        ' Date;Time;Voltage.
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("notgpx.GPX"))
        Assert.StartsWith("GPX file is not supported, empty or too corrupt!" & vbLf & vbLf & "Date;Time;Voltage", Summary())
        Assert.StartsWith("(Bad GPX file) ", Ui(Function() Forms.Main.tslblStatus.Text))
        ' Google Earth stays off for a bad file, whereas it is enabled after a good load.
        Assert.False(Ui(Function() Forms.Main.tsbGoogleEarth.Enabled))

        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("cutoff.GPX"))
        ' For the cut-off file the error sits under the Errors / warnings heading, together with
        ' the number of tracks it did load.
        Assert.Contains("Errors / warnings:" & vbLf & "Corrupt GPX file end detected! (Loaded 11 tracks)", Summary())

        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("corrupt.GPX"))
        Dim stats As String = Summary()
        ' The problem times listed here match those ProblemAt holds after corrupt.GPX is loaded
        ' directly.
        Assert.Contains("Corrupt data inbetween detected! (Loaded 7 tracks)" & vbLf & "Problem #1 found at GPS time: 2014-06-19T13:47:06.3Z" & vbLf & vbLf & "Problem #2 found at GPS time: 2014-06-19T13:47:09.3Z", stats)
        ' A corrupt middle is not also reported as a cut-off end.
        Assert.DoesNotContain("Corrupt GPX file end", stats)
        ' None of the three selections raised a message; every problem went to the summary or the
        ' status bar.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub UnitsLosAndGroundSpeedOptionsReShowTheLog()
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("flight.GPX"))
        ' RAW shows the barometric altitude in its raw units, with the scale noted as (1=5cm).
        Ui(Sub() Forms.Main.RAWToolStripMenuItem.PerformClick())
        Assert.Contains("Altitude(Barom.): 0  355.3  499 (1=5cm)", Summary())
        ' Each unit option shows the loaded log again at once, without a reload.
        Ui(Sub() Forms.Main.INCHToolStripMenuItem.PerformClick())
        Assert.Contains("Max speed       : 19.5 mph", Summary())
        Ui(Sub() Forms.Main.METRICToolStripMenuItem.PerformClick())
        Assert.Contains("Max distance/LOS: 89.9 m / 93.3 m", Summary())
        Assert.Contains("Max target dist.: 8.99 m", Summary())
        ' With GPS elevation, the LOS changes from 93.3 m to 551.2 m while the flat distance stays
        ' at 89.9 m.
        Ui(Sub() Forms.Main.UseGPSElevationForLOSToolStripMenuItem.PerformClick())
        Assert.Contains("Max distance/LOS: 89.9 m / 551.2 m", Summary())
        ' The second click turns the option off again, so the grid steps below run with the
        ' default LOS.
        Ui(Sub() Forms.Main.UseGPSElevationForLOSToolStripMenuItem.PerformClick())

        Ui(Sub() Forms.Main.ShowGridViewToolStripMenuItem.PerformClick())
        ' The lambda finds the column as the first whose header starts with GroundSpeed and reads
        ' row 5 anew on each call, so it sees each change of unit.
        Dim speed = Function() Ui(Function() Forms.GridView.gView.Rows(5).Cells(Forms.GridView.gView.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText.StartsWith("GroundSpeed")).Index).Value)
        ' The third argument asks for equality to 3 decimal places.
        Assert.Equal(29.376, speed(), 3)
        Ui(Sub() Forms.Main.UseAlternateGroundSpeedUnitToolStripMenuItem.PerformClick())
        ' Point 5 holds a raw GroundSpeed of 816. The alternate unit shows 8.16 and the default
        ' 29.376, which is 8.16 × 3.6.
        Assert.Equal(8.16, speed(), 3)
        Ui(Sub() Forms.Main.UseAlternateGroundSpeedUnitToolStripMenuItem.PerformClick())
        Assert.Empty(Messages)
    End Sub
End Class

''' <summary>Program > Load GPX file(s), Load with options and Load multiple files as one log.</summary>
Public Class ParserFileMenuTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
    End Sub

    <Fact>
    Public Sub LoadGpxFileOpensThePickedFile()
        Ui(Sub()
               ' The answer is queued before the click, because the click shows the dialog and
               ' does not return until the dialog closes.
               AnswerFileDialog(Sample("flight.GPX"))
               Forms.Main.LoadGPXFileToolStripMenuItem.PerformClick()
           End Sub)
        Assert.Equal(Sample("flight.GPX"), Ui(Function() Forms.Main.CurrentGPXFile))
        ' flight.GPX holds 40 track points, and every one of them is kept.
        Assert.Equal(40, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Length))
        Assert.Contains("Capacity: 1850 mAh", Summary())
        ' The extra info text includes the license section of the metadata.
        Assert.Contains("[License Data]", Ui(Function() Forms.Main.txtExtInfo.Text))
    End Sub

    <Fact>
    Public Sub LoadWithOptionsKeepsStartToEndEveryXthTrack()
        Ui(Sub()
               Forms.LoadOptions.nudStartTrack.Value = 3
               Forms.LoadOptions.nudEndTrack.Value = 20
               Forms.LoadOptions.nudEveryTrack.Value = 4
               AnswerFileDialog(Sample("flight.GPX"))
               ' The options dialog is bypassed: its values are set above, and the loader with
               ' options is called directly.
               Forms.Main.LoadGPXFileWithOptions()
           End Sub)
        ' Tracks 3, 7, 11, 15 and 19 of the file.
        Assert.Equal({7, 11, 15, 19, 23}, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Select(Function(p) CInt(p.ext.FlightTime)).ToArray))
        ' FlightTime is the track number plus 4, so tracks 3 to 19 give 7 to 23, and the duration
        ' is 23 − 7 = 16 seconds.
        Assert.Contains("Duration   : 16 secs", Summary())
    End Sub

    <Fact>
    Public Sub LoadMultipleFilesAsOneLogSumsTheGoodOnes()
        Ui(Sub()
               ' notgpx.GPX sits between the two good files to show that a bad file in the batch
               ' is skipped.
               AnswerFileDialog(Sample("flight.GPX"), Sample("notgpx.GPX"), Sample("cutoff.GPX"))
               Forms.Main.tsmLoadMultipleFilesAsOneLog.PerformClick()
           End Sub)
        ' The total of 52 is 40 points from flight.GPX and 12 from cutoff.GPX; notgpx.GPX adds
        ' none.
        Assert.Equal(52, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Length))
        Dim stats As String = Summary()
        Assert.StartsWith("Flight summary of 2 GPX logs", stats)
        ' Alone, cutoff.GPX reports 11 tracks; here it reports 51, so the count includes the 40 of
        ' flight.GPX loaded before it.
        Assert.Contains("Corrupt GPX file end detected! (Loaded 51 tracks)", stats)
        Assert.Contains("Max target dist.: 8.99 m", stats)
        ' The one file with loading errors is notgpx.GPX.
        Assert.EndsWith("1 GPX files with loading errors", stats)
        Assert.StartsWith("GPX Creator: multicopter", Ui(Function() Forms.Main.txtExtInfo.Text))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub PointsBeforeTheFixAndUnknownErrorCodesLeaveTheSummariesWhole()
        ' The file is written straight into AppHost.Dir, outside the logs folder, so the tree does
        ' not list it.
        Dim nofix As String = Path.Combine(AppHost.Dir, "nofix.GPX")
        File.WriteAllText(nofix, NoFixLog())
        ' The same file is loaded once through each menu item: first as a single log, then as one
        ' log of many. Both loads must give the same distance and LOS.
        For Each load In Ui(Function() {Forms.Main.LoadGPXFileToolStripMenuItem, Forms.Main.tsmLoadMultipleFilesAsOneLog})
            Ui(Sub()
                   AnswerFileDialog(nofix)
                   load.PerformClick()
               End Sub)
            Assert.Contains("Max distance/LOS: 91.2 m / 94.5 m", Summary())
        Next
        ' The one log sums the capacity used in the file.
        Assert.Contains("Capacity: 1800 mAh", Summary())
        ' The grid and the OSD show a point whose code has no text.
        Ui(Sub() Forms.Main.tsbOpenGridView.PerformClick())
        ' All 40 points reach the grid, including the one at 0/0.
        Assert.Equal(40, Ui(Function() Forms.GridView.gView.Rows.Count))
        ' The OSD is shown at point 0; the Messages check after it fails if drawing that point
        ' raised a message.
        Ui(Sub() Forms.OSD.UpdateOSD(0))
        Assert.Empty(Messages)
    End Sub
End Class

''' <summary>Multi Flight Summary mode: tick logs in the tree, Calculate summary, Cancel.</summary>
Public Class ParserSummaryTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
        ' The menu item toggles, so it is clicked only when the mode is off.
        Ui(Sub() If Not Forms.Main.SummaryModeToolStripMenuItem.Checked Then Forms.Main.SummaryModeToolStripMenuItem.PerformClick())
    End Sub

    ''' <summary>
    ''' Every known log whose node exists is ticked if named and unticked if not; Tick() with no
    ''' names unticks them all.
    ''' </summary>
    Private Sub Tick(ParamArray files As String())
        Ui(Sub()
               For Each f In {"flight.GPX", "corrupt.GPX", "cutoff.GPX", "notgpx.GPX", "nofix.GPX"}
                   If Node(f) IsNot Nothing Then Node(f).Checked = files.Contains(f)
               Next
           End Sub)
    End Sub

    <Fact>
    Public Sub CalculateSummaryOfTickedLogs()
        Tick("corrupt.GPX", "cutoff.GPX")
        Ui(Sub() Forms.Main.btnCalcSumm.PerformClick())
        Dim stats As String = Summary()
        Assert.StartsWith("Flight summary of 2 GPX logs", stats)
        ' VB evaluates + before &, so this expects "Capacity: 922 mAh", the sum of the two logs.
        Assert.Contains("Capacity: " & 415 + 507 & " mAh", stats)
        Assert.Contains("Max target dist.: 6.97 m", stats)
        ' Whichever of the two the tree lists last is reported.
        Assert.Matches("Corrupt (GPX file end|data inbetween) detected! \(Loaded (11|7) tracks\)", stats)
        ' The first tab's caption counts the ticked files.
        Assert.Equal("Multi Flight Summary (2 log files)", Ui(Function() Forms.Main.TabControl1.TabPages(0).Text))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub PointsBeforeTheFixAndUnknownErrorCodesLeaveTheSummaryWhole()
        ' The log is written into the GPX folder, and the directory is reloaded so the tree lists
        ' nofix.GPX before Tick looks for its node.
        File.WriteAllText(Path.Combine(AppHost.Dir, "logs", "20140619", "GPX", "nofix.GPX"), NoFixLog())
        Ui(Sub() Forms.Main.ReloadDirectoryToolStripMenuItem.PerformClick())
        Tick("nofix.GPX")
        Ui(Sub() Forms.Main.btnCalcSumm.PerformClick())
        Assert.Contains("Max distance/LOS: 91.2 m / 94.5 m", Summary())
        Assert.Contains("Capacity: 1800 mAh", Summary())
        ' Unticking nofix.GPX leaves the tree as the other tests expect it.
        Tick()
    End Sub

    <Fact>
    Public Sub CancelStopsTheSummary()
        Tick("flight.GPX", "corrupt.GPX", "cutoff.GPX")
        Ui(Sub()
               ' The second click lands while the run pumps messages, as a user's Cancel does.
               Forms.Main.BeginInvoke(New Action(Sub() Forms.Main.btnCalcSumm.PerformClick()))
               Forms.Main.btnCalcSumm.PerformClick()
           End Sub)
        ' A cancelled run leaves no summary text.
        Assert.Equal("", Summary())
        ' After the cancel the button reads Calculate summary again, and it and the tree are
        ' usable.
        Assert.Equal("Calculate summary", Ui(Function() Forms.Main.btnCalcSumm.Text))
        Assert.True(Ui(Function() Forms.Main.btnCalcSumm.Visible AndAlso Forms.Main.btnCalcSumm.Enabled AndAlso Forms.Main.TVLog.Enabled))
        Assert.Empty(Messages)
    End Sub
End Class

''' <summary>The parser's rules, on Main.LoadGPX as its callers call it.</summary>
Public Class ParserRulesTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
    End Sub

    Private Sub Load(file As String, Optional append As Boolean = False, Optional options As Boolean = False, Optional singleLoad As Boolean = False)
        ' Calls the loader the way the menu items do: the sample's path, whether to apply the load
        ' options, whether this is a single load, two zero arguments, and whether to append.
        Ui(Sub() Forms.Main.LoadGPX(Sample(file), options, singleLoad, 0, 0, append))
    End Sub

    Private Function Gpx() As IxdaNia.Main._GPX
        Return Ui(Function() Forms.Main.MKGPX)
    End Function

    Private Function ProblemAt() As String()
        ' ProblemAt is read through Call_ and holds the GPS time of each problem found.
        Return Ui(Function() CType(Call_(Forms.Main, "ProblemAt"), String()))
    End Function

    <Fact>
    Public Sub HeaderAndMetadataComeFromTheirElements()
        Load("flight.GPX")
        With Gpx()
            ' The creator and version come from the gpx element's attributes; the version keeps
            ' surrounding spaces, hence the Trim.
            Assert.Equal("multicopter 2.0 SN:2.4371", .creator)
            Assert.Equal("1.1", .version.Trim)
            Assert.Equal("Flight", .trk.name)
            Assert.Equal("FC HW:2.5 SW:2.19e + NC HW:2.0 SW:2.19c + MK3Mag SW:0.24", .metatata.desc)
            Assert.Equal("2014-06-19 15:47:02", .metatata.extensions.MK_Time)
            Assert.Equal("pilot@example.org", .metatata.extensions.License.eMail)
            Assert.Equal("512,510,730", .metatata.extensions.Neutral)
            ' Elements after the track count as well.
            Assert.Equal("31.0", .metatata.extensions.FcTemperatEnd)
        End With
        Load("sparse.GPX")
        With Gpx()
            Assert.Equal("NC 0.28", .creator)
            ' Elements absent from sparse.GPX stay Nothing and get no empty default.
            Assert.Null(.metatata.desc)
            Assert.Null(.trk.name)
            Assert.Equal("90", .metatata.extensions.FCOrientation)
        End With
    End Sub

    <Fact>
    Public Sub PointValuesAreTakenRaw()
        Load("flight.GPX")
        Dim p As IxdaNia.Main._TRKPT = Gpx().trk.trkseg.trkpt(5)
        Assert.Equal({"+48.1379427", "+11.5759706"}, {p.lat, p.lon})
        Assert.Equal(533.9, p.ele)
        ' The time is stored with Local kind but stands for the UTC instant 13:47:07.3 in the
        ' file.
        Assert.Equal(New Date(2014, 6, 19, 13, 47, 7, 300, DateTimeKind.Utc), p.time.ToUniversalTime)
        Assert.Equal(DateTimeKind.Local, p.time.Kind)
        Assert.Equal(11, p.sat)
        With p.ext
            Assert.Equal({"285"}, .Altimeter)
            ' GroundSpeed keeps its raw 816; the unit options scale it only for display.
            Assert.Equal({816, 111, 10, 280}, {.GroundSpeed, CInt(.VerticalSpeed), CInt(.FlightTime), .Capacity})
            Assert.Equal({16.4, 18.2, 532.8, 14.25}, {.Voltage, .Current, .ele_raw, .Laser})
            ' flight.GPX has FCOrientation 0, so all four compass values stay as read.
            Assert.Equal({160.0, 162, 163, 161}, .Compass)
            Assert.Equal({"-4.3", "1.4", "102", "335", "352", "5,13,3"}, {.NickAngle, .RollAngle, .MagnetField, .TargetBearing, .TargetDistance, .GPSInfo})
            Assert.Equal({65, 1}, .MagnetInclination)
            ' Four motor currents are read, and the array is padded with zeros to 12.
            Assert.Equal(New Short() {47, 44, 48, 45, 0, 0, 0, 0, 0, 0, 0, 0}, .MotorCurrent)
            Assert.Equal(New Short() {29, 30, 28, 31}, .BL_Temperature.Take(4))
            Assert.Equal(New Short() {0, 0, 0, 0}, .MotorNOK)
            Assert.Equal(New Short() {128, 122, 0}, .Servo)
            Assert.Equal({"P1", "0", "3", "0"}, .WP)
            Assert.Equal({"305", "0", "0", "18"}, .AnalogInputs)
            Assert.Equal({"59", "-17", "14", "45", "128", "32", "0", "255", "0", "0", "64", "0"}, .RCSticks)
            Assert.Equal({"216", "-138", "49", "'m'"}, .GPSSticks)
            Assert.Equal({"0x81", "0x03", "0x03", "000", "000", "000"}, {.NCFlag, .FCFlags2(0), .FCFlags2(1), .ErrorCode, .FC_I2C_ErrorCounter, .FC_SPI_ErrorCounter})
        End With
        ' The log is counted as having four motors and a laser.
        Assert.Equal(4, Ui(Function() Forms.Main.motorcount))
        Assert.True(Ui(Function() Forms.Main.HasLaser))
    End Sub

    <Fact>
    Public Sub MissingElementsGetDefaultsAndArraysTheirLength()
        Load("sparse.GPX")
        Dim pts() As IxdaNia.Main._TRKPT = Gpx().trk.trkseg.trkpt
        ' The time in quotes, as some versions write it.
        Assert.Equal(New Date(2012, 5, 1, 10, 0, 0, 500, DateTimeKind.Utc), pts(0).time.ToUniversalTime)
        With pts(0).ext
            Assert.Equal({"412", "R"}, .Altimeter)
            ' Three stick values are read and padded with "0" to 12.
            Assert.Equal({"10", "-20", "30", "0", "0", "0", "0", "0", "0", "0", "0", "0"}, .RCSticks)
            Assert.Equal({"1", "2", "3", "0"}, .GPSSticks)
            ' Six temperatures are read and padded to 12, which matches the six motors counted
            ' below.
            Assert.Equal(New Short() {20, 21, 22, 23, 24, 25, 0, 0, 0, 0, 0, 0}, .BL_Temperature)
        End With
        ' A point without a sat element gets −1.
        Assert.Equal(-1, pts(1).sat)
        With pts(1).ext
            Assert.Equal({"0"}, .Altimeter)
            Assert.Equal({0.0, 0}, .Compass)
            Assert.Equal({0, 0}, .MagnetInclination)
            Assert.Equal(12, .MotorCurrent.Length)
            ' MotorNOK stays empty when it is missing, while MotorCurrent, Servo and RCSticks
            ' still get their full length.
            Assert.Empty(.MotorNOK)
            Assert.Equal(3, .Servo.Length)
            Assert.Equal({"0", "0", "0", "0"}, .AnalogInputs)
            Assert.Equal(12, .RCSticks.Length)
            ' A missing MagnetField or GPSInfo is an empty string, and a missing TargetBearing or
            ' TargetDistance is "0".
            Assert.Equal({"", "", "0", "0"}, {.MagnetField, .GPSInfo, .TargetBearing, .TargetDistance})
            Assert.Equal({"0x00", "0x00", "0x00", "000"}, {.NCFlag, .FCFlags2(0), .FCFlags2(1), .ErrorCode})
        End With
        Assert.Equal(6, Ui(Function() Forms.Main.motorcount))
        Assert.False(Ui(Function() Forms.Main.HasLaser))
        ' The views read every point without a gap.
        Ui(Sub() Call_(Forms.Main, "ShowGPXData"))
        Assert.Contains("Motor6: 0.0  0.8  1.5 A", Summary())
        ' The count of one comes from the first point's ErrorCode 005.
        Assert.Contains("Error ""no GPS communication"" (5) occured 1 times!", Summary())
    End Sub

    <Fact>
    Public Sub FlagsAndCodesTakeTheFormTheViewsRead()
        Load("sparse.GPX")
        With Gpx().trk.trkseg.trkpt(0).ext
            ' Bare hex gets its 0x; a missing second FC flag byte is 0x00.
            Assert.Equal("0xA2", .NCFlag)
            ' Bare hex in the file gains the 0x prefix.
            Assert.Equal({"0x13", "0x00"}, .FCFlags2)
            ' Codes and counters as three digits, "000" = none.
            Assert.Equal("005", .ErrorCode)
            Assert.Equal("007", .FC_I2C_ErrorCounter)
        End With
    End Sub

    <Fact>
    Public Sub HeadingIsTurnedByTheFCOrientation()
        ' 2 values: the heading is the 1st, 300 + 90 wraps to 30.
        Load("sparse.GPX")
        Assert.Equal({30.0, 298}, Gpx().trk.trkseg.trkpt(0).ext.Compass)
        ' 4 values: the heading is the 4th, 136 + 20.
        Load("corrupt.GPX")
        ' The first three values stay as read.
        Assert.Equal({135.0, 137, 138, 156}, Gpx().trk.trkseg.trkpt(0).ext.Compass)
        ' FCOrientation 0 leaves it.
        Load("flight.GPX")
        Assert.Equal(136.0, Gpx().trk.trkseg.trkpt(0).ext.Compass(3))
    End Sub

    <Fact>
    Public Sub AppendAddsThePointsAfterThoseLoaded()
        Load("flight.GPX")
        Load("cutoff.GPX", append:=True)
        Dim pts() As IxdaNia.Main._TRKPT = Gpx().trk.trkseg.trkpt
        Assert.Equal(52, pts.Length)
        ' FlightTime runs from 5 to 44 over the first 40 points and then starts again at 5 for the
        ' 12 appended points.
        Assert.Equal({5L, 44L, 5L, 16L}, {pts(0).ext.FlightTime, pts(39).ext.FlightTime, pts(40).ext.FlightTime, pts(51).ext.FlightTime})
        ' The cut-off end of the appended file marks the whole log as corrupt.
        Assert.True(Ui(Function() Forms.Main.corruptGPXLoaded))
        ' A bad file adds nothing and keeps what is loaded.
        Load("notgpx.GPX", append:=True)
        ' The bad file sets BadGPXFile, yet the points already loaded are kept.
        Assert.True(Ui(Function() Forms.Main.BadGPXFile))
        Assert.Equal(52, Gpx().trk.trkseg.trkpt.Length)
        ' Without append the log starts afresh.
        Load("flight.GPX")
        Assert.Equal(40, Gpx().trk.trkseg.trkpt.Length)
        ' A fresh load clears the corrupt flag left by cutoff.GPX.
        Assert.False(Ui(Function() Forms.Main.corruptGPXLoaded))
    End Sub

    <Fact>
    Public Sub OptionsKeepTheRangeAndStep()
        ' Sets the load options, loads flight.GPX with them, and returns the 1-based track
        ' numbers, since FlightTime − 4 maps FlightTime 5 to track 1. It returns Nothing if the
        ' load ended as a bad file.
        Dim times = Function(first As Integer, last As Integer, every As Integer) As Long()
                        Ui(Sub()
                               Forms.LoadOptions.nudStartTrack.Value = first
                               Forms.LoadOptions.nudEndTrack.Value = last
                               Forms.LoadOptions.nudEveryTrack.Value = every
                           End Sub)
                        Load("flight.GPX", options:=True)
                        If Ui(Function() Forms.Main.BadGPXFile) Then Return Nothing
                        Return Gpx().trk.trkseg.trkpt.Select(Function(p) p.ext.FlightTime - 4).ToArray
                    End Function
        ' From track 1 to the end, every 10th track gives 1, 11, 21 and 31.
        Assert.Equal({1L, 11, 21, 31}, times(1, 999999, 10))
        ' The file has 40 tracks, so starting at 38 leaves 38, 39 and 40.
        Assert.Equal({38L, 39, 40}, times(38, 999999, 1))
        ' Stopping at the end track is no cut-off end.
        Assert.Equal({2L, 3}, times(2, 3, 1))
        Assert.False(Ui(Function() Forms.Main.corruptGPXLoaded))
        ' Past the last track nothing is left: a bad file.
        Assert.Null(times(41, 999999, 1))
        ' Without options every track is read, whatever the dialog holds.
        Load("flight.GPX")
        Assert.Equal(40, Gpx().trk.trkseg.trkpt.Length)
    End Sub

    <Fact>
    Public Sub BadCutOffAndCorruptFilesSetTheirState()
        Load("corrupt.GPX")
        ' Records 5 (a value that is no number) and 8 (cut short by the next record) are skipped.
        Assert.Equal({5L, 6, 7, 8, 10, 11, 13, 14}, Gpx().trk.trkseg.trkpt.Select(Function(p) p.ext.FlightTime))
        ' Each skipped record's problem is recorded at the GPS time of that place in the file.
        Assert.Equal({"2014-06-19T13:47:06.3Z", "2014-06-19T13:47:09.3Z"}, ProblemAt())
        ' Corrupt records in the middle of the file do not set the cut-off flag.
        Assert.False(Ui(Function() Forms.Main.corruptGPXLoaded))

        Load("cutoff.GPX")
        Assert.Equal(12, Gpx().trk.trkseg.trkpt.Length)
        Assert.True(Ui(Function() Forms.Main.corruptGPXLoaded))
        ' A cut-off end alone leaves ProblemAt as one empty entry.
        Assert.Equal({""}, ProblemAt())

        For Each f In {"notgpx.GPX", "missing.GPX"}
            Load(f)
            Assert.True(Ui(Function() Forms.Main.BadGPXFile))
            ' CurrentGPXFile names the file even when it was bad or missing.
            Assert.Equal(Sample(f), Ui(Function() Forms.Main.CurrentGPXFile))
        Next
        ' Loads that are not single loads raise no message, even for a missing file.
        Assert.Empty(Messages)
        ' A single load tells about a file it cannot read; a batch does not.
        Load("missing.GPX", singleLoad:=True)
        ' Assert.Single fails unless exactly one message was raised, and returns it for the prefix
        ' check.
        Assert.StartsWith("An error occured reading the GPX file:", Assert.Single(Messages))
        ' The progress bar is hidden again after the failed load.
        Assert.False(Ui(Function() Forms.Main.tsPb.Visible))
    End Sub
End Class
