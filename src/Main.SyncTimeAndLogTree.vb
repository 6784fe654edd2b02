' Coordinates this partial of the main form: the SyncTime setter pushes the current track-point
' index to each open view, and the log tree handlers drive checking, summaries and GPX loading.
' Selecting a GPX node loads the file through LoadGPX, shows its data and resets SyncTime to zero.
' Selecting a directory node lists its GPX files through ShowTimesOfDir, whose "Log directory:"
' text tells AfterSelect to redisplay an already loaded file. ClearAllViews empties the text
' panes, the track points and the view windows, and forgets CurrentGPXFile so the same file can be
' loaded again. The state shared across these methods includes _synctime, timeIsSet, settingnode,
' cmdline and CurrentGPXFile.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Text
Imports Ionic.Zip

Imports System.Runtime.InteropServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Default indexed property in which the argument names the window that changed the position,
    ''' so that window is not updated back. The getter just returns the stored index.
    ''' </summary>
    Default Public Property SyncTime(ByVal sender As Object) As Long
        Get
            Return _synctime

        End Get
        Set(ByVal value As Long)
            _synctime = value
            ' timeIsSet stays raised for the whole broadcast and is lowered at the end, even when
            ' the index is out of range and nothing is updated.
            timeIsSet = True
            ' Only indices inside the track-point array are broadcast. For example, with 500
            ' points a value of 500 is stored but no window is refreshed.
            If _synctime < MKGPX.trk.trkseg.trkpt.Length And _synctime >= 0 Then
                ' sender is late bound, so the caller must expose a Name property (and an Index
                ' property when it is a GraphView).
                If sender.Name <> "OSD" And OSD.Visible = True And OSD.WindowState <> FormWindowState.Minimized Then OSD.UpdateOSD(_synctime, False, 0)
                ' The grid is skipped when the change came from the grid itself or from Main, and
                ' while the grid is suspended.
                If sender.Name <> "GridView" And sender.Name <> "Main" And GridView.Visible = True And GridView.WindowState <> FormWindowState.Minimized And GridView.suspend = False Then
                    ' With multi-selection on, the row is added to the selection. Otherwise the
                    ' first selected row is deselected first so only the new row stays selected.
                    If GridView.multiSelected = True Then
                        GridView.gView.Rows(_synctime).Selected = True
                    Else
                        If GridView.gView.SelectedRows.Count > 0 Then GridView.gView.Rows(GridView.gView.SelectedRows(0).Index).Selected = False
                        GridView.gView.Rows(_synctime).Selected = True
                    End If
                    GridView.gView.FirstDisplayedScrollingRowIndex = _synctime
                End If
                ' When the sender is not a graph, visible and non-minimized graphs are synced.
                ' When it is a graph, every other graph index is synced regardless of its
                ' visibility.
                For i As Integer = 0 To _graphView.Length - 1
                    If sender.Name <> "GraphView" And _graphView(i).Visible = True And _graphView(i).WindowState <> FormWindowState.Minimized Then _graphView(i).SyncTime()
                    If sender.Name = "GraphView" AndAlso sender.Index <> i Then _graphView(i).SyncTime()
                Next
                If Map.Visible = True And Map.WindowState <> FormWindowState.Minimized Then Map.UpdatePos()
                If GraphViewFlags.Visible = True And GraphViewFlags.WindowState <> FormWindowState.Minimized Then GraphViewFlags.SyncTime()

                Player.UpdatePlayer()
                If SticksPotis.Visible = True And SticksPotis.WindowState <> FormWindowState.Minimized Then SticksPotis.UpdatePS()
            End If
            timeIsSet = False

        End Set
    End Property

    ''' <summary>
    ''' Both Move and Resize store the geometry only while the form is visible and not minimized, so
    ''' the minimized size and position never overwrite the saved values.
    ''' </summary>
    Private Sub Main_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move, Me.Resize
        If Me.Visible = True And Me.WindowState <> FormWindowState.Minimized Then
            MKToolPos = Me.Location
            MKToolSiz = Me.Size
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub


    Private Sub TVLog_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVLog.AfterCheck
        ' CheckSubNodes changes Checked on other nodes, which raises AfterCheck again. settingnode
        ' blocks those nested calls until the whole update is done.
        If settingnode = False Then
            settingnode = True


            ' Root node 1 acts as a master switch: its state is copied to every root from index 2
            ' on. Root 0 is left alone.
            If e.Node.Level = 0 And e.Node.Index = 1 Then
                For i As Integer = 2 To TVLog.Nodes.Count - 1
                    CheckSubNodes(TVLog.Nodes.Item(i), TVLog.Nodes.Item(1).Checked)
                Next

            ElseIf e.Node.Nodes.Count > 0 Then
                For i As Integer = 0 To e.Node.Nodes.Count - 1
                    CheckSubNodes(e.Node.Nodes(i), e.Node.Checked)
                Next
            End If

            ' Any change in checks makes the shown summary stale, so the text is cleared and the
            ' calculate button is offered again.
            If btnCalcSumm.Visible = False Then
                txtStats.Clear()
                btnCalcSumm.Visible = True
            End If


            ' Only nodes at depth 3 (the file level) are counted. For example, two checked files
            ' give the tab title "Multi Flight Summary (2 log files)".
            Dim c As Integer = 0

            For i As Integer = 0 To TVLog.Nodes.Count - 1
                For j As Integer = 0 To TVLog.Nodes(i).Nodes.Count - 1
                    For d As Integer = 0 To TVLog.Nodes(i).Nodes(j).Nodes.Count - 1
                        For m As Integer = 0 To TVLog.Nodes(i).Nodes(j).Nodes(d).Nodes.Count - 1
                            If TVLog.Nodes(i).Nodes(j).Nodes(d).Nodes(m).Checked = True Then c += 1
                        Next
                    Next
                Next
            Next


            If c > 0 Then
                TabControl1.TabPages(0).Text = "Multi Flight Summary (" & c & " log files)"
                btnCalcSumm.Text = "Calculate summary" & vbCrLf & "(" & c & " log files)"
            Else
                TabControl1.TabPages(0).Text = "Flight Summary"
                btnCalcSumm.Text = "Calculate summary"
            End If

            settingnode = False
        End If
    End Sub

    Private Sub TVLog_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVLog.AfterSelect

        ' DoEvents lets pending UI messages run before a load that may take a while.
        Application.DoEvents()
        If SummaryModeToolStripMenuItem.Checked = False Then

            With TVLog
                ' A hidden form or a tree being rebuilt ignores selection changes.
                If Me.Visible = False Or isUpdatingTV = True Then Exit Sub
                Select Case .SelectedNode.Level
                    Case 0 'years or missing parent node
                        ' Root 1 passes an empty filter and roots above 1 pass their own text,
                        ' while root 0 shows nothing.
                        If .SelectedNode.Index = 1 Then
                            ShowTimesOfMonths("")
                        ElseIf .SelectedNode.Index > 1 Then
                            ShowTimesOfMonths(.SelectedNode.Text)
                        End If

                    Case 1 'months
                        ' The month text is padded to two digits and appended to the node's Tag.
                        ' For example, Text "3" becomes Tag & "03".
                        ShowTimesOfMonths(.SelectedNode.Tag & String.Format("{0:00}", CInt(.SelectedNode.Text)))
                    Case 2 'Directories
                        ShowTimesOfDir(.SelectedNode.Name)
                        SplitContainer1.Cursor = Cursors.VSplit
                        TVLog.Cursor = Cursors.Hand
                    Case 3 'GPX Files
                        LogDirsParsing = False
                        'Check if noGPX
                        If .SelectedNode.Name = "NOGPX" Then Exit Sub
                        'Check if current gpx is loaded
                        If .SelectedNode.Name = CurrentGPXFile And cmdline = "" Then
                            If txtStats.Text.StartsWith("Log ") = True Then
                                ShowGPXData()
                            Else
                                Exit Sub
                            End If
                            Exit Sub

                        End If

                        ' The tree is disabled so no second selection starts during the load, and
                        ' any running player or virtual OSD playback is stopped first.
                        TVLog.Enabled = False
                        Player.Text = "Player"
                        If Player.TimerPlayer.Enabled = True Then Player.btnStop_Click()
                        TVLog.Cursor = Cursors.WaitCursor
                        SplitContainer1.Cursor = Cursors.WaitCursor
                        If VirtualOSD.tsbPlay.Text = "Pause" Then VirtualOSD.tsbStop_Click(Me, Nothing)
                        cmdline = ""
                        isLoading = True
                        LoadGPX(.SelectedNode.Name, False, True, 0, 0, False)
                        isLoading = False
                        ShowGPXData()
                        ' The index is reset only when points were loaded. Passing Me (named Main)
                        ' also skips the grid inside SyncTime.
                        If Not MKGPX.trk.trkseg.trkpt Is Nothing Then
                            SyncTime(Me) = 0
                            UpdateViews()
                        End If
                        TVLog.Enabled = True
                        SplitContainer1.Cursor = Cursors.VSplit
                        TVLog.Cursor = Cursors.Hand
                        TVLog.Focus()
                End Select
            End With
        End If
    End Sub

    ''' <summary>
    ''' clearStatus set to False leaves the status label untouched. Clearing CurrentGPXFile makes
    ''' the next selection of the same node reload it.
    ''' </summary>
    Public Sub ClearAllViews(Optional ByVal clearStatus As Boolean = True)
        txtStats.Clear()
        txtExtInfo.Clear()
        cmdline = ""
        CurrentGPXFile = ""
        tsbGoogleEarth.Enabled = False

        If clearStatus Then
            tslblStatus.ForeColor = SystemColors.ControlText
            ' Starts the timer meant to reset the status text later.
            TimerResetStatusText.Enabled = True
        End If

        GridView.gView.Rows.Clear()
        GridView.tsbExportCSV.Enabled = False

        For i As Integer = 0 To _graphView.Length - 1
            ' Only graph windows that are visible and not minimized are cleared.
            If _graphView(i).Visible = True And _graphView(i).WindowState <> FormWindowState.Minimized Then _graphView(i).Clear()
        Next
        If Player.TimerPlayer.Enabled = True Then Player.btnStop_Click()
        SticksPotis.ClearPS()
        Player.Text = "Player"
        ' AfterSelect tests this array for Nothing before syncing, so a failed load after a clear
        ' leaves the views at rest.
        MKGPX.trk.trkseg.trkpt = Nothing

        Map.pbCourse.BackgroundImage = Nothing
        Map.pbCourse.Image = Nothing
        ' VB upper bound 0 means a one-element waypoint array, not an empty one.
        Map._Waypoints = New Map.Waypoints(0) {}
        OSD.pbOSD.Image = Nothing
        Map.pbCopterPos.Visible = False
        Map.lastavglon = -1
        Map.lastavglat = -1
        GraphViewFlags.Clear()
    End Sub

    ''' <summary>
    ''' Without a manual load, path is a subfolder of FBDlog.SelectedPath and its GPX folder is
    ''' read. After a manual load, path is used as given.
    ''' </summary>
    Private Sub ShowTimesOfDir(ByVal path As String)

        Dim di As DirectoryInfo
        If HasLoadedManual = False Then
            di = New DirectoryInfo(FBDlog.SelectedPath & "\" & path & "\GPX")
            txtStats.Text = "Log directory: " & vbCrLf & FBDlog.SelectedPath & "\" & path & "\GPX\" & vbCrLf & vbCrLf
            If tsmOutputcsv.Checked = False Then _
                txtStats.Text &= "Files:" & vbCrLf
        Else
            di = New DirectoryInfo(path)
            txtStats.Text = "Log directory: " & vbCrLf & path & vbCrLf & vbCrLf
            If tsmOutputcsv.Checked = False Then _
                txtStats.Text &= "Files:" & vbCrLf
        End If

        ' Files are listed in file-name order.
        Dim Fiar As FileInfo() = di.GetFiles("*.GPX").OrderBy(Function(f) f.Name).ToArray
        Dim CSVhasHeader As Boolean = False
        Dim altunit As String

        ' UNIT 2 means feet and 0 or 1 mean metres. The unit text is used only in the CSV header.
        Select Case UNIT
            Case 0, 1 : altunit = "(m)"
            Case 2 : altunit = "(ft)"
        End Select

        Dim l_total As Long = 0
        Dim f_total As Long = 0

        For Each fiar1 In Fiar
            Dim filesize As String
            ' The limits are strict, so 1024 bytes shows "1024 Bytes", 2048 shows "2 KB" and
            ' 1,572,864 shows "1.5 MB".
            If fiar1.Length > (1024 * 1024) Then
                filesize = Math.Round((fiar1.Length / 1024) / 1024, 2) & " MB"
            ElseIf fiar1.Length > (1024) Then
                filesize = Math.Round(fiar1.Length / 1024, 2) & " KB"
            Else
                filesize = fiar1.Length & " Bytes"
            End If
            Dim takeofflon As String = "N/A"
            Dim takeofflat As String = "N/A"
            Dim takeoffalt As String = "N/A"
            Dim gpxstarttime As DateTime = Nothing
            Dim gpxendtime As DateTime = Nothing
            Dim temp As String


            ' Any read or parse error is swallowed. The file is still listed with whatever values
            ' were found, but it is not added to f_total.
            Try
                Dim fs As New FileStream(fiar1.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim fr As New StreamReader(fs, System.Text.Encoding.UTF8)
                Dim line As String = ""


                If tsmCalculateFlightTimes.Checked = True Then
                    line = fr.ReadToEnd
                    ' The text is split on CR and LF characters. Tags are matched with StartsWith
                    ' and no trimming, so an indented "<time>" line is not recognised.
                    Dim strContents As String() = line.Split(Environment.NewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim i As Long = 0
                    ' Only the first 121 non-empty lines (or fewer in a shorter file) are scanned.
                    ' The scan stops at the first <ele_raw>, so lat/lon come from the last <trkpt>
                    ' line before it.
                    For i = 0 To Math.Min(120, strContents.Length - 1)
                        If strContents(i).StartsWith("<trkpt") Then
                            'Lat
                            takeofflat = gStrHeaderOfLine("lat=", " lon=", strContents(i))
                            takeofflon = gStrHeaderOfLine("lon=", ">", strContents(i))
                        End If
                        If strContents(i).StartsWith("<time>") Then
                            ' The string is converted to DateTime through an implicit late-bound
                            ' conversion, so parsing follows the current culture.
                            gpxstarttime = strContents(i).Replace("<time>", "").Replace("</time>", "")
                        End If
                        If strContents(i).StartsWith("<ele_raw>") Then
                            ' Stripping the tag name, slashes and angle brackets leaves only the
                            ' numeric value.
                            temp = strContents(i).Replace("ele_raw", "").Replace("<", "").Replace("/", "").Replace(">", "")
                            takeoffalt = ToDouble(temp)
                            If UNIT = 2 Then
                                ' Converts metres to feet, rounded to three decimals.
                                takeoffalt = Math.Round(CDbl(takeoffalt) * 3.28083, 3)
                            End If
                            Exit For
                        End If
                    Next
                    For j As Integer = strContents.Length - 1 To 1 Step -1
                        If strContents(j).StartsWith("<time>") Then
                            gpxendtime = strContents(j).Replace("<time>", "").Replace("</time>", "")
                            Exit For
                        End If
                    Next
                Else

                    ' Up to 101 reads look for the first <time> line. After end of stream, line
                    ' keeps its last value.
                    For i = 0 To 100
                        If Not fr.EndOfStream Then line = fr.ReadLine
                        If line.StartsWith("<time>") Then
                            gpxstarttime = line.Replace("<time>", "").Replace("</time>", "")
                            Exit For
                        End If
                    Next
                End If

                f_total += 1
                fr.Close()
                fs.Close()
            Catch ex As Exception

            End Try
            ' Without flight-time calculation gpxendtime stays unset, so this value is only
            ' displayed when that option is on. A file without a start time adds nothing.
            Dim logtime As Long = If(gpxstarttime = Nothing, 0, DateDiff(DateInterval.Second, gpxstarttime, gpxendtime))
            ' l_total sums every file's seconds and is used only in the flight-time total.
            l_total += logtime
            If tsmCalculateFlightTimes.Checked = True Then
                If gpxstarttime = Nothing Then
                    txtStats.Text &= fiar1.Name & " - No GPS Time found!  / " & filesize & vbCrLf
                Else
                    If tsmOutputcsv.Checked = False Then
                        txtStats.Text &= fiar1.Name & " - " & gpxstarttime & " (" & logtime & " secs, " & TimeSpan.FromSeconds(logtime).ToString & ") " & filesize & vbCrLf
                    Else
                        ' - Output CSV
                        ' Filename, startdate, takeoff-time, landing-time, flight-time (logtime), takeofflon, takeofflat, takeoffalt, filesize
                        If CSVhasHeader = False Then
                            ' The header is written once, just before the first file that has a
                            ' start time.
                            txtStats.Text &= "Filename;Date;Takeoff time;Landing time;Flight time;Takeoff Lon;Takeoff Lat;Takeoff Alt" & altunit & ";File size" & vbCrLf
                            CSVhasHeader = True
                        End If
                        ' The CSV size column holds the raw byte count, not the formatted size.
                        txtStats.Text &= fiar1.Name & ";" & gpxstarttime.ToShortDateString & ";" & gpxstarttime.ToLongTimeString & ";" & gpxendtime.ToLongTimeString & ";" & TimeSpan.FromSeconds(logtime).ToString & ";" & takeofflon & ";" & takeofflat & ";" & takeoffalt & ";" & fiar1.Length & vbCrLf
                    End If
                End If

            Else
                If gpxstarttime = Nothing Then
                    txtStats.Text &= fiar1.Name & " - No GPS Time found!  / " & filesize & vbCrLf
                Else
                    txtStats.Text &= fiar1.Name & " - " & gpxstarttime & " / " & filesize & vbCrLf
                End If
            End If

        Next
        If tsmCalculateFlightTimes.Checked = True Then
            ' Minutes are truncated and followed by the seconds component, not a decimal fraction.
            ' For example, 3725 secs shows "62.5 min" and 01:02:05.
            txtStats.Text &= vbCrLf & "Total Flight Time: " & l_total & " secs / " & Math.Truncate(TimeSpan.FromSeconds(l_total).TotalMinutes) & "." & TimeSpan.FromSeconds(l_total).Seconds & " min / " & TimeSpan.FromSeconds(l_total).ToString & " (" & f_total & " files)"
        End If
        txtStats.Text &= vbCrLf & vbCrLf & "(Time values are converted from UTC to local time and representing the time when a logfile has been started)"
        ' Moving the caret to the end and scrolling there keeps the total visible.
        txtStats.SelectionStart = txtStats.Text.Length
        txtStats.ScrollToCaret()
    End Sub


End Class
