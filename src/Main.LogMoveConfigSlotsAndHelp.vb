' Handles main-window menu actions: restoring child windows, moving new log folders from a
' detected drive into the local log directory, switching between configuration slots, copying info
' text and opening help pages. Log moving runs from InsertDetected into the recursive
' CopyDirectory, which asks GetNextFileName for a free name on each collision; the drive's source
' folders are deleted afterwards and the local directory is parsed again. The shared LogFiles
' array holds the local listing, is replaced by the drive's listing while a move is offered, and
' is then put back. ConfigPaths and CurrentSetting feed the config drop-down through
' UpdateConfigPaths. Long operations write a temporary status and switch TimerResetStatusText off,
' then on again, so its tick rebuilds the normal status line.
Imports System.IO

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Settings and window contents

    Private Sub RestoreAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreAllToolStripMenuItem.Click
        ' Restores each visible graph window, then the other tool windows, to normal size;
        ' DoEvents between them lets each window repaint before the next one changes state.
        For x As Integer = 0 To _graphView.Length - 1
            If _graphView(x).Visible Then
                _graphView(x).WindowState = FormWindowState.Normal
            End If
            Application.DoEvents()
        Next
        If SticksPotis.Visible Then
            SticksPotis.WindowState = FormWindowState.Normal
        End If
        If VirtualOSD.Visible Then
            VirtualOSD.WindowState = FormWindowState.Normal
        End If
        Application.DoEvents()
        If GraphViewFlags.Visible Then
            GraphViewFlags.WindowState = FormWindowState.Normal
        End If
        Application.DoEvents()
        If Map.Visible Then
            Map.WindowState = FormWindowState.Normal
        End If
        Application.DoEvents()
        If Player.Visible Then
            Player.WindowState = FormWindowState.Normal
        End If
        Application.DoEvents()
        If GridView.Visible Then
            GridView.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' Keeps the menu check mark and the SDDetect form in step: checking shows the form, unchecking
    ''' closes it.
    ''' </summary>
    Private Sub AutoMoveNewLogsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoMoveNewLogsToolStripMenuItem.Click
        If AutoMoveNewLogsToolStripMenuItem.Checked Then
            AutoMoveNewLogsToolStripMenuItem.Checked = False
            SDDetect.Close()
        Else
            AutoMoveNewLogsToolStripMenuItem.Checked = True
            SDDetect.Show()
        End If
    End Sub

    ''' <summary>
    ''' Drive is joined directly with "\log", so a value such as "E:" gives "E:\log"; nothing
    ''' happens when that folder is absent.
    ''' </summary>
    Public Sub InsertDetected(ByVal Drive As String)
        Dim counter As Integer
        Dim TmpList() As _LOGDIR

        Application.DoEvents()
        If Directory.Exists(Drive & "\log") Then
            ' ParseLogDir overwrites LogFiles with the drive's listing, so the local listing is
            ' kept here and put back after the dialog, whatever the answer.
            TmpList = LogFiles
            ParseLogDir(Drive & "\log")
            ' An empty drive listing leaves nothing to offer, so the local listing is restored
            ' before leaving.
            If LogFiles Is Nothing Then
                LogFiles = TmpList
                Exit Sub
            End If

            Dim filesmoved As Boolean = False

            ' Totals the files over all found folders, e.g. two folders with 3 and 4 files give "7
            ' new log(s) in 2 dirs".
            For x = 0 To LogFiles.Length - 1
                counter += LogFiles(x).logfile.Length
            Next
            AutoMoveLogs.lblText.Text = "" & counter & " new log(s) in " & LogFiles.Length & " dirs found in drive " & Drive & Chr(13) & Chr(10) & "Do you want me to move them to your Log-Directory?"
            If AutoMoveLogs.ShowDialog(Me) = Windows.Forms.DialogResult.Yes Then
                Application.DoEvents()
                Me.UseWaitCursor = True
                ' The reset timer is off during the move so the "Moving logs" text stays; turning
                ' it back on later lets its tick restore the status and hide the progress bar.
                TimerResetStatusText.Enabled = False
                tslblStatus.Text = "Moving logs"
                tsPb.Maximum = 100
                tsPb.Value = 0
                tsPb.Visible = True
                Application.DoEvents()
                ' The whole drive log folder is copied, but only the folders listed in LogFiles
                ' are deleted, and only when the copy reported no error.
                filesmoved = CopyDirectory(Drive & "\log", FBDlog.SelectedPath)
                If filesmoved Then
                    tsPb.Maximum = 100
                    tsPb.Value = 0
                    For Each dir As _LOGDIR In LogFiles
                        Directory.Delete(Drive & "\log\" & dir.dir, True)
                        ' The bar wraps at 100 and only shows activity; it is not a percentage of
                        ' the folders.
                        tsPb.Value += 1
                        If tsPb.Value > 99 Then
                            tsPb.Value = 0
                        End If
                    Next
                End If
                TimerResetStatusText.Enabled = True
                Me.UseWaitCursor = False
            End If

            ' Reached whether or not the user agreed, so the drive's listing never stays in
            ' LogFiles.
            LogFiles = TmpList

            If filesmoved Then
                ' The local folder is parsed again so the tree shows the moved logs, then the node
                ' stored in lastname is selected again by its name key.
                ParseLogDir(FBDlog.SelectedPath)
                UpdateTVLog()
                If Not lastname = "" Then TVLog.SelectedNode = TVLog.Nodes.Find(lastname, True)(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies src into dst recursively; returns True only if no exception was raised in this call
    ''' or in a nested one.
    ''' Errors are reported to the user here and the caller only sees False.
    ''' </summary>
    Public Function CopyDirectory(ByVal src As String, ByVal dst As String) As Boolean
        Try
            ' A trailing separator lets later code append names directly, e.g. "C:\Logs" becomes
            ' "C:\Logs\"; an empty dst throws here and ends up in the Catch.
            If dst.Chars(dst.Length - 1) <> Path.DirectorySeparatorChar Then
                dst &= Path.DirectorySeparatorChar
            End If

            If Not Directory.Exists(dst) Then Directory.CreateDirectory(dst)

            ' Files and subfolders come back together; subfolders recurse into a target folder of
            ' the same name.
            Dim fileandfolders() As String = Directory.GetFileSystemEntries(src)
            Dim newname As String

            ' Each call, including each nested one, restarts the bar at 0.
            tsPb.Value = 0

            For Each element As String In fileandfolders
                If Directory.Exists(element) Then
                    If Not CopyDirectory(element, dst & Path.GetFileName(element)) Then Return False
                Else
                    ' Only a name that is already taken gets a new one; otherwise newname is the
                    ' full source path, and GetFileName below reduces it to the original file
                    ' name.
                    If File.Exists(dst & Path.GetFileName(element)) Then
                        newname = GetNextFileName(dst, Path.GetFileName(element))
                    Else
                        newname = element
                    End If
                    If newname = Nothing Then
                        Throw New Exception("No new filename for existing file found!")
                    Else
                        ' This copies only; removing the sources is left to the caller after the
                        ' whole tree succeeds.
                        File.Copy(element, dst & Path.GetFileName(newname), True)
                    End If
                End If
                tsPb.Value += 1
                If tsPb.Value > 99 Then
                    tsPb.Value = 0
                End If
            Next
            Return True
        Catch ex As Exception
            ' The wait cursor is cleared before the message box so the user can react to the error
            ' normally.
            Me.UseWaitCursor = False
            MsgBox("Error trying to move logs:" & vbCrLf & ex.Message, , "MK GPXTool - Error")
        End Try
        ' Only reached after an exception; a failing nested call has already shown its message,
        ' and outer calls just pass False upward.
        Return False
    End Function

    ''' <summary>
    ''' fpath must end with a separator, as CopyDirectory ensures. Name patterns: "GPS" plus five
    ''' digits counts up (GPS00012.GPX gives GPS00013.GPX, or higher if that exists), numeric names
    ''' without "_" count up as eight digits (12.KML gives 00000013.KML), and all others get "_n"
    ''' appended. Extensions are compared case-sensitively, so ".gpx" takes the suffix path.
    ''' </summary>
    Private Function GetNextFileName(ByVal fpath As String, ByVal filename As String) As String
        Dim counter As Integer

        ' Twelve characters is "GPS" plus five digits plus a four-character extension; if the rest
        ' is not numeric, the code falls through to the suffix scheme.
        If filename.Length = 12 And filename.Contains("GPS") Then
            If Path.GetExtension(filename) = ".GPX" Then
                If IsNumeric(filename.Replace("GPS", "").Replace(".GPX", "")) Then
                    Dim num As Integer = CInt(filename.Replace("GPS", "").Replace(".GPX", ""))
                    Do
                        num += 1
                    Loop While File.Exists(fpath & "GPS" & Format(num, "00000") & ".GPX")
                    Return "GPS" & Format(num, "00000") & ".GPX"
                End If
            ElseIf Path.GetExtension(filename) = ".KML" Then
                If IsNumeric(filename.Replace("GPS", "").Replace(".KML", "")) Then
                    Dim num As Integer = CInt(filename.Replace("GPS", "").Replace(".KML", ""))
                    Do
                        num += 1
                    Loop While File.Exists(fpath & "GPS" & Format(num, "00000") & ".KML")
                    Return "GPS" & Format(num, "00000") & ".KML"
                End If
            End If
        ElseIf Not filename.Contains("_") Then
            If Path.GetExtension(filename) = ".GPX" Then
                If IsNumeric(filename.Replace(".GPX", "")) Then
                    Dim num As Integer = CInt(filename.Replace(".GPX", ""))
                    Do
                        num += 1
                    Loop While File.Exists(fpath & Format(num, "00000000") & ".GPX")
                    Return Format(num, "00000000") & ".GPX"
                End If
            ElseIf Path.GetExtension(filename) = ".KML" Then
                If IsNumeric(filename.Replace(".KML", "")) Then
                    Dim num As Integer = CInt(filename.Replace(".KML", ""))
                    Do
                        num += 1
                    Loop While File.Exists(fpath & Format(num, "00000000") & ".KML")
                    Return Format(num, "00000000") & ".KML"
                End If
            End If
        End If
        ' counter starts at 0, so the first try is "_1"; e.g. flight.GPX with flight_1.GPX present
        ' gives flight_2.GPX. Both branches build the same pattern.
        If Path.GetExtension(filename) = ".GPX" Then
            Do
                counter += 1
            Loop While File.Exists(fpath & Path.GetFileNameWithoutExtension(filename) & "_" & counter & ".GPX")
            Return Path.GetFileNameWithoutExtension(filename) & "_" & counter & ".GPX"
        Else
            Do
                counter += 1
            Loop While File.Exists(fpath & Path.GetFileNameWithoutExtension(filename) & "_" & counter & Path.GetExtension(filename))
            Return Path.GetFileNameWithoutExtension(filename) & "_" & counter & Path.GetExtension(filename)
        End If
    End Function

    ''' <summary>
    ''' Fires once per enable: it switches itself off, hides the progress bar and rebuilds the
    ''' status from the open file. The prefix shows the track name or the creator unless the track
    ''' is named "Flight", and wording changes when cmdline is not empty.
    ''' </summary>
    Private Sub TimerResetStatusText_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerResetStatusText.Tick
        TimerResetStatusText.Enabled = False
        tsPb.Visible = False
        If CurrentGPXFile = "" Then
            tslblStatus.Text = "Ready"
        Else
            If MKGPX.trk.name = "Flight" Then
                If MKGPX.creator = "MK-Tool" Then
                    If cmdline = "" Then
                        tslblStatus.Text = CurrentGPXFile
                    Else
                        tslblStatus.Text = "(External MK-Tool file) " & CurrentGPXFile
                    End If
                Else
                    If cmdline = "" Then
                        tslblStatus.Text = CurrentGPXFile
                    Else
                        tslblStatus.Text = "(External file) " & CurrentGPXFile
                    End If
                End If
            Else
                If MKGPX.creator = "" Then
                    If cmdline = "" Then
                        tslblStatus.Text = "(" & MKGPX.trk.name & ") " & CurrentGPXFile
                    Else
                        tslblStatus.Text = "(External file """ & MKGPX.trk.name & """) " & CurrentGPXFile
                    End If
                Else
                    If cmdline = "" Then
                        tslblStatus.Text = "(" & MKGPX.creator & ") " & CurrentGPXFile
                    Else
                        tslblStatus.Text = "(External """ & MKGPX.creator & """ file) " & CurrentGPXFile
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ImportConfigToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportConfigToolStripMenuItem.Click
        ' Points the dialog at the ini file in the program folder on first use; later opens start
        ' from the last chosen file.
        If ImportSettingsFileDialog.FileName = "" Then ImportSettingsFileDialog.FileName = Application.StartupPath & "\IxdaNia.ini"

        If ImportSettingsFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The imported file is loaded into the current slot, then the drop-down labels are
            ' refreshed.
            LoadConfig(CurrentSetting, ImportSettingsFileDialog.FileName)
            UpdateConfigPaths()
        End If
    End Sub

    Private Sub tsddbConfig_DropDownItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsddbConfig.DropDownItemClicked
        ' Clicking the active slot does nothing unless HasLoadedManual is set; Tag holds the
        ' zero-based slot index.
        If CurrentSetting = e.ClickedItem.Tag And Not HasLoadedManual Then Exit Sub

        For Each itm In tsddbConfig.DropDownItems
            If itm.Tag = e.ClickedItem.Tag Then
                itm.Checked = True
            Else
                itm.Checked = False
            End If
        Next

        ClearAllViews(True)
        GridView.gView.Columns.Clear()

        If TVLog.Nodes.Count > 0 Then TVLog.SelectedNode = TVLog.Nodes(0)

        ' The order matters: settings are saved under the old slot before CurrentSetting changes,
        ' otherwise the new slot's file would receive the old settings.
        SaveConfig(CurrentSetting)
        LoadConfig(e.ClickedItem.Tag, "")
        CurrentSetting = e.ClickedItem.Tag
        UpdateConfigPaths()

        UpdateOpenGraphsIndicator()
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The import button text showing the abort caption means a synchronization is running, so
        ' closing is cancelled and the import window is brought forward; setting TopMost true then
        ' false raises it without keeping it on top.
        If ImportFTP.btnImport.Text = "Abort synchronization!" Then
            e.Cancel = True
            MsgBox("Can not quit - MK Tool FTP synchronization in progress!", MsgBoxStyle.Information, "MK GPXTool - Can not quit")
            ImportFTP.Visible = True
            ImportFTP.TopMost = True
            ImportFTP.TopMost = False
            Exit Sub
        Else
            ' On a normal close, the OSD and player timers are stopped before the form goes away.
            VirtualOSD.Timer1.Enabled = False
            Player.TimerPlayer.Enabled = False
        End If
    End Sub

    Private Sub SaveSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSettingsToolStripMenuItem.Click
        ' Slots are zero-based internally, so CurrentSetting 0 is shown as "config 1".
        tslblStatus.Text = "Saving settings to config " & CurrentSetting + 1 & "..."
        Me.UseWaitCursor = True
        ' DoEvents lets the label and cursor repaint before the save blocks the UI thread.
        Application.DoEvents()
        SaveConfig(CurrentSetting)
        Me.UseWaitCursor = False
        tslblStatus.Text = "Saving settings to config " & CurrentSetting + 1 & "... done!"
        TimerResetStatusText.Enabled = True
    End Sub

    Private Sub SetLocalLogDirectroyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetLocalLogDirectroyToolStripMenuItem.Click
' Shows the folder dialog again until ParseLogDir accepts a folder or the user cancels; only an
' accepted folder is stored in the current slot.
SetDir:
        If FBDlog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If Not ParseLogDir(FBDlog.SelectedPath) Then GoTo SetDir
            UpdateTVLog()
            ConfigPaths(CurrentSetting) = FBDlog.SelectedPath
            UpdateConfigPaths()
        End If
    End Sub

    Private Sub ReloadDirectoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadDirectoryToolStripMenuItem.Click
        ' Reparses the path last chosen in the folder dialog, which is also the local log
        ' directory used as the move target.
        ParseLogDir(FBDlog.SelectedPath)
        UpdateTVLog()
    End Sub

    Private Sub ImportFromMKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportFromMKToolStripMenuItem.Click
        ' Only warns; the import window opens either way.
        If AutoMoveNewLogsToolStripMenuItem.Checked Then
            MsgBox("You should not use 'Auto move new logs' togehter with this function, or you will generate duplicate GPX files!" & vbCrLf & vbCrLf & "- 'Auto move new logs' is MOVING ALL files from SD while renaming duplicate files" & vbCrLf & "- 'Import from MK-Tool' is COPYING ONLY NEW files from SD that are not already existing", MsgBoxStyle.Information, "MK GPXTool - Warning!")
        End If
        ImportFTP.Visible = True
    End Sub

    Private Sub pbReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbReload.Click
        ParseLogDir(FBDlog.SelectedPath)
        UpdateTVLog()
    End Sub

    Private Sub IxdaNiaWikipageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IxdaNiaWikipageToolStripMenuItem.Click
        ' Each help item opens its page through the shell's default handler, and any failure to
        ' start it is ignored.
        Try
            Process.Start("http://wiki.mikrokopter.de/en/IxdaNia")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ErrorcodesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ErrorcodesToolStripMenuItem.Click
        Try
            Process.Start("http://wiki.mikrokopter.de/en/ErrorCodes")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FCFlagsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FCFlagsToolStripMenuItem.Click
        Try
            Process.Start("http://wiki.mikrokopter.de/en/FCFlags")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub NCFlagsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NCFlagsToolStripMenuItem.Click
        Try
            Process.Start("http://wiki.mikrokopter.de/en/NCFlags")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MapToolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapToolToolStripMenuItem.Click
        Try
            Process.Start("http://map.mikrokopter.de/")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GPXTagsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GPXTagsToolStripMenuItem.Click
        Try
            Process.Start("http://wiki.mikrokopter.de/GPX")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LoadWithOptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadWithOptionsToolStripMenuItem.Click
        ' Summary mode is switched off first by unchecking it and running its own handler, before
        ' the options window opens.
        If SummaryModeToolStripMenuItem.Checked Then
            SummaryModeToolStripMenuItem.Checked = False
            SummaryModeToolStripMenuItem_Click(Me, Nothing)
        End If
        LoadOptions.Show(Me)
    End Sub

    Private Sub UseGPSElevationForLOSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseGPSElevationForLOSToolStripMenuItem.Click
        ' Recalculates the GPX data so the toggled option takes effect at once.
        UpdateGPXData()
    End Sub

    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        ' Tag "CA" copies all text and "CS" copies the selection, from txtStats on the first tab
        ' and txtExtInfo otherwise. Empty text is skipped because Clipboard.SetText rejects null
        ' or empty strings; any other clipboard error is ignored.
        Try
            If TabControl1.SelectedIndex = 0 Then
                If e.ClickedItem.Tag = "CA" Then
                    If txtStats.Text = Nothing Then
                    Else
                        Clipboard.SetText(txtStats.Text)
                    End If
                ElseIf e.ClickedItem.Tag = "CS" Then
                    If txtStats.SelectedText = Nothing Then
                    Else
                        Clipboard.SetText(txtStats.SelectedText)
                    End If
                End If
            Else
                If e.ClickedItem.Tag = "CA" Then
                    If txtExtInfo.Text = Nothing Then
                    Else
                        Clipboard.SetText(txtExtInfo.Text)
                    End If
                ElseIf e.ClickedItem.Tag = "CS" Then
                    If txtExtInfo.SelectedText = Nothing Then
                    Else
                        Clipboard.SetText(txtExtInfo.SelectedText)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' The menu is rebuilt on every opening so its items match the current tab and selection;
        ' "Copy Selected" appears only when text is selected. Opening is cancelled whenever
        ' txtStats is empty.
        If txtStats.Text = Nothing Then e.Cancel = True
        ContextMenuStrip1.Items.Clear()
        If TabControl1.SelectedIndex = 0 Then
            If txtStats.SelectedText = Nothing Then
                ContextMenuStrip1.Items.Add("Copy All").Tag = "CA"
            Else
                ContextMenuStrip1.Items.Add("Copy Selected").Tag = "CS"
                ContextMenuStrip1.Items.Add("Copy All").Tag = "CA"
            End If
        Else
            If txtExtInfo.SelectedText = Nothing Then
                ContextMenuStrip1.Items.Add("Copy All").Tag = "CA"
            Else
                ContextMenuStrip1.Items.Add("Copy Selected").Tag = "CS"
                ContextMenuStrip1.Items.Add("Copy All").Tag = "CA"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Slot 1 reads IxdaNia.ini, slots 2 to 5 read IxdaNia_2.ini to IxdaNia_5.ini. Reading
    ''' stops at the first missing file, so later slots stay as they are.
    ''' </summary>
    Private Sub LoadConfigPaths()
        Try
            Dim fs As FileStream = Nothing
            Dim sr As StreamReader = Nothing
            Dim tmpstr As String = ""
            ' z is the one-based slot number matching the file name; the path is stored at index z
            ' - 1.
            For z = 1 To ConfigPaths.Length
                If z = 1 Then
                    tmpstr = Application.StartupPath & "\IxdaNia.ini"
                Else
                    tmpstr = Application.StartupPath & "\IxdaNia_" & z & ".ini"
                End If
                If Not File.Exists(tmpstr) Then
                    Exit For
                End If
                fs = New FileStream(tmpstr, FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)
                While Not sr.EndOfStream
                    Dim tmpstring As String = sr.ReadLine
                    ' The key is the text before the last "=", and "" for a blank line. Any other
                    ' line without "=" throws here, which ends the reading of all remaining slots.
                    Dim Key As String = If(tmpstring = "", "", tmpstring.Substring(0, tmpstring.LastIndexOf("=")))
                    ' Only the LogsDirectory entry is read; the first match ends reading that
                    ' file, and its value is the line with the key prefix removed.
                    If Key = "LogsDirectory" Then
                        ConfigPaths(z - 1) = tmpstring.Replace("LogsDirectory=", "")
                        fs.Close()
                        sr.Close()
                        Exit While
                    End If
                End While
                sr.Close()
            Next
        Catch ex As Exception
        End Try
        ' Runs even after an exception, so the labels show whichever slots were read before it.
        UpdateConfigPaths()
    End Sub

    ''' <summary>
    ''' Expects a drop-down item for each entry of ConfigPaths (five), in slot order.
    ''' </summary>
    Public Sub UpdateConfigPaths()
        ' Needs one drop-down item per slot. An empty path is shown as free, e.g. index 1 with
        ' "D:\Logs" reads "Config 2 (D:\Logs)"; the button shows the active slot and its path.
        For x = 0 To ConfigPaths.Length - 1
            If Not ConfigPaths(x) = "" Then
                tsddbConfig.DropDownItems(x).Text = "Config " & x + 1 & " (" & ConfigPaths(x) & ")"
            Else
                tsddbConfig.DropDownItems(x).Text = "Config " & x + 1 & " (free)"
            End If
        Next
        tsddbConfig.Text = "(" & CurrentSetting + 1 & ") " & ConfigPaths(CurrentSetting)
    End Sub

    Private Sub UseRAWGPSaltitudeForOSDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseRAWGPSaltitudeForOSDToolStripMenuItem.Click
        ' Redraws the OSD at the synced time so the toggled altitude option shows at once.
        OSD.UpdateOSD(SyncTime(Me), False, 0)
    End Sub

    Private Sub tsmCalculateFlightTimes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmCalculateFlightTimes.Click
        If Not TVLog.SelectedNode Is Nothing Then
            ' Flight times are computed only for third-level tree nodes, passed by node name.
            If TVLog.SelectedNode.Level = 2 Then
                ShowTimesOfDir(TVLog.SelectedNode.Name)
                SplitContainer1.Cursor = Cursors.VSplit
                TVLog.Cursor = Cursors.Hand
            End If
        End If
    End Sub

    Private Sub TimerRedrawFlightSummary_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRedrawFlightSummary.Tick
        ' Switching itself off first makes this a single delayed redraw, so several enables within
        ' one interval lead to one ShowGPXData call.
        TimerRedrawFlightSummary.Enabled = False
        ShowGPXData()
    End Sub

End Class
