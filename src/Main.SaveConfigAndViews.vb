' Saves the application's settings and handles the main form's menu and toolbar actions for the
' log, map, player, OSD, grid and graph windows. SaveConfig collects each window's position, size
' and visibility, along with other options, and writes them as key=value lines. It writes to
' IxdaNia.save first and then renames that file into the chosen ini slot. The unit handlers set
' UNIT and then call UpdateGPXData, which redraws the visible views. Both GPX loaders stop
' playback, lock the log tree with wait cursors while loading, and unlock it afterwards.
Imports System.IO, System.Security, System.IO.Ports, System.Threading, System.Net
Imports System.Xml, System.Xml.XPath, System.Xml.Schema
Imports System.Drawing.Drawing2D, System.Drawing.Imaging

Partial Public Class Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes every setting to a temporary IxdaNia.save and renames it over the .ini only after
    ''' the whole write succeeds, so a failed write leaves the previous .ini untouched. Slot 0 is
    ''' IxdaNia.ini; any other slot gets a suffix.
    ''' </summary>
    Private Sub SaveConfig(ByVal Setting As Integer)
        ' Both handles are declared outside the Try so the Catch can close whichever of them was
        ' opened before the failure.
        Dim FileHandle As FileStream = Nothing
        Dim writer As StreamWriter = Nothing
        ' Addition binds tighter than &, so Setting + 1 is computed first; Setting = 2 gives "_3",
        ' i.e. IxdaNia_3.ini.
        Dim SaveSlot As String = "_" & Setting + 1
        If Setting = 0 Then SaveSlot = ""
        Try
            FileHandle = New FileStream(Application.StartupPath & "\IxdaNia.save", FileMode.Create, FileAccess.Write)
            writer = New StreamWriter(FileHandle)
            writer.WriteLine("LogsDirectory=" & FBDlog.SelectedPath)
            writer.Write("GridViewValues=")
            Dim cmds As String = ""
            ' With no selected item the key is written with an empty list.
            For i As Integer = 0 To GridViewValues.lwSel.Items.Count - 1
                cmds &= GridViewValues.lwSel.Items(i).Name & ","
            Next
            writer.WriteLine(cmds.TrimEnd(CChar(",")))
            writer.WriteLine("MKToolWindowX/Y/W/H=" & MKToolPos.X & "," & MKToolPos.Y & "," & MKToolSiz.Width & "," & MKToolSiz.Height)
            writer.WriteLine("MKToolWindowSplitDist=" & SplitContainer1.SplitterDistance)
            ' In VB, CInt(True) is -1 and CInt(False) is 0, so every "+1" flag in these lines
            ' stores 0 for visible or checked and 1 for hidden or unchecked.
            writer.WriteLine("MKGridWindowX/Y/W/H/VIS=" & MKGridPos.X & "," & MKGridPos.Y & "," & MKGridSiz.Width & "," & MKGridSiz.Height & "," & CInt(GridView.Visible) + 1)
            writer.WriteLine("MKOSDWindowX/Y/W/H/VIS=" & MKOSDPos.X & "," & MKOSDPos.Y & "," & MKOSDSiz.Width & "," & MKOSDSiz.Height & "," & CInt(VirtualOSD.Visible) + 1)
            writer.WriteLine("MKCourseWindowX/Y/W/H/VIS=" & MKCoursePos.X & "," & MKCoursePos.Y & "," & MKCourseSiz.Width & "," & MKCourseSiz.Height & "," & CInt(Map.Visible) + 1)
            Dim MapSettingsStr As String = ""
            ' The setting values are joined with commas here, but they are written only after the
            ' map file lines, under MKCourseSettings.
            Dim MapSets = Me.MapSettings
            For i As Integer = 0 To Me.MapSettings.Length - 1
                MapSettingsStr &= MapSets(i) & ","
            Next
            writer.WriteLine("MKCourseCustomMapFile=" & Map.OpenFileDialog2.FileName)
            ' One MKCourseRecentMapFile line is written for each recent map, so the key repeats
            ' once per entry.
            For i As Integer = 0 To Map.RecentMaps.Length - 1
                writer.WriteLine("MKCourseRecentMapFile=" & Map.RecentMaps(i))
            Next
            writer.WriteLine("MKCourseSettings=" & MapSettingsStr.Substring(0, MapSettingsStr.Length - 1))
            writer.WriteLine("MKPlayerWindowX/Y/VIS=" & MKPlayerPos.X & "," & MKPlayerPos.Y & "," & CInt(Player.Visible) + 1)
            ' Each graph window writes three lines: its geometry and flags, its comma-joined
            ' selected value names, and its FitX state.
            For i As Integer = 0 To _graphView.Length - 1
                writer.WriteLine("MKGraphWindow" & i + 1 & "X/Y/W/H/VIS/SMOOTH=" & MKGraphPos(i).X & "," & MKGraphPos(i).Y & "," & MKGraphSiz(i).Width & "," & MKGraphSiz(i).Height & "," & CInt(_graphView(i).Visible) + 1 & "," & CInt(_graphValues(i).cbSmoothing.Checked) + 1)
                writer.Write("MKGraphValues" & i + 1 & "=")
                cmds = ""
                ' When a graph's values window is Nothing, cmds is still empty, so an empty value
                ' list is written and the following line stays aligned.
                If _graphValues(i) IsNot Nothing Then
                    If _graphValues(i).lwSel.Items.Count > 0 Then
                        For j As Integer = 0 To _graphValues(i).lwSel.Items.Count - 1
                            cmds &= _graphValues(i).lwSel.Items(j).Name & ","
                        Next
                        ' Substring drops the trailing comma, so names "A" and "B" are written as
                        ' "A,B".
                        writer.WriteLine(cmds.Substring(0, cmds.Length - 1))
                    Else
                        writer.WriteLine()
                    End If
                Else
                    writer.WriteLine(cmds)
                End If
                writer.WriteLine("GraphViewFitX" & i + 1 & "=" & CInt(_graphView(i).tsbFitX.Checked) + 1)
            Next

            ' The graph names go on one comma-separated line with one field per index.
            cmds = ""
            writer.Write("MKGraphNames=")
            For i As Integer = 0 To _graphView.Length - 1
                If _graphView(i) IsNot Nothing Then
                    ' Commas inside a name are replaced by "§§" so they cannot split a field;
                    ' names "A,B" and "C" become "A§§B,C".
                    cmds &= _graphView(i).GVName.Replace(",", "§§") & ","
                Else
                    ' A missing view still adds an empty field, so each name keeps the position
                    ' that matches its graph index.
                    cmds &= ","
                End If
            Next
            writer.WriteLine(cmds.Substring(0, cmds.Length - 1))

            ' The status-flags window uses index 10 of MKGraphPos, MKGraphSiz and _graphValues,
            ' separate from the loop over _graphView.
            writer.WriteLine("MKGraphFlagsWindowX/Y/W/H/VIS=" & MKGraphPos(10).X & "," & MKGraphPos(10).Y & "," & MKGraphSiz(10).Width & "," & MKGraphSiz(10).Height & "," & CInt(GraphViewFlags.Visible) + 1)
            writer.Write("MKGraphFlagsValues=")
            cmds = ""
            If _graphValues(10) IsNot Nothing Then
                If _graphValues(10).lwSel.Items.Count > 0 Then
                    For j As Integer = 0 To _graphValues(10).lwSel.Items.Count - 1
                        ' Unlike the other graph lists, the flags list stores each item's Text
                        ' rather than its Name.
                        cmds &= _graphValues(10).lwSel.Items(j).Text & ","
                    Next
                    writer.WriteLine(cmds.Substring(0, cmds.Length - 1))
                Else
                    writer.WriteLine()
                End If
            Else
                writer.WriteLine(cmds)
            End If
            ' Mode is stored as its integer value, while TrackBars and VIS use the same 0-for-true
            ' encoding as the other flags.
            writer.WriteLine("SticksPotisX/Y/Mode/TrackBars/VIS=" & MKSticksPotisPos.X & "," & MKSticksPotisPos.Y & "," & CInt(SticksPotis.Mode) & "," & CInt(SticksPotis.ShowTrackBars) + 1 & "," & CInt(SticksPotis.Visible) + 1)
            writer.WriteLine("UNIT(0=RAW/1=METRIC/2=INCH)=" & CStr(UNIT))
            writer.WriteLine("BorderlesGraphs=" & CStr(BorderlessGraphViewsToolStripMenuItem.Checked))
            writer.WriteLine("AutoCopyLogs=" & CStr(AutoMoveNewLogsToolStripMenuItem.Checked))
            writer.WriteLine("ShowFlightTimeInLogDir=" & CStr(tsmCalculateFlightTimes.Checked))
            writer.WriteLine("UseGPSforLOS=" & CStr(UseGPSElevationForLOSToolStripMenuItem.Checked))
            writer.WriteLine("UseRawGPSforOSD=" & CStr(UseRAWGPSaltitudeForOSDToolStripMenuItem.Checked))
            writer.WriteLine("UseAlternateGroundSpeedUnit=" & CStr(UseAlternateGroundSpeedUnitToolStripMenuItem.Checked))
            ' The address and port are joined as "ip:port" in a single value.
            writer.WriteLine("MKFTPAddress=" & ImportFTP.txtIP.Text & ":" & ImportFTP.txtPort.Text)
            writer.WriteLine("MKFTPUser=" & ImportFTP.txtUserName.Text)
            writer.WriteLine("MKFTPPass=" & ImportFTP.txtPassword.Text)
            writer.WriteLine("Outputcsv=" & CStr(tsmOutputcsv.Checked))
            ' The writer and stream must be closed before the rename, so the .save file is
            ' complete and no longer held open.
            writer.Close()
            FileHandle.Close()
            ' Rename does not replace an existing file, so the old slot file is deleted first; for
            ' Setting 0 the target is IxdaNia.ini.
            If File.Exists(Application.StartupPath & "\IxdaNia" & SaveSlot & ".ini") Then Kill(Application.StartupPath & "\IxdaNia" & SaveSlot & ".ini")
            Rename(Application.StartupPath & "\IxdaNia.save", Application.StartupPath & "\IxdaNia" & SaveSlot & ".ini")
        Catch ex As Exception
            ' On any error, both handles are closed and the partial .save is deleted, which leaves
            ' the existing ini as it was.
            If writer IsNot Nothing Then writer.Close()
            If FileHandle IsNot Nothing Then FileHandle.Close()
            MsgBox("Error writing configuration:" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "MK GPXTool - Error")
            If File.Exists(Application.StartupPath & "\IxdaNia.save") Then Kill(Application.StartupPath & "\IxdaNia.save")
        End Try
    End Sub


    Private Sub lblLogsStat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLogsStat.Click
        ' An empty lastname means there is no node to jump to. Otherwise, the first node whose key
        ' matches lastname at any depth becomes the selection.
        If lastname <> "" Then
            TVLog.SelectedNode = TVLog.Nodes.Find(lastname, True)(0)
        End If
    End Sub

    Private Sub RAWToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAWToolStripMenuItem.Click
        ' The three unit handlers keep exactly one unit item checked and set UNIT to match the
        ' mapping written under the UNIT key: 0 raw, 1 metric, 2 imperial.
        Me.RAWToolStripMenuItem.Checked = True
        Me.METRICToolStripMenuItem.Checked = False
        Me.INCHToolStripMenuItem.Checked = False
        Me.UNIT = 0
        Me.tsddbUnits.Text = "Units(RAW)"
        ' Redraws every open view so it shows the newly selected unit.
        UpdateGPXData()
    End Sub

    Private Sub METRICToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles METRICToolStripMenuItem.Click
        Me.METRICToolStripMenuItem.Checked = True
        Me.RAWToolStripMenuItem.Checked = False
        Me.INCHToolStripMenuItem.Checked = False
        Me.UNIT = 1
        Me.tsddbUnits.Text = "Units(METRIC)"
        UpdateGPXData()
    End Sub

    Private Sub INCHToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles INCHToolStripMenuItem.Click
        Me.INCHToolStripMenuItem.Checked = True
        Me.RAWToolStripMenuItem.Checked = False
        Me.METRICToolStripMenuItem.Checked = False
        Me.UNIT = 2
        Me.tsddbUnits.Text = "Units(IMPERIAL)"
        UpdateGPXData()
    End Sub

    Private Sub UpdateGPXData()
        ' In summary mode with the calculate button hidden, the summary is recalculated instead,
        ' and no per-track redraw happens.
        If (SummaryModeToolStripMenuItem.Checked = True) And (btnCalcSumm.Visible = False) Then
            btnCalcSumm_Click(Me, Nothing)
            Exit Sub
        End If
        ' Nothing is redrawn until a track with points has been loaded.
        If MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            ShowGPXData()
            For i As Integer = 0 To _graphView.Length - 1
                ' Graphs that are hidden or minimized are skipped, so only the graphs on screen
                ' are recalculated.
                If _graphView(i).Visible = True And _graphView(i).WindowState <> FormWindowState.Minimized Then _graphView(i).UpdateGraph(True, True, True)
            Next
            If GridView.Visible Then
                ' The columns are cleared before UpdateGrid so the grid is rebuilt from scratch.
                GridView.gView.Columns.Clear()
                GridView.UpdateGrid()
            End If
            SyncTime(Me) = 0
        End If
    End Sub

    ' The two fonts of the open-graphs indicator, shared by all its menu items.
    Private ReadOnly OpenGraphFont As New Font("Tahoma", 8.25, FontStyle.Bold)
    Private ReadOnly ClosedGraphFont As New Font("Tahoma", 8.25, FontStyle.Regular)

    ''' <summary>
    ''' Menu item i in both menus stands for graph view i: bold marks a visible graph, regular marks
    ''' a closed one. Both menus need at least as many items as there are graph views.
    ''' </summary>
    Public Sub UpdateOpenGraphsIndicator()
        For i As Integer = 0 To _graphView.Length - 1
            If _graphView(i).Visible = True Then
                GraphViewsMst.Items(i).Font = OpenGraphFont
                OpenNewGraphViewToolStripMenuItem.DropDownItems(i).Font = OpenGraphFont
            Else
                GraphViewsMst.Items(i).Font = ClosedGraphFont
                OpenNewGraphViewToolStripMenuItem.DropDownItems(i).Font = ClosedGraphFont
            End If
        Next
    End Sub

    Private Sub tsbPlayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPlayer.Click
        Player.Visible = True
        ' Setting TopMost to True and then False brings the window to the front without leaving it
        ' pinned above other windows. The same pair recurs in the handlers below.
        Player.TopMost = True
        Player.TopMost = False
    End Sub

    Private Sub OpenPlayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenPlayerToolStripMenuItem.Click
        If Player.Visible Then
            Player.Visible = False
        Else
            Player.Visible = True
            Player.TopMost = True
            Player.TopMost = False
            ' The player is refreshed only when it opens; closing it just hides it.
            Player.UpdatePlayer()
        End If
    End Sub

    Private Sub tsbOpenCourse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbOpenCourse.Click
        Map.Visible = True
        Map.TopMost = True
        Map.TopMost = False
        Map.UpdateMap()
    End Sub

    Private Sub ExitWithoutSavingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitWithoutSavingToolStripMenuItem.Click
        ' The import button's caption shows whether an FTP sync is running, and quitting is
        ' refused while it is, with the import window brought forward.
        If ImportFTP.btnImport.Text = "Abort synchronization!" Then
            MsgBox("Can not quit - MK Tool FTP synchronization in progress!", MsgBoxStyle.Information, "MK GPXTool - Can not quit")
            ImportFTP.Visible = True
            ImportFTP.TopMost = True
            ImportFTP.TopMost = False
            Exit Sub
        End If
        ' The OSD and player timers are stopped so they do not fire while the forms are being torn
        ' down.
        VirtualOSD.Timer1.Enabled = False
        Player.TimerPlayer.Enabled = False
        ' Main_FormClosed would save the settings.
        RemoveHandler Me.FormClosed, AddressOf Main_FormClosed
        Me.Close()
    End Sub

    Private Sub ShowMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowMapToolStripMenuItem.Click
        If Map.Visible Then
            Map.Visible = False
        Else
            Map.Visible = True
            Map.TopMost = True
            Map.TopMost = False
            ' As with the player toggle, the map is redrawn only when it becomes visible.
            Map.UpdateMap()
        End If
    End Sub

    Private Sub tsbStatusFlagsGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStatusFlagsGraph.Click
        GraphViewFlags.Visible = True
        GraphViewFlags.TopMost = True
        GraphViewFlags.TopMost = False
    End Sub



    Private Sub tsbSticksPotis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSticksPotis.Click
        SticksPotis.Visible = True
        ' The window is restored as well as shown, so a minimized window comes back at normal
        ' size.
        SticksPotis.WindowState = FormWindowState.Normal
        SticksPotis.TopMost = True
        SticksPotis.TopMost = False
    End Sub

    Private Sub OpenStatusFlagsGraphToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenStatusFlagsGraphToolStripMenuItem.Click
        If GraphViewFlags.Visible Then
            GraphViewFlags.Visible = False
        Else
            GraphViewFlags.Visible = True
            GraphViewFlags.TopMost = True
            GraphViewFlags.TopMost = False
        End If
    End Sub

    Private Sub StickPotisToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StickPotisToolStripMenuItem.Click
        If SticksPotis.Visible = True Then
            SticksPotis.Visible = False
        Else
            SticksPotis.Visible = True
            SticksPotis.TopMost = True
            SticksPotis.TopMost = False
        End If
    End Sub


    'graph views border handling:

    Private Sub BorderlessGraphViewsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BorderlessGraphViewsToolStripMenuItem.Click
        ' The menu item's Checked state has already flipped when this runs, so Checked means the
        ' borders are being removed now.
        If BorderlessGraphViewsToolStripMenuItem.Checked = True Then
            For i As Integer = 0 To _graphView.Length - 1
                ' Suspending layout keeps the border change and the two size changes from each
                ' triggering a separate layout pass.
                _graphView(i).SuspendLayout()
                _graphView(i).FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ' Removing the border grows the window by the border size so the client area keeps
                ' its size; the else branch shrinks it by the same amount.
                _graphView(i).Height += WindowBoarderHeight
                _graphView(i).Width += WindowBoarderWidth
                _graphView(i).ResumeLayout()
            Next
        Else
            For i As Integer = 0 To _graphView.Length - 1
                _graphView(i).SuspendLayout()
                _graphView(i).FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                _graphView(i).Height -= WindowBoarderHeight
                _graphView(i).Width -= WindowBoarderWidth
                _graphView(i).ResumeLayout()
            Next
        End If
    End Sub
    ''' <summary>
    ''' loadOPT is never read in this method.
    ''' </summary>
    Public Sub LoadGPXFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal loadOPT As Boolean = False) Handles LoadGPXFileToolStripMenuItem.Click
        Dim msgret As DialogResult

        msgret = Me.OpenGPXFileDialog.ShowDialog(Me)
        If msgret <> Windows.Forms.DialogResult.Cancel Then

            Me.TVLog.Enabled = False
            Player.Text = "Player"
            ' Playback is stopped before the log list is replaced.
            If Player.TimerPlayer.Enabled = True Then Player.btnStop_Click()

            TVLog.Cursor = Cursors.WaitCursor
            SplitContainer1.Cursor = Cursors.WaitCursor

            If VirtualOSD.tsbPlay.Text = "Pause" Then VirtualOSD.tsbStop_Click(Me, Nothing)
            cmdline = ""
            TVLog.SelectedNode = TVLog.TopNode
            ' LogFiles is reset to a single group with one slot per chosen file, and its directory
            ' is taken from the first file.
            ReDim LogFiles(0)
            ReDim LogFiles(0).logfile(0 To OpenGPXFileDialog.FileNames.Length - 1)
            LogFiles(0).dir = Path.GetDirectoryName(OpenGPXFileDialog.FileNames(0))
            For j As Integer = 0 To OpenGPXFileDialog.FileNames.Length - 1
                ' Only names ending in .gpx (any case) are stored; other slots stay Nothing.
                If OpenGPXFileDialog.FileNames(j).ToString.ToUpper.EndsWith(".GPX") Then
                    LogFiles(0).logfile(j) = OpenGPXFileDialog.FileNames(j)
                End If
            Next
            ' HasLoadedManual is set before UpdateTVLog rebuilds the tree from LogFiles.
            HasLoadedManual = True
            UpdateTVLog()
            TVLog.ExpandAll()
            ' With exactly one file, the node four levels down under the third root node is
            ' selected.
            If OpenGPXFileDialog.FileNames.Length = 1 Then
                TVLog.SelectedNode = TVLog.Nodes(2).Nodes(0).Nodes(0).Nodes(0)
            End If

            TVLog.Enabled = True
            SplitContainer1.Cursor = Cursors.VSplit
            TVLog.Cursor = Cursors.Hand
        End If
    End Sub

    Public Sub LoadGPXFileWithOptions()
        Dim msgret As DialogResult
        ' The dialog is switched to single selection only for this call, and the title and
        ' Multiselect are restored straight after it closes, whether or not it was cancelled.
        Me.OpenGPXFileDialog.Title = "Please select a .gpx file"
        Me.OpenGPXFileDialog.Multiselect = False
        msgret = Me.OpenGPXFileDialog.ShowDialog(Me)
        Me.OpenGPXFileDialog.Title = "Please select one or more .gpx file(s)"
        Me.OpenGPXFileDialog.Multiselect = True
        If msgret <> Windows.Forms.DialogResult.Cancel Then

            Me.TVLog.Enabled = False
            Player.Text = "Player"
            If Player.TimerPlayer.Enabled = True Then Player.btnStop_Click()

            TVLog.Cursor = Cursors.WaitCursor
            SplitContainer1.Cursor = Cursors.WaitCursor

            If VirtualOSD.tsbPlay.Text = "Pause" Then VirtualOSD.tsbStop_Click(Me, Nothing)
            cmdline = ""
            ' isLoading is True only for the duration of the LoadGPX call.
            isLoading = True
            TVLog.SelectedNode = TVLog.TopNode
            LoadGPX(OpenGPXFileDialog.FileName, True, True, 0, 0, False)
            isLoading = False
            ShowGPXData()
            ' The views are updated only if the load produced track points.
            If MKGPX.trk.trkseg.trkpt IsNot Nothing Then
                SyncTime(Me) = 0
                UpdateViews()
            End If

            TVLog.Enabled = True
            SplitContainer1.Cursor = Cursors.VSplit
            TVLog.Cursor = Cursors.Hand
        End If
    End Sub
    Private Sub UpdateViews()
        ' The status-text timer is paused during the refresh and re-enabled at the end.
        TimerResetStatusText.Enabled = False
        For i As Integer = 0 To _graphView.Length - 1
            If _graphView(i).Visible = True And _graphView(i).WindowState <> FormWindowState.Minimized Then _graphView(i).UpdateGraph(True, True, True)
        Next
        If GridView.Visible Then
            GridView.UpdateGrid()
            GridView.tsbExportCSV.Enabled = True
        End If
        ' Play-from-sync is enabled only when both sync points are non-zero and an OSD file is
        ' chosen; it is never disabled here.
        If (VirtualOSD.startSync <> 0) And (VirtualOSD.endSync <> 0) And (VirtualOSD.OpenFileDialog1.FileName <> "") Then
            VirtualOSD.tsbPlayFromSync.Enabled = True
        End If
        If Map.Visible = True And Map.WindowState <> FormWindowState.Minimized Then Map.UpdateMap()
        ' A minimized map is not redrawn; instead its lastavglon and lastavglat are set to -1.
        If Map.WindowState = FormWindowState.Minimized Then
            Map.lastavglon = -1
            Map.lastavglat = -1
        End If
        ' The flags graph is refreshed with only its first update argument True, unlike the other
        ' graphs, which pass True for all three.
        If GraphViewFlags.Visible = True And GraphViewFlags.WindowState <> FormWindowState.Minimized Then GraphViewFlags.UpdateGraph(True, False, False)
        TimerResetStatusText.Enabled = True
    End Sub



    Private Sub MinimizeAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinimizeAllToolStripMenuItem.Click
        For i As Integer = 0 To _graphView.Length - 1
            If _graphView(i).Visible = True Then _graphView(i).WindowState = FormWindowState.Minimized
            ' DoEvents lets each window process its minimize before the next one is changed.
            Application.DoEvents()
        Next
        If SticksPotis.Visible = True Then SticksPotis.WindowState = FormWindowState.Minimized
        If VirtualOSD.Visible = True Then VirtualOSD.WindowState = FormWindowState.Minimized
        Application.DoEvents()
        If GraphViewFlags.Visible = True Then GraphViewFlags.WindowState = FormWindowState.Minimized
        Application.DoEvents()
        If Map.Visible = True Then Map.WindowState = FormWindowState.Minimized
        Application.DoEvents()
        If Player.Visible = True Then Player.WindowState = FormWindowState.Minimized
        Application.DoEvents()
        If GridView.Visible = True Then GridView.WindowState = FormWindowState.Minimized
    End Sub

End Class
