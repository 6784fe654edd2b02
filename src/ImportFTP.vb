Imports System.IO

''' <summary>
''' A form that mirrors the GPX and KML logs under /LOG on an FTP server into date directories below
''' the folder chosen in Main.FBDlog. One FtpClient is shared by the click handler and by the
''' listing and download helpers, which may replace it when they reconnect.
''' </summary>
Public Class ImportFTP


    ''' <summary>
    ''' Holds a remote file name and the size the listing reported for it. For GPX files, that size
    ''' is compared with the local file length to decide whether to download again.
    ''' </summary>
    Structure LogFile
        Dim Filename As String
        Dim Size As Long
    End Structure

    ''' <summary>
    ''' One entry per remote /LOG subdirectory. LogFile holds its GPX listing and KMLFile its KML
    ''' listing. Both are filled only for directories scanned from startIndex onward.
    ''' </summary>
    Structure SDDirs
        Dim DirectoryName As String
        Dim LogFile() As LogFile
        Dim KMLFile() As LogFile
    End Structure

    Public FTPRetry As Integer

    Private _stLocalFile As String
    Private _stRemoteFile As String
    ''' <summary>
    ''' Rebuilt on every synchronization and sized to the sorted /LOG listing.
    ''' </summary>
    Private _SDDirs() As SDDirs


    ''' <summary>
    ''' Set to the remote size just before each transfer starts.
    ''' </summary>
    Public currentFileSize As Long

    ''' <summary>
    ''' Created in btnImport_Click and replaced by GetFileFromFTP and GetFTPDirectory when they
    ''' reconnect after an error. Each exit path of btnImport_Click closes it and sets it to
    ''' Nothing.
    ''' </summary>
    Dim objFTPClient As FTP.FtpClient = Nothing

    ''' <summary>
    ''' The button's caption doubles as the run state, so one button both starts and aborts. A run
    ''' connects, lists /LOG, sorts the directories by date prefix and skips those older than the
    ''' newest one that already has a local GPX folder. For each remaining directory it downloads
    ''' missing or size-mismatched GPX files and missing KML files, then refreshes Main's log view.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim dateDirsCreated As Integer

        Dim warnings As String
        Dim todir As String = Main.FBDlog.SelectedPath


        ' This click can arrive during a run because the loop calls DoEvents. It only sets abort
        ' and disables the button; the running loop sees abort at its next check and jumps to
        ' aborted, which re-enables the button.
        If btnImport.Text = "Abort synchronization!" Then
            Me.UseWaitCursor = True
            abort = True
            btnImport.Enabled = False
            Application.DoEvents()
            Exit Sub
        End If
        lblGPXKMLDirsCreated.Text = "GPX/KML directories created: 0 / 0"
        lblDirs.Text = "Date directories created: 0"
        lblLogs.Text = "GPX/KML files copied: 0 / 0"
        abort = False
        btnImport.Text = "Abort synchronization!"

        objFTPClient = New FTP.FtpClient
        objFTPClient.Host = txtIP.Text
        objFTPClient.Port = txtPort.Text
        objFTPClient.Username = txtUserName.Text
        objFTPClient.Password = txtPassword.Text

        lblStatus.Text = "Connecting to Server..."
        pBar.Style = ProgressBarStyle.Marquee
        pBar.Visible = True

        Application.DoEvents()

        ' A failed connect leaves the status as "... Error" and ends the run through failed.
        Try
            objFTPClient.Open()
        Catch ex As Exception
            lblStatus.Text &= " Error"
            GoTo failed
        End Try

        Application.DoEvents()

        'GET LOGS

        Dim ftpdirs As FTPdirectory = Nothing

        lblStatus.Text = "Getting directories in 'LOG'..."

        Application.DoEvents()
        Dim emptydirs As Integer = 0
        Dim KMLnotFound As Integer = 0

        ' GetFTPDirectory returns Nothing once abort is set, so abort is tested right after each
        ' listing call before ftpdirs.Count is touched.
        If abort Then GoTo aborted

        ftpdirs = GetFTPDirectory("/LOG")

        If abort Then GoTo aborted

        If ftpdirs.Count = 0 Then
            lblStatus.Text &= " no directories found!"
            pBar.Visible = False
            objFTPClient.CloseConnection()
            btnImport.Text = "Start synchronization"
            Exit Sub
        End If

        'Sort the directories befor starting
        For dircount As Integer = 0 To ftpdirs.Count - 2
            For dirsort As Integer = dircount + 1 To ftpdirs.Count - 1
                ' Exchange sort on the text before the first underscore, compared as strings. For
                ' example, "20120305_2" before "20120301_1" compares "20120305" > "20120301", so
                ' the two are swapped.
                If getDateDirOnly(ftpdirs(dircount).Filename) > getDateDirOnly(ftpdirs(dirsort).Filename) Then
                    Dim swapInfo As FTPfileInfo = ftpdirs(dircount)
                    ftpdirs(dircount) = ftpdirs(dirsort)
                    ftpdirs(dirsort) = swapInfo
                End If
            Next
        Next

        lblStatus.Text &= " found " & ftpdirs.Count & " directories"

        ' Count is at least 1 here, because an empty listing already returned above.
        ReDim _SDDirs(ftpdirs.Count - 1)

        For s As Integer = 0 To ftpdirs.Count - 1
            _SDDirs(s).DirectoryName = ftpdirs(s).Filename
        Next

        dateDirsCreated = 0
        Dim copiedgpx As Integer = 0
        Dim copiedkml As Integer = 0


        Dim GPXDirsCreated As Integer = 0
        Dim KMLDirsCreated As Integer = 0
        Dim startIndex As Integer
        'OPTIMIZE
        '===========================================================================================================================
        'find the last folder with GPX dir, if exists, this is the last downloaded session, so no need to scan
        For x = UBound(_SDDirs) To 0 Step -1
            ' Walks backwards, so startIndex becomes the last sorted directory that already has a
            ' local GPX folder. That directory is rescanned in case it was left incomplete, and
            ' earlier ones are skipped. If none exists, startIndex keeps its default of 0 and
            ' every directory is scanned.
            If Directory.Exists(todir & "\" & _SDDirs(x).DirectoryName & "\GPX\") Then
                startIndex = x
                Exit For
            End If
        Next
        '===========================================================================================================================
        For dirnumber As Integer = startIndex To UBound(_SDDirs)
            pBar.Visible = True
            pBar.Style = ProgressBarStyle.Marquee
            lblStatus.Text = "Parsing directory: /LOG/" & _SDDirs(dirnumber).DirectoryName & "/GPX/"

            If abort Then GoTo aborted

            ftpdirs = GetFTPDirectory("/LOG/" & _SDDirs(dirnumber).DirectoryName & "/GPX/")

            If abort Then GoTo aborted

            ' For an empty listing this is ReDim to -1, which gives an empty array, so the fill
            ' loop below does nothing.
            ReDim _SDDirs(dirnumber).LogFile(ftpdirs.Count - 1)

            For x As Integer = 0 To ftpdirs.Count - 1
                _SDDirs(dirnumber).LogFile(x).Filename = ftpdirs(x).Filename
                _SDDirs(dirnumber).LogFile(x).Size = ftpdirs(x).Size

            Next

            'CHECKS IF DIR IS EMPTY and get KML position then Copy files
            If ftpdirs.Count = 0 Then

                ' An empty GPX directory adds to the warning count, and its KML directory is not
                ' listed at all.
                emptydirs += 1
            Else
                Application.DoEvents()

                'Scans files for GPX
                For fileIndex As Integer = 0 To ftpdirs.Count - 1
                    Dim localSize As Long
                    ' The existing local length feeds the size test below, so a partial or changed
                    ' copy is detected.
                    If File.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\" & _SDDirs(dirnumber).LogFile(fileIndex).Filename) Then
                        Dim fi As New FileInfo(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\" & _SDDirs(dirnumber).LogFile(fileIndex).Filename)
                        localSize = fi.Length
                    End If

                    ' Counted here because CreateDirectory on the GPX path below also creates the
                    ' missing date directory.
                    If Not Directory.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName) Then
                        dateDirsCreated += 1
                        lblDirs.Text = "Date directories created: " & dateDirsCreated
                    End If

                    ' Download when the file is missing or its size differs. For example, remote
                    ' 20480 bytes against a local 10240 left by an interrupted transfer triggers a
                    ' new download.
                    If Not File.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\" & _SDDirs(dirnumber).LogFile(fileIndex).Filename) _
                    Or Not localSize = _SDDirs(dirnumber).LogFile(fileIndex).Size Then
                        'if not exists or different sizes then copy
                        Application.DoEvents()
                        Try
                            If Not Directory.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\") Then
                                Directory.CreateDirectory(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\")
                                GPXDirsCreated += 1
                                lblGPXKMLDirsCreated.Text = "GPX/KML directories created: " & GPXDirsCreated & " / " & KMLDirsCreated
                            End If
                            ' The KML folder is created alongside the GPX folder so the KML
                            ' downloads later in this pass have a target.
                            If Not Directory.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\KML\") Then
                                Directory.CreateDirectory(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\KML\")
                                KMLDirsCreated += 1
                                lblGPXKMLDirsCreated.Text = "GPX/KML directories created: " & GPXDirsCreated & " / " & KMLDirsCreated
                            End If

                        Catch ex As Exception
                            ' Failing to create a directory ends the whole run through failed
                            ' rather than skipping the file.
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error trying to create directory")
                            GoTo failed
                        End Try

                        If abort Then GoTo aborted
                        lblStatus.Text = "Requesting file: " & _SDDirs(dirnumber).DirectoryName & "\GPX\" & _SDDirs(dirnumber).LogFile(fileIndex).Filename & " (" & Math.Round(_SDDirs(dirnumber).LogFile(fileIndex).Size / 1024, 2) & " KB)"
                        Application.DoEvents()
                        ' GetFileFromFTP handles retries and the Retry/Cancel prompt itself.
                        ' FTPSuccess is read afterwards to decide whether the file counts as
                        ' copied.
                        GetFileFromFTP(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\GPX\" & _SDDirs(dirnumber).LogFile(fileIndex).Filename, "/LOG/" & _SDDirs(dirnumber).DirectoryName & "/GPX/" & _SDDirs(dirnumber).LogFile(fileIndex).Filename, _SDDirs(dirnumber).LogFile(fileIndex).Size)

                        If FTPSuccess Then copiedgpx += 1
                        lblLogs.Text = "GPX/KML files copied: " & copiedgpx & " / " & copiedkml

                    End If
                    'FOR KML =========================================================================================================
                Next
                lblStatus.Text = "Parsing directory: " & _SDDirs(dirnumber).DirectoryName & "/KML/"
                pBar.Style = ProgressBarStyle.Marquee

                Application.DoEvents()

                If abort Then GoTo aborted

                ' The KML directory is listed only when the GPX directory of the same date was not
                ' empty.
                ftpdirs = GetFTPDirectory("/LOG/" & _SDDirs(dirnumber).DirectoryName & "/KML/")

                If abort Then GoTo aborted

                ReDim _SDDirs(dirnumber).KMLFile(ftpdirs.Count - 1)

                For x As Integer = 0 To ftpdirs.Count - 1
                    _SDDirs(dirnumber).KMLFile(x).Filename = ftpdirs(x).Filename
                    _SDDirs(dirnumber).KMLFile(x).Size = ftpdirs(x).Size
                Next

                'CHECKS IF DIR IS EMPTY and get KML position then Copy files
                If ftpdirs.Count = 0 Then

                    emptydirs += 1
                Else
                    '######################################################################################################################
                    'Scans files for KML
                    Application.DoEvents()
                    For fileIndex As Integer = 0 To ftpdirs.Count - 1
                        ' KML files are fetched only when missing locally; their sizes are not
                        ' compared as GPX sizes are.
                        If Not File.Exists(todir & "\" & _SDDirs(dirnumber).DirectoryName & "\KML\" & _SDDirs(dirnumber).KMLFile(fileIndex).Filename) Then
                            If abort Then GoTo aborted
                            lblStatus.Text = "Requesting file: " & _SDDirs(dirnumber).DirectoryName & "/KML/" & _SDDirs(dirnumber).KMLFile(fileIndex).Filename & " (" & Math.Round(_SDDirs(dirnumber).KMLFile(fileIndex).Size / 1024, 2) & " KB)"
                            GetFileFromFTP(todir & "\" & _SDDirs(dirnumber).DirectoryName & "/KML/" & _SDDirs(dirnumber).KMLFile(fileIndex).Filename, "/LOG/" & _SDDirs(dirnumber).DirectoryName & "/KML/" & _SDDirs(dirnumber).KMLFile(fileIndex).Filename, _SDDirs(dirnumber).KMLFile(fileIndex).Size)
                            If FTPSuccess Then copiedkml += 1
                            lblLogs.Text = "GPX/KML files copied: " & copiedgpx & " / " & copiedkml
                            Application.DoEvents()
                        End If
                    Next

                    Application.DoEvents()
                    '######################################################################################################################
                End If


            End If
        Next

        pBar.Visible = False
        btnImport.Text = "Start synchronization"
        warnings = ""

        ' emptydirs counts both empty GPX and empty KML directories. Any warning text switches the
        ' final status to "completed with errors" and shows a message box.
        If KMLnotFound > 0 Or emptydirs > 0 Then
            If emptydirs > 0 Then warnings &= vbCrLf & vbCrLf & "Warning! Found " & emptydirs & " empty GPS folder(s)"
            If KMLnotFound > 0 Then warnings &= " and" & vbCrLf & KMLnotFound & " KML files not found!"
        End If
        If warnings = "" Then
            lblStatus.Text = "Synchronization succsessfully completed!"
        Else
            lblStatus.Text = "Synchronization completed with errors!"
            MsgBox(warnings, MsgBoxStyle.Information, "MK GPXTool - Information")
        End If

        Application.DoEvents()
        objFTPClient.CloseConnection()
        objFTPClient = Nothing
        ' Main rescans the target folder and refreshes its tree only on this normal completion
        ' path, not after failed or aborted.
        Main.ParseLogDir(todir)
        Main.UpdateTVLog()
        Exit Sub

' Reached from a failed connect or a directory-creation error. Any file fetched so far is kept.
failed:
        pBar.Visible = False
        objFTPClient.CloseConnection()
        objFTPClient = Nothing
        Me.UseWaitCursor = False
        btnImport.Text = "Start synchronization"
        Exit Sub

' Also reached when the user presses Cancel in a helper's retry dialog, because the helpers set
' abort and the loop's checks route here.
aborted:
        pBar.Visible = False
        objFTPClient.CloseConnection()
        objFTPClient = Nothing
        Me.UseWaitCursor = False
        btnImport.Enabled = True
        btnImport.Text = "Start synchronization"
        abort = False
        lblStatus.Text = "Synchronization aborted"
        btnImport.Text = "Start synchronization"

        'DELETE ABORTED FILE
        If File.Exists(currentfile) And Not FTPSuccess Then
            Try 'Delete partially downloaded file if exists
                Kill(currentfile)
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns the text before the first underscore, or the whole name if there is none. For
    ''' example, "20120305_1" gives "20120305", and "20120305" comes back unchanged.
    ''' </summary>
    Private Function getDateDirOnly(ByVal dirinfo As String) As String
        If dirinfo.Contains("_") Then
            dirinfo = dirinfo.Substring(0, dirinfo.IndexOf("_"))
        End If
        getDateDirOnly = dirinfo
    End Function

    ''' <summary>
    ''' Replaces or appends to the status text and pumps messages so the label repaints during long
    ''' operations.
    ''' </summary>
    Public Sub msg(ByVal mesg As String, Optional ByVal append As Boolean = False)
        If append Then
            lblStatus.Text &= mesg
        Else
            lblStatus.Text = mesg
        End If

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Downloads one file with a user-driven retry loop. On an error, Retry discards the client,
    ''' reconnects with the form's current host, port and credentials, and jumps back to Dofile.
    ''' Cancel sets abort so the caller's checks end the run.
    ''' </summary>
    Private Sub GetFileFromFTP(ByVal localfile As String, ByVal remotefile As String, ByVal remotefilesize As Long)


        Dim ErrorOccured As Boolean = False

