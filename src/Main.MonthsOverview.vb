' Reads GPX flight logs from subfolders of the chosen log directory and writes a per-file report
' and a grand total of flight time into txtStats. ShowTimesOfMonths walks each subfolder whose
' name starts with the given prefix, opens every GPX file in its GPX folder, takes the takeoff
' time, position and altitude from the file's head and the landing time from its tail, then sums
' the durations. gStrHeaderOfLine pulls quoted attribute values out of a trkpt line for that scan.
' The LogDirsParsing flag is set at the start and checked after each file, so if it is cleared
' while DoEvents runs other events, the scan stops after the current file. Output is either plain
' text or semicolon-separated rows under a header written once.
Option Explicit On
Imports System.IO

Imports System.Text


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The pattern is a name prefix: with "AB", folders "AB1" and "AB2" match but "XAB" does not.
    ''' Nothing is done while a manual log is loaded or when flight-time calculation is switched
    ''' off.
    ''' </summary>
    Private Sub ShowTimesOfMonths(ByVal pattern As String)

        ' dynamic display of time 
        Dim totaltimesecs As Long
        Dim fsize As String
        Dim TakeoffDate As Date
        Dim TouchdownDate As Date
        Dim TotalFlightTimeInSecs As Long
        Dim TotalNumberOfFiles As Long
        Dim ShowHeaders As Boolean
        Dim UnitX As String
        Dim NumberOfProblems As Long
        Dim TakeOffLongi As String
        Dim TakeOffLatti As String
        Dim TakeOffAltit As String

        If HasLoadedManual = True Then Return
        If tsmCalculateFlightTimes.Checked = False Then Return

        LogDirsParsing = True

        txtExtInfo.Clear()
        txtStats.Clear()

        Dim di As DirectoryInfo = New DirectoryInfo(FBDlog.SelectedPath & "\")

        txtStats.Text = "Log directories: " & vbCrLf & FBDlog.SelectedPath & "\" & pattern & "*" & vbCrLf & vbCrLf

        TimerResetStatusText.Enabled = False
        tslblStatus.Text = "Parsing directories..."
        tsPb.Style = ProgressBarStyle.Marquee
        tsPb.Visible = True

        Application.DoEvents()

        ' Folders are sorted by name, so the report order does not depend on how the file system
        ' lists them.
        Dim dirs() As DirectoryInfo = di.GetDirectories(pattern & "*").OrderBy(Function(d) d.Name).ToArray

        ShowHeaders = False
        ' Any UNIT value other than 0, 1 or 2 leaves UnitX empty, so the altitude header then
        ' shows no unit.
        Select Case UNIT
            Case 0, 1
                UnitX = "(m)"
            Case 2
                UnitX = "(ft)"
        End Select

        For Each logDir As DirectoryInfo In dirs

            ' A folder without a GPX subfolder counts as one problem and is skipped entirely.
            If Directory.Exists(logDir.FullName & "\GPX") = False Then
                txtStats.Text = txtStats.Text & "Warning: " & logDir.FullName.Replace(FBDlog.SelectedPath, "..") & " has no GPX folder!" & vbCrLf
                NumberOfProblems = NumberOfProblems + 1
            Else

                Dim ddi As DirectoryInfo = New DirectoryInfo(logDir.FullName & "\GPX")

                Dim fi() As FileInfo = ddi.GetFiles("*.GPX").OrderBy(Function(f) f.Name).ToArray
                If fi.Length = 0 Then
                    txtStats.Text = txtStats.Text & "Warning: " & logDir.FullName.Replace(FBDlog.SelectedPath, "..") & "\GPX has no logs!" & vbCrLf
                    NumberOfProblems = NumberOfProblems + 1
                End If

                For Each flight As System.IO.FileInfo In fi

                    ' The comparisons are strict: 2,621,440 bytes gives "2.5 MB", 1536 gives "1.5
                    ' KB", and exactly 1024 gives "1024 Bytes".
                    If flight.Length > 1048576 Then
                        fsize = Math.Round(flight.Length / 1024 / 1024, 2) & " MB"

                    ElseIf flight.Length > 1024 Then
                        fsize = Math.Round(flight.Length / 1024, 2) & " KB"

                    Else
                        fsize = flight.Length & " Bytes"
                    End If

                    TakeOffLongi = "N/A"
                    TakeOffLatti = "N/A"
                    TakeOffAltit = "N/A"
                    ' Both dates start at MinValue, so a log with no <time> before its first
                    ' <ele_raw> gets a duration of 0 and adds nothing to the total.
                    TakeoffDate = Date.MinValue
                    TouchdownDate = Date.MinValue


                    Dim LogStream As FileStream = New FileStream(flight.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim LogReader As StreamReader = New StreamReader(LogStream, System.Text.Encoding.UTF8)

                    Dim LineIndex As Long
                    Try

                        Application.DoEvents()

                        ' Splitting on CR and LF separately with empty entries removed handles
                        ' CRLF, LF or CR endings alike. Tags are matched with StartsWith, so an
                        ' indented tag line is not recognised.
                        Dim lines() As String = LogReader.ReadToEnd().Split(Environment.NewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                        ' Only the first 121 lines (all of a shorter file) are scanned, and the loop
                        ' stops at the first <ele_raw>. The position and time kept are the last
                        ' ones seen before it.
                        For LineIndex = 0 To Math.Min(120, lines.Length - 1)
                            If lines(LineIndex).StartsWith("<trkpt") Then
                                ' For a line like <trkpt lat="47.1" lon="8.5">, this gives "47.1"
                                ' and "8.5", with the quotes removed.
                                TakeOffLatti = gStrHeaderOfLine("lat=", " lon=", lines(LineIndex))
                                TakeOffLongi = gStrHeaderOfLine("lon=", ">", lines(LineIndex))

                            End If


                            ' CDate parses with the current culture. A text it cannot read throws,
                            ' and the catch below ends the scan of this file.
                            If lines(LineIndex).StartsWith("<time>") Then TakeoffDate = CDate(lines(LineIndex).Replace("<time>", "").Replace("</time>", ""))

                            If lines(LineIndex).StartsWith("<ele_raw>") Then

                                TakeOffAltit = ToDouble(lines(LineIndex).Replace("ele_raw", "").Replace("<", "").Replace("/", "").Replace(">", ""))
                                ' Feet are derived from metres: 100 m becomes 328.083 ft.
                                If UNIT = 2 Then TakeOffAltit = Math.Round(CDbl(TakeOffAltit) * 3.28083, 3)
                                Exit For
                            End If
                        Next

                        ' Searching backwards finds the last <time> in the file. Index 0 is never
                        ' checked.
                        For i = lines.Length - 1 To 1 Step -1
                            If lines(i).StartsWith("<time>") Then
                                TouchdownDate = CDate(lines(i).Replace("<time>", "").Replace("</time>", ""))
                                Exit For
                            End If
                        Next

                        ' A file is counted only when both scans finished without an exception.
                        TotalNumberOfFiles = TotalNumberOfFiles + 1

                        LogReader.Close()
                        LogStream.Close()

                        ' Leaving here skips the totals, so a stopped scan shows only the rows
                        ' written so far.
                        If LogDirsParsing = False Then
                            tsPb.Visible = False
                            TimerResetStatusText.Enabled = True
                            Exit Sub
                        End If

                    Catch ex As Exception

                        ' After a read or parse error, the file is still reported below, using
                        ' whatever values were gathered before the failure.
                        LogReader.Close()
                        LogStream.Close()

                    End Try

                    ' For example, 10:00:00 to 10:12:30 gives 750 secs. Without a takeoff time the
                    ' log adds nothing.
                    totaltimesecs = If(TakeoffDate = Date.MinValue, 0, DateDiff(DateInterval.Second, TakeoffDate, TouchdownDate))
                    TotalFlightTimeInSecs = TotalFlightTimeInSecs + totaltimesecs

                    If TakeoffDate = Date.MinValue Then
                        txtStats.Text = txtStats.Text & "Warning: " & flight.FullName.Replace(FBDlog.SelectedPath, "..") _
                        & " - No GPS Time found!  / " & fsize & vbCrLf
                        NumberOfProblems = NumberOfProblems + 1

                    Else

                        ' Plain mode shows the duration both in seconds and as a TimeSpan. CSV
                        ' mode writes one field per value.
                        If tsmOutputcsv.Checked = False Then
                            txtStats.Text = txtStats.Text & flight.Name & " - " & CStr(TakeoffDate) _
                            & " (" & CStr(totaltimesecs) & " secs, " & TimeSpan.FromSeconds(totaltimesecs).ToString & ") " & fsize & vbCrLf
                        Else

                            ' ShowHeaders makes the header appear once, just before the first CSV
                            ' row of the whole run.
                            If ShowHeaders = False Then
                                txtStats.Text = txtStats.Text _
                                & "Filename;Date;Takeoff time;Landing time;Flight time;Takeoff Lon;Takeoff Lat;Takeoff Alt" & UnitX & ";File size" & vbCrLf
                                ShowHeaders = True

                            End If

                            ' The last field is the raw byte count rather than fsize, so that
                            ' column stays numeric.
                            txtStats.Text = txtStats.Text & flight.Name & ";" & TakeoffDate.ToShortDateString & ";" & TakeoffDate.ToLongTimeString & ";" _
                            & TouchdownDate.ToLongTimeString & ";" _
                            & TimeSpan.FromSeconds(totaltimesecs).ToString _
                            & ";" & TakeOffLongi & ";" & TakeOffLatti & ";" & TakeOffAltit _
                            & ";" & flight.Length _
                            & vbCrLf

                        End If

                    End If

                    ' The caret is moved to the end so the box scrolls to the newest line while
                    ' DoEvents repaints it.
                    txtStats.SelectionStart = txtStats.Text.Length
                    txtStats.ScrollToCaret()
                    Application.DoEvents()

                Next
            End If

        Next

        ' Clearing the flag marks the scan as finished.
        LogDirsParsing = False


        ' Minutes and seconds are joined with a dot, and seconds are not zero-padded: 750 secs
        ' shows "12.30 min", while 605 secs shows "10.5 min".
        txtStats.Text = txtStats.Text _
        & vbCrLf & "Total Flight Time: " _
        & CStr(TotalFlightTimeInSecs) & " secs / " _
        & Math.Truncate(TimeSpan.FromSeconds(TotalFlightTimeInSecs).TotalMinutes) & "." _
        & TimeSpan.FromSeconds(TotalFlightTimeInSecs).Seconds _
        & " min / " _
        & TimeSpan.FromSeconds(TotalFlightTimeInSecs).ToString _
        & " (" & TotalNumberOfFiles & " files)"

        ' The count of problems covers missing folders, empty GPX folders and files without a
        ' takeoff time.
        If NumberOfProblems > 1 Then
            txtStats.Text = txtStats.Text & vbCrLf & NumberOfProblems & " problems found!"
        ElseIf NumberOfProblems > 0 Then
            txtStats.Text = txtStats.Text & vbCrLf & "1 problem found!"

        End If

        txtStats.Text = txtStats.Text & vbCrLf & vbCrLf & _
        "(Time values are converted from UTC to local time and representing the time when a logfile has been started)"

        txtStats.SelectionStart = txtStats.Text.Length
        txtStats.ScrollToCaret()
        Application.DoEvents()
        tsPb.Visible = False
        TimerResetStatusText.Enabled = True

    End Sub

    ''' <summary>
    ''' lEnd is still 0 here, so the first marker is searched from the line's start. The result is
    ''' the text between the first sstart and the next send, with quotes removed. It is empty when
    ''' either marker is missing. For example, "lon=" and "&gt;" on &lt;trkpt lat="1" lon="2"&gt;
    ''' give "2".
    ''' </summary>
    Private Function gStrHeaderOfLine(ByRef sstart As String, ByRef send As String, ByVal line As String) As String

        Dim lStart As Integer, lEnd As Integer
        Dim sHeader As String

        lStart = line.IndexOf(sstart, lEnd)
        If lStart = -1 Then
            gStrHeaderOfLine = ""
            Exit Function
        End If

        lEnd = line.IndexOf(send, lStart)
        If lEnd = -1 Then
            gStrHeaderOfLine = ""
        Else
            sHeader = line.Substring(lStart + Len(sstart), lEnd - lStart - Len(sstart)).Replace("""", "")
            If sHeader = "" Then
                gStrHeaderOfLine = ""
            Else
                gStrHeaderOfLine = sHeader
            End If
        End If
    End Function

End Class
