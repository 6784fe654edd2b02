' Fills the form's text panels and log tree from parsed GPX data and from a log folder on disk.
' ShowExtraInfo writes the MKGPX metadata into txtExtInfo, and ShowBadGPX writes an error header
' plus the raw file into txtStats. ParseLogDir scans a folder for date-named subfolders that hold
' a "GPX" folder and stores them in the shared LogFiles array. UpdateTVLog then rebuilds TVLog
' from LogFiles through GetFirstYear and AddNodes, so ParseLogDir must run first. Both of those
' read the year, month and day from the folder-name characters, or from today's date when
' HasLoadedManual is set.
Imports System.IO
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Builds the whole text by appending to txtExtInfo. When desc is Nothing, only the creator
    ''' line and a notice are shown, and every other metadata field is skipped.
    ''' </summary>
    Private Sub ShowExtraInfo()
        txtExtInfo.Text = "GPX Creator: " & MKGPX.creator & " (" & MKGPX.version.Trim & ")" & vbNewLine & vbNewLine
        If MKGPX.metatata.desc Is Nothing Then
            txtExtInfo.Text &= "No metatata information available in this log file"
        Else
            txtExtInfo.Text &= "[MK Hardware]" & vbNewLine

            ' Splits on " + " by first turning each one into "@", so an "@" already in the text
            ' also splits. For example "FC 2.5 + NC 1.0" gives two entries, and only the first
            ' three entries are ever shown.
            Dim desc As String() = MKGPX.metatata.desc.Replace(" + ", "@").Split("@"c)

            ' Split always returns at least one element, so desc(0) in the last branch exists even
            ' when no separator is present.
            If desc.Length > 2 Then
                txtExtInfo.Text &= desc(0) & vbNewLine & desc(1) & vbNewLine & desc(2) & vbNewLine
            ElseIf desc.Length > 1 Then
                txtExtInfo.Text &= desc(0) & vbNewLine & desc(1) & vbNewLine
            Else
                txtExtInfo.Text &= desc(0) & vbNewLine
            End If

            If MKGPX.metatata.extensions.GpsVersion <> "" Then
                txtExtInfo.Text &= "GPS: " & MKGPX.metatata.extensions.GpsVersion & vbNewLine
            End If

            txtExtInfo.Text &= vbNewLine

            ' An empty MK_Time hides the whole license and settings block, while the GPS version
            ' above is shown regardless.
            If MKGPX.metatata.extensions.MK_Time = "" Then
                txtExtInfo.Text &= "No additional information available in this log file"
            Else
                txtExtInfo.Text &= "MK Time: " & MKGPX.metatata.extensions.MK_Time & vbNewLine & vbNewLine
                txtExtInfo.Text &= "[License Data]" & vbNewLine
                ' Optional fields are left out when empty. SettingNo, CompassOffset,
                ' FCOrientation, GeoMag, MagSensor, MaxAltitude, VarioFailsafe and Bytes are
                ' printed even when empty.
                If MKGPX.metatata.extensions.License.Name <> "" Then txtExtInfo.Text &= "Name    : " & MKGPX.metatata.extensions.License.Name & vbNewLine
                If MKGPX.metatata.extensions.License.eMail <> "" Then txtExtInfo.Text &= "eMail   : " & MKGPX.metatata.extensions.License.eMail & vbNewLine
                If MKGPX.metatata.extensions.License.Features <> "" Then txtExtInfo.Text &= "Features: " & MKGPX.metatata.extensions.License.Features & vbNewLine
                If MKGPX.metatata.extensions.License.Expires <> "" Then txtExtInfo.Text &= "Expires : " & MKGPX.metatata.extensions.License.Expires & vbNewLine
                If MKGPX.metatata.extensions.License.Info <> "" Then txtExtInfo.Text &= "Info    : " & MKGPX.metatata.extensions.License.Info & vbNewLine
                txtExtInfo.Text &= vbNewLine & "[Settings]" & vbNewLine

                txtExtInfo.Text &= "Setting No.  : " & MKGPX.metatata.extensions.SettingNo & vbNewLine

                If MKGPX.metatata.extensions.Receiver <> "" Then txtExtInfo.Text &= "Receiver     : " & MKGPX.metatata.extensions.Receiver & vbNewLine
                If MKGPX.metatata.extensions.GNSS_System <> "" Then
                    ' Only the codes "1" to "5" produce a line, so any other non-empty value
                    ' writes nothing.
                    Select Case MKGPX.metatata.extensions.GNSS_System
                        Case "1"
                            txtExtInfo.Text &= "GNSS_System  : 1 (GPS+GLNAS)" & vbNewLine
                        Case "2"
                            txtExtInfo.Text &= "GNSS_System  : 2 (GPS+BEIDOU)" & vbNewLine
                        Case "3"
                            txtExtInfo.Text &= "GNSS_System  : 3 (GPS)" & vbNewLine
                        Case "4"
                            txtExtInfo.Text &= "GNSS_System  : 4 (GLNAS)" & vbNewLine
                        Case "5"
                            txtExtInfo.Text &= "GNSS_System  : 5 (BEIDOU)" & vbNewLine

                    End Select
                End If

                txtExtInfo.Text &= "CompassOffset: " & MKGPX.metatata.extensions.CompassOffset & vbNewLine
                txtExtInfo.Text &= "FCOrientation: " & MKGPX.metatata.extensions.FCOrientation & vbNewLine


                If MKGPX.metatata.extensions.FcTemperat <> "" Then
                    ' UNIT 0 and 1 show the stored Celsius text unchanged. UNIT 2 converts with F
                    ' = 1.8 × C + 32, rounded to one decimal, so "21.5" becomes 70.7. Any other
                    ' UNIT value writes no temperature line.
                    Select Case UNIT
                        Case 0, 1 ' meters & feet
                            txtExtInfo.Text &= "FC temp start: " & MKGPX.metatata.extensions.FcTemperat & " °C" & vbNewLine
                        Case 2 ' fahrenheit
                            txtExtInfo.Text &= "FC temp start: " & CStr(Math.Round((1.8 * ToDouble(MKGPX.metatata.extensions.FcTemperat)) + 32, 1)) & " °F" & vbNewLine
                    End Select
                End If

                If MKGPX.metatata.extensions.FcTemperatEnd <> "" Then
                    Select Case UNIT
                        Case 0, 1 ' meters & feet
                            txtExtInfo.Text &= "FC temp end  : " & MKGPX.metatata.extensions.FcTemperatEnd & " °C" & vbNewLine
                        Case 2 ' fahrenheit
                            txtExtInfo.Text &= "FC temp end  : " & CStr(Math.Round((1.8 * ToDouble(MKGPX.metatata.extensions.FcTemperatEnd)) + 32, 1)) & " °F" & vbNewLine
                    End Select
                End If

                txtExtInfo.Text &= "GeoMag       : " & MKGPX.metatata.extensions.GeoMag & vbNewLine
                If MKGPX.metatata.extensions.Neutral <> "" Then txtExtInfo.Text &= "Neutral      : " & MKGPX.metatata.extensions.Neutral & vbNewLine
                If MKGPX.metatata.extensions.Kalibr <> "" Then txtExtInfo.Text &= "Calibration  : " & MKGPX.metatata.extensions.Kalibr & vbNewLine
                If MKGPX.metatata.extensions.BaroKompens <> "" Then txtExtInfo.Text &= "Baro compens.: " & MKGPX.metatata.extensions.BaroKompens & vbNewLine
                txtExtInfo.Text &= "MagSensor    : " & MKGPX.metatata.extensions.MagSensor & vbNewLine
                ' MaxAltitude, FlyRange and Descend are labelled in meters whatever UNIT is set
                ' to.
                txtExtInfo.Text &= "MaxAltitude  : " & MKGPX.metatata.extensions.MaxAltitude & " meters" & vbNewLine
                If MKGPX.metatata.extensions.FlyRange <> "" Then txtExtInfo.Text &= "Fly Range    : " & MKGPX.metatata.extensions.FlyRange & " meters" & vbNewLine
                If MKGPX.metatata.extensions.Descend <> "" Then txtExtInfo.Text &= "Descend Range: " & MKGPX.metatata.extensions.Descend & " meters" & vbNewLine

                If MKGPX.metatata.extensions.RotationRateLimiter <> "" Then txtExtInfo.Text &= "RotationLimit: " & MKGPX.metatata.extensions.RotationRateLimiter & vbNewLine
                txtExtInfo.Text &= "VarioFailsafe: " & MKGPX.metatata.extensions.VarioFailsafe & vbNewLine

                ' Last line, so it gets no trailing newline.
                txtExtInfo.Text &= "Bytes        : " & MKGPX.metatata.extensions.Bytes
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes a generic header, or the failing track number and message, then appends the full text
    ''' of lastfile read as UTF-8. If the file cannot be opened or read, the exception is swallowed
    ''' and only the header remains.
    ''' </summary>
    Private Sub ShowBadGPX(ByVal lastfile As String, ByVal line As Long, ByVal errormsg As String)

        txtStats.Text = "GPX file is not supported, empty or too corrupt!"
        ' A line of 0 or less keeps the generic message. A positive line replaces it rather than
        ' adding to it.
        If line > 0 Then
            txtStats.Text = "Track that caused Error: " & line & vbNewLine & "Error: " & errormsg
        End If


        txtStats.Text &= vbNewLine & vbNewLine
        Try
            ' FileShare.Read lets other readers keep or open the file while its contents are
            ' copied.
            Dim Native_File As New FileStream(lastfile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim nReaderGPX As New StreamReader(Native_File, System.Text.Encoding.UTF8)
            txtStats.Text &= nReaderGPX.ReadToEnd
            Native_File.Close()
            nReaderGPX.Close()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub TVLog_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TVLog.BeforeCheck
    End Sub

    ''' <summary>
    ''' Sets state on rootnode and then on every descendant through recursion. Each child is
    ''' assigned in the loop and again at the top of its own call. state is never changed here.
    ''' </summary>
    Private Sub CheckSubNodes(ByVal rootnode As TreeNode, ByRef state As Boolean)
        rootnode.Checked = state
        For Each node As TreeNode In rootnode.Nodes
            node.Checked = state
            If node.Nodes.Count > 0 Then
                Call CheckSubNodes(node, state)
            End If
        Next
    End Sub

    Private Sub TVLog_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TVLog.NodeMouseClick
        ' A click on the first root node ("Reload/Select...", index 0), outside summary mode, runs
        ' the directory menu handler directly, passing Nothing as its event args.
        If e.Node.Level = 0 And e.Node.Index < 1 And SummaryModeToolStripMenuItem.Checked = False Then
            SetLocalLogDirectroyToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one dated folder with a "GPX" subfolder was found. It clears
    ''' lastname and LogFiles first, so a failed call leaves no earlier results.
    ''' </summary>
    Public Function ParseLogDir(ByVal path As String) As Boolean
        lastname = ""
        TimerResetStatusText.Enabled = False
        tslblStatus.Text = "Parsing log directory"
        tsPb.Value = 0
        tsPb.Maximum = 100
        tsPb.Visible = True
        LogFiles = Nothing

        Try
            ' Retry tests the same path value again, so the loop ends only when that directory
            ' becomes reachable or Cancel returns False.
            While path = "" Or IO.Directory.Exists(path) = False
                TimerResetStatusText.Enabled = True
                If MsgBox("Can not access or find directory:" & vbNewLine & FBDlog.SelectedPath, MsgBoxStyle.RetryCancel, "MK GPXTool - Error") = MsgBoxResult.Cancel Then
                    Return False
                End If
            End While

            Dim di As New IO.DirectoryInfo(path)
            ' Ordering by name puts yyyyMMdd folders in date order, and LogFiles keeps that order.
            Dim aryDi As IO.DirectoryInfo() = di.GetDirectories("*.*").OrderBy(Function(d) d.Name).ToArray
            Dim di2 As IO.DirectoryInfo
            Dim c As Long = 0

            For Each di2 In aryDi
                ' c counts only the folders accepted so far, not the loop position. With 4
                ' subfolders and 2 accepted, the bar shows 100 / 4 × 2 = 50.
                tsPb.Value = (100 / aryDi.Length) * c
                If IO.Directory.Exists(di2.FullName & "\GPX") And IsDateDir(di2.FullName) = True Then
                    ' Grows the array by one per accepted folder, so c is both the count and the
                    ' index of the new entry.
                    ReDim Preserve LogFiles(CInt(c))
                    LogFiles(CInt(c)).dir = di2.Name

                    ' Files are sorted by their full path string.
                    Dim l() As String = IO.Directory.GetFiles(di2.FullName & "\GPX", "*.GPX").OrderBy(Function(f) f).ToArray
                    ' A folder with no GPX files gets one placeholder entry. AddNodes compares
                    ' against this exact text, so both strings must stay identical.
                    If l.Length = 0 Then
                        ReDim LogFiles(CInt(c)).logfile(0)
                        LogFiles(CInt(c)).logfile(0) = "No GPX files found!"
                    Else
                        ReDim LogFiles(CInt(c)).logfile(l.Length - 1)
                        For i As Integer = 0 To l.Length - 1
                            LogFiles(CInt(c)).logfile(i) = l(i)
                        Next
                    End If
                    c += 1
                End If
            Next

        Catch ex As Exception
            ' Any exception during the scan aborts it and returns False, and LogFiles may hold a
            ' partial list.
            MsgBox("A problem occured parsing the log directory, please check for consistency!" & vbNewLine & ex.Message.ToString, MsgBoxStyle.Critical, "MK GPXTool - Error")
            Return False
        End Try

        TimerResetStatusText.Enabled = True

        If LogFiles Is Nothing Then
            MsgBox("This directory does not contain any Date folders with GPX folders inside" & vbNewLine & vbNewLine & "Note: this is only for the log-directory from the SD card! (Does not work with log-directory from MikroKopter Tool!)", MsgBoxStyle.Information, "MK GPXTool - Error")
            Return False
        Else
            ' Clearing HasLoadedManual makes AddNodes and GetFirstYear read dates from the folder
            ' names again.
            HasLoadedManual = False
            Return True
        End If

    End Function

    Private Function IsDateDir(ByVal dirname As String) As Boolean
        ' Only the last path segment is checked. Names of exactly 8 characters, or longer names
        ' containing "_", have their first 8 characters read as yyyyMMdd. For example,
        ' "20230415_1" becomes "2023-04-15".
        dirname = IO.Path.GetFileName(dirname)
        If dirname.Length <> 8 Then
            If dirname.Contains("_") = False Or dirname.Length < 8 Then Return False
        End If

        ' Builds yyyy-MM-dd from the first eight characters for IsDate. An invalid name such as
        ' "20231345" becomes "2023-13-45", which is rejected.
        dirname = dirname.Substring(0, 4) & "-" & dirname.Substring(4, 2) & "-" & dirname.Substring(6, 2)
        If IsDate(dirname) = True Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds TVLog from LogFiles as a tree of year, month, day and log file. When LogFiles is
    ''' Nothing, only the reload node is left.
    ''' </summary>
    Public Sub UpdateTVLog()
        If LogFiles Is Nothing Then
            TVLog.Nodes.Clear()
            TVLog.Nodes.Add("0", "Reload/Select...", 0)
            Exit Sub
        End If

        Dim LastSelected As TreeNode = TVLog.SelectedNode

        ' isUpdatingTV stays True while the nodes are replaced and is cleared on both the normal
        ' and the error path.
        isUpdatingTV = True
        Try
            Dim c As Long
            ' Placeholder entries are counted too, so a folder without GPX files adds 1 to the log
            ' total.
            For Each l As _LOGDIR In LogFiles
                c += l.logfile.Length
            Next
            With TVLog
                .SuspendLayout()
                Me.pbReload.Visible = False
                TVLog.Nodes.Clear()

                ' Root keys are "0" for reload, "1" for All and "2" for year nodes. AddNodes adds
                ' month nodes keyed "3", day nodes keyed by folder name, and file nodes keyed by
                ' full path or "NOGPX".
                TVLog.Nodes.Add("0", "Reload/Select...", 0)
                TVLog.Nodes.Add("1", "All", 1, 1)
                Me.lblLogsStat.Text = LogFiles.Length & " dirs / " & c & " logs"
                Dim startyear As Integer = CInt(GetFirstYear)
                Dim NewNode As New TreeNode

                ' Runs from the earliest folder year up to the current year, so folders dated in a
                ' later year are not reached.
                For y As Integer = startyear To Now.Year
                    Dim containslogs As Boolean = False
                    ' Has 13 slots so months 1–12 index directly, and slot 0 stays empty.
                    Dim NewNodeArray(12) As TreeNode
                    For m As Integer = 1 To 12
                        NewNode = AddNodes(y, m)
                        If Not NewNode Is Nothing Then
                            NewNode.Tag = y
                            NewNodeArray(m) = NewNode
                            containslogs = True
                        End If
                    Next

                    If containslogs = True Then
                        ' The year node is added only when some month had logs. The month nodes
                        ' below then attach to Nodes(Count - 1), which is that newly added year
                        ' node.
                        TVLog.Nodes.Add("2", y.ToString, 1, 1)
                    End If

                    For m As Integer = 1 To 12
                        If Not NewNodeArray(m) Is Nothing Then TVLog.Nodes(TVLog.Nodes.Count - 1).Nodes.Add(NewNodeArray(m))
                    Next
                Next

                .ResumeLayout()
            End With

            isUpdatingTV = False
            Me.pbReload.Visible = True

            Try
                If LastSelected IsNot Nothing Then
                    If LastSelected.Text <> "select log directory" Then
                        ' Reselects by key, searching all levels and taking the first match. If
                        ' nothing matches, indexing (0) throws and the silent Catch leaves no
                        ' selection.
                        TVLog.SelectedNode = TVLog.Nodes.Find(LastSelected.Name, True)(0)
                        Application.DoEvents()
                        TVLog.SelectedNode.EnsureVisible()
                    End If
                End If
            Catch ex As Exception
            End Try

            Application.DoEvents()
        Catch ex As Exception
            MsgBox("Error while creating Treeview" & vbNewLine & "Error:" & vbNewLine & ex.Message.ToString, MsgBoxStyle.Critical, "MK GPXTool - Error")
        End Try

        Me.pbReload.Visible = True
        isUpdatingTV = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns a month node holding one day node per LogFiles entry in that year and month, each
    ''' with its file leaves. Returns Nothing when no entry matches. With HasLoadedManual set, every
    ''' entry is dated today.
    ''' </summary>
    Private Function AddNodes(ByVal year As Integer, ByVal month As Integer) As TreeNode
        Dim n As New TreeNode
        Dim foundlogs As Boolean = False
        ' The month number is shown without a leading zero, for example "4".
        n.Text = month
        n.ImageIndex = 1
        n.SelectedImageIndex = 1
        n.Name = "3"
        For x As Integer = 0 To LogFiles.Length - 1
            Dim y As String = ""
            If HasLoadedManual = False Then
                y = LogFiles(x).dir.Substring(0, 4)
            Else
                y = Now.Year
            End If
            ' The string y is compared with the Integer year by numeric conversion, so "2023"
            ' equals 2023.
            If y = year Then
                Dim m As String = ""
                If HasLoadedManual = False Then
                    m = LogFiles(x).dir.Substring(4, 2)
                Else
                    m = Now.Month
                End If
                If m = month Then
                    foundlogs = True

                    Dim d As String
                    If HasLoadedManual = False Then
                        d = LogFiles(x).dir.Substring(6, 2)
                    Else
                        d = Now.Day
                    End If

                    ' The string parts are converted to numbers, so folder "20230415" gives 15
                    ' April 2023.
                    Dim dn As New Date(y, m, d)
                    If LogFiles(x).dir.Contains("_") Then
                        ' For names with "_", the text after "yyyyMMdd_" is shown in brackets.
                        ' "20230415_1" shows the date in the current culture's short format
                        ' followed by "(1)".
                        n.Nodes.Add(LogFiles(x).dir, (dn.ToShortDateString & " (" & LogFiles(x).dir.Substring(9)) & ")", 1, 1)
                    Else
                        n.Nodes.Add(LogFiles(x).dir, dn.ToShortDateString, 1, 1)
                    End If

                    For lf As Integer = 0 To LogFiles(x).logfile.Length - 1
                        If HasLoadedManual = False Then
                            ' The placeholder leaf uses key "NOGPX" and image 2 in both states.
                            ' Real files are keyed by full path and labelled with the file name,
                            ' without extension and with "GPS" removed, so "GPS00012.GPX" shows
                            ' "00012".
                            If LogFiles(x).logfile(lf) = "No GPX files found!" Then
                                ' lastname is left holding the key of the last file leaf added
                                ' across all calls.
                                lastname = "NOGPX"
                                n.Nodes(n.Nodes.Count - 1).Nodes.Add(lastname, "No GPX files found!", 2, 2)
                            Else
                                lastname = LogFiles(x).logfile(lf)
                                n.Nodes(n.Nodes.Count - 1).Nodes.Add(lastname, IO.Path.GetFileNameWithoutExtension(LogFiles(x).logfile(lf)).Replace("GPS", ""), 2, 3)
                            End If
                        Else
                            lastname = LogFiles(0).logfile(lf)
                            n.Nodes(n.Nodes.Count - 1).Nodes.Add(lastname, IO.Path.GetFileNameWithoutExtension(LogFiles(x).logfile(lf)).Replace("GPS", ""), 2, 3)
                        End If
                    Next

                End If
            End If
        Next

        If foundlogs = False Then
            Return Nothing
        Else
            Return n
        End If

    End Function

    ''' <summary>
    ''' Returns the smallest year among the LogFiles entries, starting from 9999. For folders
    ''' "20210101" and "20190505" the result is "2019". With HasLoadedManual set it is the current
    ''' year, returned as a string that the caller converts back.
    ''' </summary>
    Private Function GetFirstYear() As String
        Dim y As Integer = 9999
        For x As Integer = 0 To LogFiles.Length - 1
            Dim dir As String = ""
            If HasLoadedManual = False Then
                dir = LogFiles(x).dir.Substring(0, 4)
            Else
                dir = Now.Year
            End If
            If CDbl(dir) < y Then
                y = CInt(dir)
            End If
        Next

        Return CStr(y)

    End Function

End Class