Dofile:
        If abort Then GoTo fim

        pBar.Style = ProgressBarStyle.Marquee
        ' Moving Value to Maximum and then back to Minimum resets the bar before each attempt.
        pBar.Value = pBar.Maximum
        pBar.Value = pBar.Minimum
        Application.DoEvents()

        If ErrorOccured Then
            Application.DoEvents()
            Try
                objFTPClient = New FTP.FtpClient
                objFTPClient.Host = txtIP.Text
                objFTPClient.Port = txtPort.Text
                objFTPClient.Username = txtUserName.Text
                objFTPClient.Password = txtPassword.Text
                objFTPClient.Open()
            Catch ex As Exception
                pBar.Visible = False
                Dim answer As DialogResult = MsgBox(ex.Message, MsgBoxStyle.RetryCancel, "MK GPXTool - Error logging in")
                If answer = DialogResult.Cancel Then
                    abort = True
                    Exit Sub
                Else
                    ' Open failed on the newly created client, so that client is closed and
                    ' dropped before the next attempt builds another.
                    objFTPClient.CloseConnection()
                    objFTPClient = Nothing
                    ErrorOccured = True
                    GoTo Dofile
                End If
            End Try
            Application.DoEvents()
        End If
        If abort Then GoTo fim

        ' Recorded before the transfer so the aborted path in btnImport_Click knows which partial
        ' file to remove.
        currentfile = localfile

        currentFileSize = remotefilesize
        pBar.Visible = True

        Try
            objFTPClient.ReceiveFile(localfile, remotefile, FTP.TransferMode.Binary, False)
        Catch ex As Exception
            pBar.Visible = False
            Dim answer As DialogResult = MsgBox(ex.Message, MsgBoxStyle.RetryCancel, "MK GPXTool - Error downloading from FTP")
            If answer = DialogResult.Cancel Then
                abort = True
                Exit Sub
            Else
                objFTPClient.CloseConnection()
                objFTPClient = Nothing
                ErrorOccured = True
                GoTo Dofile
            End If
        End Try
