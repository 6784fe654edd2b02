''' <summary>
''' Helpers of the log folder tests: a log folder of yyyyMMdd[_x]/GPX/*.GPX made here with logs of
''' known start and end, and the program's folder dialog answered as a user picks a folder.
''' </summary>
Module LogFolderHelpers
    Public ReadOnly Root As String = Path.Combine(AppHost.Dir, "logtree")

    ''' <summary>A log of one point a second from start (UTC) to seconds later; without times for -1.</summary>
    Public Function Log(start As Date, seconds As Integer) As String
        Dim text As New System.Text.StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf & "<gpx creator=""NC"" version=""1.1"">" & vbCrLf & "<trk>" & vbCrLf & "<trkseg>" & vbCrLf)
        For i As Integer = 0 To Math.Max(seconds, 30)
            text.Append("<trkpt lat=""+48.10" & i.ToString("00000") & """ lon=""+11.50" & i.ToString("00000") & """>" & vbCrLf & "<ele>500.0</ele>" & vbCrLf)
            If seconds >= 0 AndAlso i <= seconds Then text.Append("<time>" & start.AddSeconds(i).ToString("yyyy-MM-ddTHH:mm:ss") & "Z</time>" & vbCrLf)
            text.Append("<sat>9</sat>" & vbCrLf & "<extensions>" & vbCrLf & If(i = 0, "<ele_raw>512</ele_raw>" & vbCrLf, "") & "<Voltage>16.2</Voltage>" & vbCrLf & "</extensions>" & vbCrLf & "</trkpt>" & vbCrLf)
        Next
        Return text.Append("</trkseg>" & vbCrLf & "</trk>" & vbCrLf & "</gpx>" & vbCrLf).ToString
    End Function

    ''' <summary>
    ''' 2022/1/1 one log of 30 s; 2023/4/15 logs of 125 s and one without time; 2023/4/15_2 one of
    ''' 60 s; 2023/5/2 an empty GPX folder; 2023/5/20 no GPX folder; folders that are no dates.
    ''' </summary>
    Public Function MakeLogFolder() As String
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Dim add = Sub(dir As String, name As String, text As String)
                      Directory.CreateDirectory(Path.Combine(Root, dir, "GPX"))
                      If name <> "" Then File.WriteAllText(Path.Combine(Root, dir, "GPX", name), text)
                  End Sub
        add("20220101", "GPS_0004.GPX", Log(New Date(2022, 1, 1, 9, 0, 0), 30))
        add("20230415", "GPS_0001.GPX", Log(New Date(2023, 4, 15, 10, 0, 0), 125))
        add("20230415", "GPS_0002.GPX", Log(New Date(2023, 4, 15, 11, 0, 0), -1))
        add("20230415_2", "GPS_0003.GPX", Log(New Date(2023, 4, 15, 12, 0, 0), 60))
        add("20230502", "", "")
        Directory.CreateDirectory(Path.Combine(Root, "20230520"))
        add("notadate", "GPS_0005.GPX", Log(New Date(2023, 4, 15, 10, 0, 0), 5))
        add("20231340", "GPS_0006.GPX", Log(New Date(2023, 4, 15, 10, 0, 0), 5))
        Return "LogsDirectory=" & Root & vbCrLf
    End Function

    ''' <summary>
    ''' Runs click and answers each time the dialog it opens is shown, on the program's thread,
    ''' as a user does: answer gets the dialog's form and returns False once it is done.
    ''' </summary>
    Public Sub WhenShown(dialog As CommonDialog, click As Action, answer As Func(Of Form, Boolean))
        Dim more As Boolean = True
        Dim poll As New Threading.Timer(Sub(s)
                                            Try
                                                AppHost.Main.BeginInvoke(New Action(Sub()
                                                                                        Dim f As Form = Call_(dialog, "form")
                                                                                        If more AndAlso f.Visible Then more = answer(f)
                                                                                    End Sub))
                                            Catch ex As Exception
                                            End Try
                                        End Sub, Nothing, 200, 200)
        Ui(click)
        poll.Dispose()
    End Sub

    ''' <summary>
    ''' Runs a menu handler that opens the folder dialog and answers each dialog it opens with the
    ''' next folder, as a user picks it and clicks OK; once folders run out, with Cancel.
    ''' </summary>
    Public Sub PickFolders(click As Action, ParamArray folders As String())
        Dim left As New Queue(Of String)(folders)
        WhenShown(Ui(Function() Forms.Main.FBDlog), click, Function(f)
                                                If left.Count = 0 Then f.DialogResult = DialogResult.Cancel : Return False
                                                Forms.Main.FBDlog.SelectedPath = left.Dequeue()
                                                f.DialogResult = DialogResult.OK
                                                Return True
                                            End Function)
    End Sub

    ''' <summary>The node texts of a node list, joined by ",".</summary>
    Public Function Texts(nodes As TreeNodeCollection) As String
        Return String.Join(",", nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Function
End Module

''' <summary>Log directory: Set local log directory, Reload and the reload icon build the tree.</summary>
Public Class LogFolderTreeTests
    Public Sub New()
        AppHost.Start("LogsDirectory=" & vbCrLf)
    End Sub

    <Fact>
    Public Sub SetLocalLogDirectoryBuildsTheTreeOfYearsMonthsDaysAndFiles()
        MakeLogFolder()
        Dim plain As String = Path.Combine(Root, "notadate")
        Messages.Clear()
        PickFolders(Sub() Forms.Main.SetLocalLogDirectroyToolStripMenuItem.PerformClick(), plain, Root)
        Assert.Equal({"This directory does not contain any Date folders with GPX folders inside" & vbCrLf & vbCrLf & "Note: this is only for the log-directory from the SD card! (Does not work with log-directory from MikroKopter Tool!)"}, Messages)
        Ui(Sub()
               Dim tv As TreeView = Forms.Main.TVLog
               Assert.Equal("Reload/Select...,All,2022,2023", Texts(tv.Nodes))
               Assert.Equal("4,5", Texts(tv.Nodes(3).Nodes))
               Dim april As TreeNode = tv.Nodes(3).Nodes(0)
               Assert.Equal({"20230415", "20230415_2"}, april.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
               Assert.Equal(New Date(2023, 4, 15).ToShortDateString & " (2)", april.Nodes(1).Text)
               Assert.Equal("_0001,_0002", Texts(april.Nodes(0).Nodes))
               Assert.Equal(Path.Combine(Root, "20230415", "GPX", "GPS_0001.GPX"), april.Nodes(0).Nodes(0).Name.Replace("\", "/"))
               Assert.Equal("No GPX files found!", Texts(tv.Nodes(3).Nodes(1).Nodes(0).Nodes))
               Assert.Equal("4 dirs / 5 logs", Forms.Main.lblLogsStat.Text)
               Assert.True(Forms.Main.pbReload.Visible)
               Assert.EndsWith(") " & Root, Forms.Main.tsddbConfig.Text)
               ' A click on the counter selects the last log listed: here the empty folder's entry.
               Call_(Forms.Main.lblLogsStat, "OnClick", EventArgs.Empty)
               Assert.Same(tv.Nodes(3).Nodes(1).Nodes(0).Nodes(0), tv.SelectedNode)
           End Sub)
    End Sub

    <Fact>
    Public Sub ReloadAndTheReloadIconReadTheFolderAgain()
        MakeLogFolder()
        Ui(Sub() Forms.Main.FBDlog.SelectedPath = Root)
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(Root, "20240601", "GPX")).FullName, "GPS_0009.GPX"), Log(New Date(2024, 6, 1), 10))
        Ui(Sub() Forms.Main.ReloadDirectoryToolStripMenuItem.PerformClick())
        Assert.Equal("5 dirs / 6 logs", Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Equal("Reload/Select...,All,2022,2023,2024", Ui(Function() Texts(Forms.Main.TVLog.Nodes)))

        Directory.Delete(Path.Combine(Root, "20240601"), True)
        Ui(Sub() Call_(Forms.Main.pbReload, "OnClick", EventArgs.Empty))
        Assert.Equal("4 dirs / 5 logs", Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Equal("Reload/Select...,All,2022,2023", Ui(Function() Texts(Forms.Main.TVLog.Nodes)))

        ' A folder that is gone: the program asks to retry (answered Cancel) and empties the tree.
        Messages.Clear()
        Ui(Sub()
               Forms.Main.FBDlog.SelectedPath = Path.Combine(Root, "gone")
               Forms.Main.ReloadDirectoryToolStripMenuItem.PerformClick()
           End Sub)
        Assert.Equal({"Can not access or find directory:" & vbCrLf & Path.Combine(Root, "gone")}, Messages)
        Assert.Equal("Reload/Select...", Ui(Function() Texts(Forms.Main.TVLog.Nodes)))
    End Sub

    <Fact>
    Public Sub OnlyFoldersNamedByADateAreLogFolders()
        Dim isDateDir = Function(name As String) CBool(Ui(Function() Call_(Forms.Main, "IsDateDir", Path.Combine(Root, name))))
        Assert.True(isDateDir("20230415"))
        Assert.True(isDateDir("20230415_2"))
        Assert.True(isDateDir("20240229_x"))
        Assert.False(isDateDir("20230229"))
        Assert.False(isDateDir("20231340"))
        Assert.False(isDateDir("notadate"))
        Assert.False(isDateDir("2023041"))
        Assert.False(isDateDir("202304150"))
        Assert.False(isDateDir("2023_4"))
    End Sub
End Class

''' <summary>Selecting a day, a month, a year and All in the tree: file lists and flight-time totals.</summary>
Public Class LogFolderOverviewTests
    Public Sub New()
        AppHost.Start(MakeLogFolder())
    End Sub

    ''' <summary>Selects a tree node as a user clicks it, from Reload/Select so it is a new selection.</summary>
    Private Function Show(find As Func(Of TreeNodeCollection, TreeNode), Optional flightTimes As Boolean = True, Optional csv As Boolean = False) As String
        Return Ui(Function()
                      Forms.Main.tsmCalculateFlightTimes.Checked = flightTimes
                      Forms.Main.tsmOutputcsv.Checked = csv
                      Forms.Main.TVLog.SelectedNode = Forms.Main.TVLog.Nodes(0)
                      Forms.Main.TVLog.SelectedNode = find(Forms.Main.TVLog.Nodes)
                      Return Forms.Main.txtStats.Text.Replace(vbCr, "")
                  End Function)
    End Function

    <Fact>
    Public Sub SelectingADayListsItsFilesWithStartTimesAndFlightTimes()
        Dim day = Function(n As TreeNodeCollection) n(3).Nodes(0).Nodes(0)
        Dim start As String = CStr(New Date(2023, 4, 15, 10, 0, 0, DateTimeKind.Utc).ToLocalTime)
        Dim head As String = "Log directory: " & vbLf & Root & "\20230415\GPX\" & vbLf & vbLf
        Dim size As Long = New FileInfo(Path.Combine(Root, "20230415", "GPX", "GPS_0001.GPX")).Length
        Dim kb = Function(name As String) Math.Round(New FileInfo(Path.Combine(Root, "20230415", "GPX", name)).Length / 1024, 2) & " KB"

        Assert.Equal(head & "Files:" & vbLf & "GPS_0001.GPX - " & start & " / " & kb("GPS_0001.GPX") & vbLf & "GPS_0002.GPX - No GPS Time found!  / " & kb("GPS_0002.GPX") & vbLf & vbLf & vbLf &
                     "(Time values are converted from UTC to local time and representing the time when a logfile has been started)", Show(day, False))

        Ui(Sub() Forms.Main.tsmCalculateFlightTimes.PerformClick())
        Dim stats As String = Ui(Function() Forms.Main.txtStats.Text.Replace(vbCr, ""))
        Assert.Contains("GPS_0001.GPX - " & start & " (125 secs, 00:02:05) " & kb("GPS_0001.GPX") & vbLf & "GPS_0002.GPX - No GPS Time found!", stats)
        Assert.Contains(vbLf & "Total Flight Time: 125 secs / 2.5 min / 00:02:05 (2 files)" & vbLf, stats)

        Dim takeoff As Date = CDate(start)
        Assert.Contains(head & "Filename;Date;Takeoff time;Landing time;Flight time;Takeoff Lon;Takeoff Lat;Takeoff Alt(m);File size" & vbLf &
                        "GPS_0001.GPX;" & takeoff.ToShortDateString & ";" & takeoff.ToLongTimeString & ";" & takeoff.AddSeconds(125).ToLongTimeString & ";00:02:05;+11.5000000;+48.1000000;512;" & size & vbLf &
                        "GPS_0002.GPX - No GPS Time found!", Show(day, True, True))
    End Sub

    <Fact>
    Public Sub SelectingAMonthAYearOrAllSumsTheFlightTimesOfTheirFolders()
        Dim april As String = Show(Function(n) n(3).Nodes(0))
        Assert.StartsWith("Log directories: " & vbLf & Root & "\202304*" & vbLf & vbLf & "GPS_0001.GPX - ", april)
        Assert.Contains("Warning: ../20230415/GPX/GPS_0002.GPX - No GPS Time found!", april)
        Assert.Contains("GPS_0003.GPX - ", april)
        Assert.Contains("Total Flight Time: 185 secs / 3.5 min / 00:03:05 (3 files)" & vbLf & "1 problem found!", april)

        Dim year As String = Show(Function(n) n(3))
        Assert.Contains("Warning: ../20230502\GPX has no logs!", year)
        Assert.Contains("Warning: ../20230520 has no GPX folder!", year)
        Assert.Contains("Total Flight Time: 190 secs / 3.10 min / 00:03:10 (4 files)" & vbLf & "3 problems found!", year)

        Dim all As String = Show(Function(n) n(1), True, True)
        Assert.StartsWith("Log directories: " & vbLf & Root & "\*" & vbLf & vbLf & "Filename;Date;Takeoff time;Landing time;Flight time;Takeoff Lon;Takeoff Lat;Takeoff Alt(m);File size" & vbLf & "GPS_0004.GPX;", all)
        Assert.Contains("Total Flight Time: 225 secs / 3.45 min / 00:03:45 (6 files)", all)

        ' Imperial units give the take-off altitude in feet.
        Ui(Sub() Forms.Main.INCHToolStripMenuItem.PerformClick())
        Dim feet As String = Show(Function(n) n(3).Nodes(0).Nodes(1), True, True)
        Ui(Sub() Forms.Main.METRICToolStripMenuItem.PerformClick())
        Assert.Contains(";Takeoff Alt(ft);File size" & vbLf & "GPS_0003.GPX;", feet)
        Assert.Contains(";00:01:00;+11.5000000;+48.1000000;1679.785;", feet)

        ' Without Calculate flight times a month, year or All shows nothing new.
        Assert.Equal(feet, Show(Function(n) n(3).Nodes(1), False))
    End Sub

    <Fact>
    Public Sub ShortLogsAndLogsWithTheHeightBeforeTheTimeGetNoForeignFlightTime()
        ' A log of four lines, and one whose first point has its height before its time.
        Dim dir As String = Path.Combine(Root, "20230502", "GPX")
        File.WriteAllText(Path.Combine(dir, "GPS_0007.GPX"), "<gpx creator=""NC"">" & vbLf & "<time>2023-05-02T10:00:00Z</time>" & vbLf & "<time>2023-05-02T10:00:20Z</time>" & vbLf & "</gpx>" & vbLf)
        File.WriteAllText(Path.Combine(dir, "GPS_0008.GPX"), Log(New Date(2023, 5, 2, 11, 0, 0), 40).Replace("<ele>500.0</ele>", "<ele_raw>500</ele_raw>"))
        Dim stats As String = Show(Function(n) n(3).Nodes(1).Nodes(0))
        Assert.Contains("GPS_0007.GPX - " & CStr(New Date(2023, 5, 2, 10, 0, 20, DateTimeKind.Utc).ToLocalTime) & " (0 secs, 00:00:00) ", stats)
        Assert.Contains("GPS_0008.GPX - No GPS Time found!", stats)
        Assert.Contains("Total Flight Time: 0 secs / 0.0 min / 00:00:00 (2 files)", stats)
        Assert.Contains("Total Flight Time: 0 secs / 0.0 min / 00:00:00 (2 files)" & vbLf & "2 problems found!", Show(Function(n) n(3).Nodes(1)))
    End Sub
End Class
