Imports System.Threading

''' <summary>
''' Helpers of the parser tests: the sample logs, a log folder holding them, the tree node of a
''' file, and the program's open-file dialog answered as a user types the names and clicks Open.
''' </summary>
Module ParserHelpers
    Public Function Sample(name As String) As String
        Return Path.Combine(AppHost.Dir, "Data", name)
    End Function

    ''' <summary>logs/20140619/GPX with the sample logs, KML/flight.KML beside; returns its ini.</summary>
    Public Function LogFolderIni() As String
        Dim day As String = Path.Combine(AppHost.Dir, "logs", "20140619")
        If Directory.Exists(day) Then Directory.Delete(day, True)
        Directory.CreateDirectory(Path.Combine(day, "GPX"))
        Directory.CreateDirectory(Path.Combine(day, "KML"))
        For Each f In {"flight", "cutoff", "corrupt", "notgpx"}
            File.Copy(Sample(f & ".GPX"), Path.Combine(day, "GPX", f & ".GPX"))
        Next
        File.Copy(Sample("flight.KML"), Path.Combine(day, "KML", "flight.KML"))
        Return "LogsDirectory=" & Path.GetDirectoryName(day) & vbCrLf
    End Function

    ''' <summary>The tree node of a log file (call inside Ui).</summary>
    Public Function Node(file As String, Optional nodes As TreeNodeCollection = Nothing) As TreeNode
        For Each n As TreeNode In If(nodes, Forms.Main.TVLog.Nodes)
            If n.Name.EndsWith(file) Then Return n
            Dim found As TreeNode = Node(file, n.Nodes)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers the open-file dialog that the program shows next (call inside Ui, just before the
    ''' menu handler): types the names into its file name box and clicks Open.
    ''' </summary>
    Public Sub AnswerFileDialog(ParamArray files As String())
        Dim dlg As FileDialog = Forms.Main.OpenGPXFileDialog
        Dim form As Form = Call_(dlg, "form")
        If form Is Nothing OrElse Not form.Visible Then
            Thread.Sleep(20)
            Forms.Main.BeginInvoke(New Action(Sub() AnswerFileDialog(files)))
            Exit Sub
        End If
        CType(Call_(dlg, "fileNameComboBox"), ComboBox).Text = If(files.Length = 1, files(0), """" & String.Join(""" """, files) & """")
        Call_(dlg, "OnClickOpenSaveButton", dlg, EventArgs.Empty)
    End Sub

    ''' <summary>The Flight Summary text with its line ends as vbLf.</summary>
    Public Function Summary() As String
        Return Ui(Function() Forms.Main.txtStats.Text.Replace(vbCr, ""))
    End Function
End Module

''' <summary>Opening logs from the tree of a log folder, as a user selects them.</summary>
Public Class ParserTreeTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
    End Sub

    <Fact>
    Public Sub OpenFromTreeShowsSummaryExtraInfoAndEnablesGoogleEarth()
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("flight.GPX"))
        Dim stats As String = Summary()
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
        Dim until As Date = Now.AddSeconds(5)
        Do Until Ui(Function() Forms.Main.tslblStatus.Text).EndsWith("flight.GPX") OrElse Now > until
            Thread.Sleep(100)
        Loop
        Assert.EndsWith("flight.GPX", Ui(Function() Forms.Main.tslblStatus.Text))
    End Sub

    <Fact>
    Public Sub BadCutOffAndCorruptLogsAreReported()
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("notgpx.GPX"))
        Assert.StartsWith("GPX file is not supported, empty or too corrupt!" & vbLf & vbLf & "Date;Time;Voltage", Summary())
        Assert.StartsWith("(Bad GPX file) ", Ui(Function() Forms.Main.tslblStatus.Text))
        Assert.False(Ui(Function() Forms.Main.tsbGoogleEarth.Enabled))

        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("cutoff.GPX"))
        Assert.Contains("Errors / warnings:" & vbLf & "Corrupt GPX file end detected! (Loaded 11 tracks)", Summary())

        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("corrupt.GPX"))
        Dim stats As String = Summary()
        Assert.Contains("Corrupt data inbetween detected! (Loaded 7 tracks)" & vbLf & "Problem #1 found at GPS time: 2014-06-19T13:47:06.3Z" & vbLf & vbLf & "Problem #2 found at GPS time: 2014-06-19T13:47:09.3Z", stats)
        Assert.DoesNotContain("Corrupt GPX file end", stats)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub UnitsLosAndGroundSpeedOptionsReShowTheLog()
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("flight.GPX"))
        Ui(Sub() Forms.Main.RAWToolStripMenuItem.PerformClick())
        Assert.Contains("Altitude(Barom.): 0  355.3  499 (1=5cm)", Summary())
        Ui(Sub() Forms.Main.INCHToolStripMenuItem.PerformClick())
        Assert.Contains("Max speed       : 19.5 mph", Summary())
        Ui(Sub() Forms.Main.METRICToolStripMenuItem.PerformClick())
        Assert.Contains("Max distance/LOS: 89.9 m / 93.3 m", Summary())
        Ui(Sub() Forms.Main.UseGPSElevationForLOSToolStripMenuItem.PerformClick())
        Assert.Contains("Max distance/LOS: 89.9 m / 551.2 m", Summary())
        Ui(Sub() Forms.Main.UseGPSElevationForLOSToolStripMenuItem.PerformClick())

        Ui(Sub() Forms.Main.ShowGridViewToolStripMenuItem.PerformClick())
        Dim speed = Function() Ui(Function() Forms.GridView.gView.Rows(5).Cells(Forms.GridView.gView.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText.StartsWith("GroundSpeed")).Index).Value)
        Assert.Equal(29.376, speed(), 3)
        Ui(Sub() Forms.Main.UseAlternateGroundSpeedUnitToolStripMenuItem.PerformClick())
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
               AnswerFileDialog(Sample("flight.GPX"))
               Forms.Main.LoadGPXFileToolStripMenuItem.PerformClick()
           End Sub)
        Assert.Equal(Sample("flight.GPX"), Ui(Function() Forms.Main.CurrentGPXFile))
        Assert.Equal(40, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Length))
        Assert.Contains("Capacity: 1850 mAh", Summary())
        Assert.Contains("[License Data]", Ui(Function() Forms.Main.txtExtInfo.Text))
    End Sub

    <Fact>
    Public Sub LoadWithOptionsKeepsStartToEndEveryXthTrack()
        Ui(Sub()
               Forms.LoadOptions.nudStartTrack.Value = 3
               Forms.LoadOptions.nudEndTrack.Value = 20
               Forms.LoadOptions.nudEveryTrack.Value = 4
               AnswerFileDialog(Sample("flight.GPX"))
               Forms.Main.LoadGPXFileWithOptions()
           End Sub)
        ' Tracks 3, 7, 11, 15 and 19 of the file.
        Assert.Equal({7, 11, 15, 19, 23}, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Select(Function(p) CInt(p.ext.FlightTime)).ToArray))
        Assert.Contains("Duration   : 16 secs", Summary())
    End Sub

    <Fact>
    Public Sub LoadMultipleFilesAsOneLogSumsTheGoodOnes()
        Ui(Sub()
               AnswerFileDialog(Sample("flight.GPX"), Sample("notgpx.GPX"), Sample("cutoff.GPX"))
               Forms.Main.tsmLoadMultipleFilesAsOneLog.PerformClick()
           End Sub)
        Assert.Equal(52, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Length))
        Dim stats As String = Summary()
        Assert.StartsWith("Flight summary of 2 GPX logs", stats)
        Assert.Contains("Corrupt GPX file end detected! (Loaded 51 tracks)", stats)
        Assert.EndsWith("1 GPX files with loading errors", stats)
        Assert.StartsWith("GPX Creator: multicopter", Ui(Function() Forms.Main.txtExtInfo.Text))
        Assert.Empty(Messages)
    End Sub