fim:
        If abort Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Lists a remote directory using the same Retry/Cancel reconnect loop as GetFileFromFTP. It
    ''' returns Nothing when abort is set or the user cancels, so callers test abort before using
    ''' the result.
    ''' </summary>
    Private Function GetFTPDirectory(ByVal remotedir As String) As FTPdirectory
        Dim ErrorOcurred As Boolean = False
reentrahere:
        If abort Then
            Return Nothing
        End If

        If ErrorOcurred Then
            Application.DoEvents()
            Try
                objFTPClient = New FTP.FtpClient
                objFTPClient.Host = txtIP.Text
                objFTPClient.Port = txtPort.Text
                objFTPClient.Username = txtUserName.Text
                objFTPClient.Password = txtPassword.Text
                objFTPClient.Open()
            Catch ex As Exception
                pBar.Visible = False
                Dim answer As DialogResult = MsgBox(ex.Message, MsgBoxStyle.RetryCancel, "MK GPXTool - Error logging in")
                If answer = DialogResult.Cancel Then
                    abort = True
                    Return Nothing
                Else
                    objFTPClient.CloseConnection()
                    objFTPClient = Nothing
                    ErrorOcurred = True
                    GoTo reentrahere
                End If
            End Try
            Application.DoEvents()
        End If
        If abort Then
            Return Nothing
        End If

        Try

            ' Changes to the directory first, then lists it with an empty path, meaning the
            ' current directory.
            objFTPClient.SetCurrentDirectory(remotedir)
            Return objFTPClient.GetFileList("")
        Catch ex As Exception
            pBar.Visible = False
            Dim answer As DialogResult = MsgBox(ex.Message, MsgBoxStyle.RetryCancel, "MK GPXTool - Error getting directory")
            If answer = DialogResult.Cancel Then
                abort = True
                Return Nothing
            Else
                objFTPClient.CloseConnection()
                objFTPClient = Nothing
                ErrorOcurred = True
                GoTo reentrahere
            End If
        End Try
    End Function

    Private Sub ImportFTP_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing never disposes the form. When idle it is only hidden, so it can be shown again
        ' with its state; during a run the close request is ignored.
        e.Cancel = True
        If btnImport.Text = "Start synchronization" Then
            Me.Visible = False
        End If

    End Sub

    Private Sub ImportFTP_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        lblStatus.Text = "Press 'Start synchronization' to start!"

    End Sub

    ''' <summary>
    ''' Appends a timestamped line, adding a line break if it is missing. Outgoing entries get the
    ''' arrow marker.
    ''' </summary>
    Public Sub updatelog(ByVal msg As String, Optional ByVal directionOut As Boolean = True)
        If Not msg.EndsWith(vbCrLf) Then
            msg &= vbCrLf
        End If

        If directionOut Then
            teLog.Text &= TimeOfDay & " → " & msg
        Else

            teLog.Text &= TimeOfDay & " " & msg
        End If

        ' Clears the selection and moves the caret to the end, then scrolls so the newest line is
        ' visible.
        teLog.SelectionLength = 0

        Application.DoEvents()

        teLog.SelectionStart = Len(teLog.Text)
        teLog.ScrollToCaret()
    End Sub

    Private Sub btnClearLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearLog.Click
        teLog.Text = ""
    End Sub

End Class
