' Reads a key=value settings file into the main window and its child windows. It picks the file
' for a slot, calls each graph-value panel's default handler and sets the ten default graph names.
' It then reads the file line by line and dispatches on each line's key to set window bounds,
' visibility, list selections, units, menu check marks and FTP fields. An exception while loading
' closes the streams and offers Abort, Retry or Ignore, and Retry reruns the whole pass. After a
' successful pass, or when no file exists, ParseLogDir and UpdateTVLog are called.
Imports System.IO                       '--> Append | Create | Open | OpenOrCreate | Truncate
Imports System.Globalization            '--> CultureInfo
Imports System.Reflection               '--> Assembly
Imports System.Threading.Thread
Imports Ionic.Zip

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads settings slot Setting from the startup folder. Slot 0 reads IxdaNia.ini and slot n
    ''' reads IxdaNia_(n+1).ini, so slot 1 reads IxdaNia_2.ini. A non-empty ConfigFile
    ''' overrides the slot. A missing file, including a missing ConfigFile, falls back to
    ''' IxdaNia.ini.
    ''' </summary>
    Private Sub LoadConfig(ByVal Setting As Integer, Optional ByVal ConfigFile As String = "")
        ' Declared outside the retry loop so the Catch block can close whatever was opened before
        ' the failure.
        Dim FSinf As FileStream = Nothing
        Dim SRinf As StreamReader = Nothing
        ' The order matters: the slot path comes first, slot 0 replaces it, a ConfigFile wins over
        ' both, and the existence check runs last, so the later File.Exists test fails only when
        ' IxdaNia.ini itself is missing.
        Dim inffile As String = Application.StartupPath & "\IxdaNia_" & CStr(Setting + 1) & ".ini"
        If Setting = 0 Then inffile = Application.StartupPath & "\IxdaNia.ini"
        If ConfigFile <> "" Then inffile = ConfigFile
        If Not File.Exists(inffile) Then inffile = Application.StartupPath & "\IxdaNia.ini"

        ' Cleared once, before the retry loop, so the option stays off unless an Outputcsv line
        ' sets it; a retry does not clear it again.
        tsmOutputcsv.Checked = False
        ' Each pass ends at Exit Do after the Try. Retry in the Catch jumps back here and repeats
        ' everything from the default names and panels, Abort ends the program, and Ignore
        ' returns.
        Do
            Try
                Dim tmpstr(), SingleValues() As String
                Dim i As Integer

                ' Calls each panel's default-button handler before the file can override it. Index
                ' 10 is handled on its own because it is the panel used with GraphViewFlags,
                ' outside the loop over graph views.
                For g As Integer = 0 To _graphView.Length - 1
                    _graphValues(g).btnDefault_Click(Me, Nothing)
                Next
                _graphValues(10).btnDefault_Click(Me, Nothing)

                tmpstr = New String() {""}
                ' Default names for the ten graph views. Commas separate the names, and "§§"
                ' stands for a comma inside a name, so the first entry becomes "Alt, Watt,
                ' Throttle". tmpstr is then reused as the line buffer.
                tmpstr = "Alt§§ Watt§§ Throttle,Sats + Altitude,Compass,Voltage + Current,Capacity,GroundSpeed,Vario + Altitude,RCSticks 1-3,MotorCurrents,MotorTemps".Split(CChar(","))
                ' Each caption starts with "&" and the view number, which makes that digit the
                ' keyboard accelerator, e.g. "&3: Compass".
                For i = 0 To 8
                    _graphView(i).GVName = tmpstr(i).Replace("§§", ",")
                    _graphValues(i).txtGraphName.Text = _graphView(i).GVName
                    GraphViewsMst.Items(i).Text = "&" & CStr(i + 1) & ": " & _graphView(i).GVName
                    OpenNewGraphViewToolStripMenuItem.DropDownItems(i).Text = "&" & CStr(i + 1) & ": " & _graphView(i).GVName
                Next
                ' View 9 is set apart because its caption "1&0: " puts the accelerator on the 0,
                ' giving accelerators 1 through 0.
                _graphView(9).GVName = tmpstr(9).Replace("§§", ",")
                _graphValues(9).txtGraphName.Text = _graphView(9).GVName
                GraphViewsMst.Items(9).Text = "1&0: " & _graphView(9).GVName
                OpenNewGraphViewToolStripMenuItem.DropDownItems(9).Text = "1&0: " & _graphView(9).GVName

                If File.Exists(inffile) Then

                    FSinf = New FileStream(inffile, FileMode.Open, FileAccess.Read)
                    SRinf = New StreamReader(FSinf)
                    SingleValues = New String() {""}
                    ' VB array bounds are upper limits, so each array has eleven entries, 0 to 10.
                    ' garray collects the MKGraphValues lists, and fgarray uses only entry 10, for
                    ' the flags list.
                    Dim garray(10), fgarray(10) As garray
                    Dim isSelected As Boolean = False

                    Do Until SRinf.EndOfStream
                        ' Cases that split a line reassign tmpstr. This is harmless because Split
                        ' always returns at least one element and this line overwrites element 0
                        ' again.
                        tmpstr(0) = SRinf.ReadLine
                        ' The key is everything before the last "=", and "" for a blank line. Any
                        ' other line without "=" throws and lands in the retry dialog. A value that
                        ' itself contains "=" shifts the key, and the line is then ignored.
                        Select Case If(tmpstr(0) = "", "", tmpstr(0).Substring(0, tmpstr(0).LastIndexOf("=")))
                            Case "LogsDirectory"
                                FBDlog.SelectedPath = tmpstr(0).Replace("LogsDirectory=", "")
                                ' The directory is also kept per slot in ConfigPaths.
                                ' FBDlog.SelectedPath is what ParseLogDir receives after loading.
                                ConfigPaths(Setting) = FBDlog.SelectedPath
                                UpdateConfigPaths()
                            Case "GridViewValues"                         '-> GridViewValues=1,3,5,11,13,15 | If the order of the values in DataValueNames() is changed. You need to adjust the GridView values inside the config file. 
                                GridViewValues.lwAvail.Clear()
                                GridViewValues.lwSel.Clear()
                                ' Empty entries are dropped, so "1,,3," gives 1 and 3. A
                                ' non-numeric entry, or one outside DataValueNames, throws and
                                ' leads to the error dialog.
                                SingleValues = tmpstr(0).Replace("GridViewValues=", "").Split(New Char() {CChar(",")}, StringSplitOptions.RemoveEmptyEntries)
                                For i = 0 To SingleValues.Length - 1
                                    ' Each selected index becomes an item whose key and image key
                                    ' are the index text, with its name as text and its
                                    ' description as tooltip.
                                    GridViewValues.lwSel.Items.Add(SingleValues(i), DataValueNames(CInt(SingleValues(i))), SingleValues(i)).ToolTipText = DataValueDesc(CInt(SingleValues(i)))
                                Next
                                isSelected = False
                                ' Every index not listed as selected goes to the available list.
                                ' isSelected is cleared for each index.
                                For j As Integer = 0 To DataValueNames.Length - 1
                                    For Each Str As String In SingleValues
                                        If CDbl(Str) = j Then isSelected = True : Exit For
                                    Next
                                    If Not isSelected Then GridViewValues.lwAvail.Items.Add(j.ToString, DataValueNames(j), j).ToolTipText = DataValueDesc(j)
                                    isSelected = False
                                Next
                            ' Needs four comma-separated integers: X, Y, width and height. Fewer
                            ' fields throw. The applied bounds are copied into MKToolPos and
                            ' MKToolSiz.
                            Case "MKToolWindowX/Y/W/H"
                                tmpstr = tmpstr(0).Replace("MKToolWindowX/Y/W/H=", "").Split(CChar(","))
                                Me.Left = CInt(tmpstr(0))
                                Me.Top = CInt(tmpstr(1))
                                Me.Width = CInt(tmpstr(2))
                                Me.Height = CInt(tmpstr(3))
                                MKToolPos = New Point(Me.Left, Me.Top)
                                MKToolSiz = New Size(Me.Width, Me.Height)
                            Case "MKToolWindowSplitDist"
                                SplitContainer1.SplitterDistance = CInt(tmpstr(0).Replace("MKToolWindowSplitDist=", ""))
                            Case "MKGridWindowX/Y/W/H/VIS"
                                tmpstr = tmpstr(0).Replace("MKGridWindowX/Y/W/H/VIS=", "").Split(CChar(","))
                                GridView.Left = CInt(tmpstr(0))
                                GridView.Top = CInt(tmpstr(1))
                                GridView.Width = CInt(tmpstr(2))
                                GridView.Height = CInt(tmpstr(3))
                                ' The number has one subtracted and is converted to Boolean, where
                                ' nonzero means True. So 0 gives -1 (shown) and 1 gives 0
                                ' (hidden), and any value other than 1 shows the window. The same
                                ' mapping applies to the VIS, SMOOTH, FitX and TrackBars fields
                                ' below.
                                GridView.Visible = CDbl(tmpstr(4)) - 1.0#
                                MKGridPos = New Point(GridView.Left, GridView.Top)
                                MKGridSiz = New Size(GridView.Width, GridView.Height)
                            Case "MKOSDWindowX/Y/W/H/VIS"
                                tmpstr = tmpstr(0).Replace("MKOSDWindowX/Y/W/H/VIS=", "").Split(CChar(","))
                                VirtualOSD.Left = CInt(tmpstr(0))
                                VirtualOSD.Top = CInt(tmpstr(1))
                                VirtualOSD.Width = CInt(tmpstr(2))
                                VirtualOSD.Height = CInt(tmpstr(3))
                                VirtualOSD.Visible = CDbl(tmpstr(4)) - 1.0#
                                MKOSDPos = New Point(VirtualOSD.Left, VirtualOSD.Top)
                                MKOSDSiz = New Size(VirtualOSD.Width, VirtualOSD.Height)
                            Case "MKCourseWindowX/Y/W/H/VIS"
                                tmpstr = tmpstr(0).Replace("MKCourseWindowX/Y/W/H/VIS=", "").Split(CChar(","))
                                Map.Left = CInt(tmpstr(0))
                                Map.Top = CInt(tmpstr(1))
                                Map.Width = CInt(tmpstr(2))
                                Map.Height = CInt(tmpstr(3))
                                Map.Visible = CDbl(tmpstr(4)) - 1.0#
                                MKCoursePos = New Point(Map.Left, Map.Top)
                                MKCourseSiz = New Size(Map.Width, Map.Height)
                            Case "MKCourseCustomMapFile"
                                Dim chkstring As String = tmpstr(0).Replace("MKCourseCustomMapFile=", "")
                                ' The custom map only seeds the map's open-file dialog, with its
                                ' folder taken from the absolute path. This happens only when the
                                ' file exists.
                                If chkstring <> "" AndAlso File.Exists(chkstring) Then
                                    Map.OpenFileDialog2.InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(tmpstr(0).Replace("MKCourseCustomMapFile=", "")))
                                    Map.OpenFileDialog2.FileName = tmpstr(0).Replace("MKCourseCustomMapFile=", "")
                                End If
                            Case "MKCourseRecentMapFile"
                                ' Each MKCourseRecentMapFile line adds one entry, so several lines
                                ' build the recent list in file order.
                                Map.AddRecent(tmpstr(0).Replace("MKCourseRecentMapFile=", ""))
                            Case "MKCourseSettings"
                                ' Kept as raw strings; neither their count nor their format is
                                ' checked here.
                                MapSettings = tmpstr(0).Replace("MKCourseSettings=", "").Split(CChar(","))
                            Case "MKPlayerWindowX/Y/VIS"
                                tmpstr = tmpstr(0).Replace("MKPlayerWindowX/Y/VIS=", "").Split(CChar(","))
                                Player.Left = CInt(tmpstr(0))
                                Player.Top = CInt(tmpstr(1))
                                Player.Visible = CDbl(tmpstr(2)) - 1.0#
                                MKPlayerPos = New Point(Player.Left, Player.Top)
                            Case "MKGraphNames"
                                ' Needs at least ten comma-separated names, or the index throws.
                                ' They replace the defaults using the same "§§" decoding and
                                ' caption scheme.
                                tmpstr = tmpstr(0).Replace("MKGraphNames=", "").Split(CChar(","))
                                For g As Integer = 0 To 8
                                    _graphView(g).GVName = tmpstr(g).Replace("§§", ",")
                                    _graphValues(g).txtGraphName.Text = _graphView(g).GVName
                                    GraphViewsMst.Items(g).Text = "&" & CStr(g + 1) & ": " & _graphView(g).GVName
                                    OpenNewGraphViewToolStripMenuItem.DropDownItems(g).Text = "&" & CStr(g + 1) & ": " & _graphView(g).GVName
                                Next
                                _graphView(9).GVName = tmpstr(9).Replace("§§", ",")
                                _graphValues(9).txtGraphName.Text = _graphView(9).GVName
                                GraphViewsMst.Items(9).Text = "1&0: " & _graphView(9).GVName
                                OpenNewGraphViewToolStripMenuItem.DropDownItems(9).Text = "1&0: " & _graphView(9).GVName
                            Case "MKGraphFlagsWindowX/Y/W/H/VIS"
                                tmpstr = tmpstr(0).Replace("MKGraphFlagsWindowX/Y/W/H/VIS=", "").Split(CChar(","))
                                ' A width of zero or less skips the whole line, leaving the flags
                                ' window as it is.
                                If CDbl(tmpstr(2)) > 0 Then
                                    GraphViewFlags.Left = CInt(tmpstr(0))
                                    GraphViewFlags.Top = CInt(tmpstr(1))
                                    GraphViewFlags.Width = CInt(tmpstr(2))
                                    GraphViewFlags.Height = CInt(tmpstr(3))
                                    GraphViewFlags.Visible = CDbl(tmpstr(4)) - 1.0#
                                    MKGraphPos(10) = New Point(GraphViewFlags.Left, GraphViewFlags.Top)
                                    MKGraphSiz(10) = New Size(GraphViewFlags.Width, GraphViewFlags.Height)
                                End If
                            Case "MKGraphFlagsValues"
                                ' This list holds flag names, not indexes. Each non-empty name
                                ' becomes a selected item with image index 0, since CInt(Nothing)
                                ' is 0.
                                fgarray(10).garray = tmpstr(0).Replace("MKGraphFlagsValues=", "").Split(CChar(","))
                                _graphValues(10).ClearItems()
                                For j As Integer = 0 To fgarray(10).garray.Length - 1
                                    If fgarray(10).garray(j) <> "" Then _graphValues(10).lwSel.Items.Add(fgarray(10).garray(j).ToString, fgarray(10).garray(j), CInt(Nothing))
                                Next
                                ' Each name in GraphFlagsNames that is missing from the line goes
                                ' to the available list, with its position as image index.
                                ' isSelected is reset after each name.
                                For k As Integer = 0 To GraphFlagsNames.Length - 1
                                    For Each Str As String In fgarray(10).garray
                                        If Str <> "" AndAlso Str = GraphFlagsNames(k) Then isSelected = True : Exit For
                                    Next
                                    If Not isSelected Then _graphValues(10).lwAvail.Items.Add(GraphFlagsNames(k), GraphFlagsNames(k), k)
                                    isSelected = False
                                Next
                            ' The key itself contains "=", but keys are cut at the last "=". So
                            ' "UNIT(0=RAW/1=METRIC/2=INCH)=1" yields exactly this key, and value 1
                            ' calls the METRIC handler. Other values set UNIT but call no handler.
                            Case "UNIT(0=RAW/1=METRIC/2=INCH)"
                                UNIT = CInt(tmpstr(0).Replace("UNIT(0=RAW/1=METRIC/2=INCH)=", ""))
                                Select Case UNIT
                                    Case 0 : RAWToolStripMenuItem_Click(Me, Nothing)
                                    Case 1 : METRICToolStripMenuItem_Click(Me, Nothing)
                                    Case 2 : INCHToolStripMenuItem_Click(Me, Nothing)
                                End Select
                            Case "BorderlesGraphs"
                                ' CBool accepts "True" or "False" or a number, where nonzero means
                                ' True; anything else throws.
                                BorderlessGraphViewsToolStripMenuItem.Checked = CBool(tmpstr(0).Replace("BorderlesGraphs=", ""))
                            Case "AutoCopyLogs"
                                AutoMoveNewLogsToolStripMenuItem.Checked = CBool(tmpstr(0).Replace("AutoCopyLogs=", ""))
                            Case "ShowFlightTimeInLogDir"
                                tsmCalculateFlightTimes.Checked = CBool(tmpstr(0).Replace("ShowFlightTimeInLogDir=", ""))
                            Case "UseGPSforLOS"
                                UseGPSElevationForLOSToolStripMenuItem.Checked = CBool(tmpstr(0).Replace("UseGPSforLOS=", ""))
                            Case "UseRawGPSforOSD"
                                UseRAWGPSaltitudeForOSDToolStripMenuItem.Checked = CBool(tmpstr(0).Replace("UseRawGPSforOSD=", ""))
                            Case "UseAlternateGroundSpeedUnit"
                                UseAlternateGroundSpeedUnitToolStripMenuItem.Checked = CBool(tmpstr(0).Replace("UseAlternateGroundSpeedUnit=", ""))
                            Case "MKFTPAddress"
                                ' The whole line is split at ":", so "MKFTPAddress=host:21" gives
                                ' address "host" and port "21". Without a colon the port keeps its
                                ' current text, and parts after a second colon are ignored.
                                tmpstr = tmpstr(0).Split(CChar(":"))
                                ImportFTP.txtIP.Text = tmpstr(0).Replace("MKFTPAddress=", "")
                                If tmpstr.Length > 1 Then ImportFTP.txtPort.Text = tmpstr(1)
                            Case "MKFTPUser"
                                ImportFTP.txtUserName.Text = tmpstr(0).Replace("MKFTPUser=", "")
                            Case "MKFTPPass"
                                ImportFTP.txtPassword.Text = tmpstr(0).Replace("MKFTPPass=", "")
                            Case "Outputcsv"
                                tsmOutputcsv.Checked = CBool(tmpstr(0).Replace("Outputcsv=", ""))
                            Case Else
                                ' Blank lines land here, as do lines whose key no Case names:
                                ' graph windows, graph values, FitX and sticks lines. Any other
                                ' such line is ignored.
                                If Not (tmpstr(0) = "" Or tmpstr(0) = vbNewLine) Then
                                    If tmpstr(0).StartsWith("MKGraphWindow") Then           '-> "MKGraphWindowXofY/X/Y/W/H/VIS" '-> MKGraphWindowXofY=1,1,295,1010,1,0
                                        ' "MKGraphWindow" has 13 characters, so the number lies
                                        ' between it and the first "X". For
                                        ' "MKGraphWindow3X/Y/W/H/VIS/SMOOTH=..." IndexOf("X") is
                                        ' 14, so one digit "3" is taken and 3 - 1 gives index 2.
                                        ' For view 10, two digits give index 9.
                                        i = CInt(tmpstr(0).Replace("MKGraphWindow", "").Substring(0, tmpstr(0).IndexOf("X") - 13) - 1)
                                        ' The prefix is rebuilt from i to strip it, leaving X, Y,
                                        ' width, height, visibility and smoothing. A width of zero
                                        ' or less skips the view.
                                        tmpstr = tmpstr(0).Replace("MKGraphWindow" & CStr(i + 1) & "X/Y/W/H/VIS/SMOOTH=", "").Split(CChar(","))
                                        If CDbl(tmpstr(2)) > 0 Then
                                            _graphView(i).Left = CInt(tmpstr(0))
                                            _graphView(i).Top = CInt(tmpstr(1))
                                            _graphView(i).Width = CInt(tmpstr(2))
                                            _graphView(i).Height = CInt(tmpstr(3))
                                            _graphView(i).Visible = CDbl(tmpstr(4)) - 1.0#
                                            _graphValues(i).cbSmoothing.Checked = CDbl(tmpstr(5)) - 1.0#
                                            MKGraphPos(i) = New Point(_graphView(i).Left, _graphView(i).Top)
                                            MKGraphSiz(i) = New Size(_graphView(i).Width, _graphView(i).Height)
                                        End If
                                    ElseIf tmpstr(0).StartsWith("MKGraphValues") Then    '-> "MKGraphValuesX=" '-> MKGraphValues1=1,4,5,7,11,14,24,39
                                        ' Uses the same extraction, cut at "=".
                                        ' "MKGraphValues1=1,4,5" gives index 0 and the list 1,4,5,
                                        ' and "MKGraphValues10=" gives index 9.
                                        i = CInt(tmpstr(0).Replace("MKGraphValues", "").Substring(0, tmpstr(0).IndexOf("=") - 13) - 1)
                                        garray(i).garray = tmpstr(0).Replace("MKGraphValues" & CStr(i + 1) & "=", "").Split(CChar(","))
                                        ' Lists are only stored until the tenth arrives, and that
                                        ' line then fills every view's panel from garray. The
                                        ' other views' lines must therefore come before
                                        ' MKGraphValues10, and any later ones are not applied.
                                        If i = 9 Then
                                            For gv As Integer = 0 To _graphView.Length - 1
                                                _graphValues(gv).ClearItems()
                                                For j As Integer = 0 To garray(gv).garray.Length - 1
                                                    If garray(gv).garray(j) <> "" Then
                                                        _graphValues(gv).lwSel.Items.Add(garray(gv).garray(j).ToString, GraphValuesNames(CInt(garray(gv).garray(j))), garray(gv).garray(j))
                                                    End If
                                                Next
                                                ' i is reused as the counter here because its
                                                ' earlier value is no longer needed. Each value
                                                ' index missing from the view's list goes to the
                                                ' available list.
                                                For i = 0 To GraphValuesNames.Length - 1
                                                    For Each Str As String In garray(gv).garray
                                                        If Str <> "" AndAlso CDbl(Str) = i Then isSelected = True : Exit For
                                                    Next
                                                    If Not isSelected Then _graphValues(gv).lwAvail.Items.Add(i.ToString, GraphValuesNames(i), i)
                                                    isSelected = False
                                                Next
                                            Next
                                        End If
                                    ElseIf tmpstr(0).StartsWith("GraphViewFitX") Then
                                        ' "GraphViewFitX3=1" splits into "3" and "1", so view
                                        ' index 2 gets FitX unchecked under the minus-one mapping.
                                        tmpstr = tmpstr(0).Replace("GraphViewFitX", "").Split(CChar("="))
                                        _graphView(CInt(tmpstr(0) - 1)).tsbFitX.Checked = CDbl(tmpstr(1)) - 1.0#
                                    ElseIf tmpstr(0).StartsWith("SticksPotisX/Y/Mode/TrackBars/VIS") Then           '-> SticksPotisX/Y/Mode/TrackBars/VIS=970,50,0,1,1
                                        ' The fields are X, Y, the stick mode passed to NewMode,
                                        ' then track-bar visibility and window visibility, both
                                        ' using the minus-one mapping.
                                        tmpstr = tmpstr(0).Replace("SticksPotisX/Y/Mode/TrackBars/VIS=", "").Split(CChar(","))
                                        SticksPotis.Left = CInt(tmpstr(0))
                                        SticksPotis.Top = CInt(tmpstr(1))
                                        SticksPotis.NewMode(CInt(tmpstr(2)))
                                        SticksPotis.ShowTrackBars = CDbl(tmpstr(3)) - 1.0#
                                        SticksPotis.Visible = CDbl(tmpstr(4)) - 1.0#
                                    End If
                                End If
                        End Select
                    Loop
                    SRinf.Close()
                    FSinf.Close()
                    ' Borders become sizable only when borderless mode is off. With it on, the
                    ' border style is left untouched here.
                    If Not BorderlessGraphViewsToolStripMenuItem.Checked Then
                        For k As Integer = 0 To _graphView.Length - 1
                            _graphView(k).FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                        Next
                    End If
                Else
                    ' Reached only when IxdaNia.ini is missing. The About dialog opens only when
                    ' cmdline is empty.
                    If cmdline = "" Then AboutDialog.Show(Me)
                End If

            Catch ex As Exception
                ' Closing both streams here lets a retry reopen the file; the variables keep the
                ' closed objects until the next pass replaces them.
                If FSinf IsNot Nothing Then FSinf.Close()
                If SRinf IsNot Nothing Then SRinf.Close()
                ' The message names IxdaNia.ini even when another slot's file or ConfigFile was
                ' being read.
                Dim MboxRes As Windows.Forms.DialogResult = MsgBox("IxdaNia.ini could not be opened properly!", MsgBoxStyle.AbortRetryIgnore, "MK GPXTool error!")
                ' Values applied before the failure remain on the controls unless the new pass
                ' sets them again. End stops the application. Ignore returns without calling
                ' ParseLogDir or UpdateTVLog.
                If MboxRes = Windows.Forms.DialogResult.Retry Then Continue Do
                If MboxRes = Windows.Forms.DialogResult.Abort Then
                    End
                Else
                    Return
                End If
            End Try
            ' Reached after a pass without an exception, whether or not a file was read.
            Exit Do

        Loop

        ' Receives the LogsDirectory value, or whatever FBDlog held before if the file gave none.
        ParseLogDir(FBDlog.SelectedPath)
        UpdateTVLog()

    End Sub


End Class