End Class

''' <summary>Multi Flight Summary mode: tick logs in the tree, Calculate summary, Cancel.</summary>
Public Class ParserSummaryTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
        Ui(Sub() If Not Forms.Main.SummaryModeToolStripMenuItem.Checked Then Forms.Main.SummaryModeToolStripMenuItem.PerformClick())
    End Sub

    Private Sub Tick(ParamArray files As String())
        Ui(Sub()
               For Each f In {"flight.GPX", "corrupt.GPX", "cutoff.GPX", "notgpx.GPX"}
                   Node(f).Checked = files.Contains(f)
               Next
           End Sub)
    End Sub

    <Fact>
    Public Sub CalculateSummaryOfTickedLogs()
        Tick("corrupt.GPX", "cutoff.GPX")
        Ui(Sub() Forms.Main.btnCalcSumm.PerformClick())
        Dim stats As String = Summary()
        Assert.StartsWith("Flight summary of 2 GPX logs", stats)
        Assert.Contains("Capacity: " & 415 + 507 & " mAh", stats)
        ' Whichever of the two the tree lists last is reported.
        Assert.Matches("Corrupt (GPX file end|data inbetween) detected! \(Loaded (11|7) tracks\)", stats)
        Assert.Equal("Multi Flight Summary (2 log files)", Ui(Function() Forms.Main.TabControl1.TabPages(0).Text))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub CancelStopsTheSummary()
        Tick("flight.GPX", "corrupt.GPX", "cutoff.GPX")
        Ui(Sub()
               ' The second click lands while the run pumps messages, as a user's Cancel does.
               Forms.Main.BeginInvoke(New Action(Sub() Forms.Main.btnCalcSumm.PerformClick()))
               Forms.Main.btnCalcSumm.PerformClick()
           End Sub)
        Assert.Equal("", Summary())
        Assert.Equal("Calculate summary", Ui(Function() Forms.Main.btnCalcSumm.Text))
        Assert.True(Ui(Function() Forms.Main.btnCalcSumm.Visible AndAlso Forms.Main.btnCalcSumm.Enabled AndAlso Forms.Main.TVLog.Enabled))
        Assert.Empty(Messages)
    End Sub
End Class
