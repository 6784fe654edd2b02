' Builds a text summary across every log file checked in the TVLog tree. Each checked file is
' loaded in turn through LoadGPX into the shared MKGPX object. Its track points are folded into
' running minimum, maximum and sum values, and after the last file the averages are formed and
' written to txtStats in the units chosen by UNIT. The same button starts the run and, while it
' runs, cancels it: Application.DoEvents lets the second click through, and summloadabort is
' checked after each load. When the run ends or is cancelled, MKGPX is replaced by an empty _GPX
' and the tree, cursors and progress bar are restored.
Imports System.IO
Imports Ionic.Zip

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Flight summary
    Private Sub btnCalcSumm_Click(sender As System.Object, e As System.EventArgs) Handles btnCalcSumm.Click
        ' Counts checked files for which BadGPXFile was set after loading; it is subtracted from
        ' TotalCount in the header and the tab title.
        Dim BadGPXCounter As Long
        ' Number of checked file nodes, found in a first pass; it becomes the progress bar maximum
        ' and is passed to LoadGPX.
        Dim TotalCount As Long
        Dim PointCount As Long
        ' 1-based position of the file being loaded among the checked files, counted whether or
        ' not the file loads.
        Dim LogNumber As Long
        ' Counts only files whose points were all processed without an exception, so bad or
        ' failing files leave the progress bar short of its maximum.
        Dim ParsedCounter As Integer
        ' Maximums start at 0 and minimums at large values (set below), so the first point
        ' replaces a minimum; a maximum only moves if a value exceeds 0.
        Dim MaxHeight As Double
        Dim MinHeight As Double
        Dim AvgHeight As Double
        Dim FlightDistance As Double
        ' Barometric values stay in raw altimeter units here; the output turns them into metres by
        ' multiplying by 5/100, since one unit is 5 cm.
        Dim MinBaroHeight As Long
        Dim AvgBaroHeight As Long
        Dim MaxVSpeed As Long
        Dim MinVSpeed As Long
        Dim AvgVSpeed As Long
        Dim MaxTargetDist As Double
        Dim MinSat As String
        Dim MaxSat As String
        Dim AvgSat As String
        Dim MinVolt As String
        Dim MaxVolt As String
        Dim MaxCurr As Single
        Dim AvgCurr As Single
        Dim MinCurr As Single
        ' Per-motor arrays are indexed by motor number from 0 and sized to twelve slots below.
        Dim AvgMotorCurr() As Double
        Dim AvgMotorTemp() As Double
        Dim MinMotorCurr() As Double
        Dim MaxMotorCurr() As Double
        Dim MinMotorTemp() As Double
        Dim MaxMotorTemp() As Double
        Dim AvgWatt As Double
        Dim MinWatt As Double
        Dim MaxWatt As Double
        Dim MinMagnet As Integer
        Dim MaxMagnet As Integer
        Dim AvgMagnet As Long
        Dim MinMagnetInc As Double
        Dim MaxMagnetInc As Double
        Dim AvgMagnetInc As Double
        ' One counter per entry of ErrorCodesNaviStrings, indexed by the navi error code.
        Dim ErrorCodesNavi() As Integer
        ' Three counters, one for each flag bit tested per point.
        Dim FCFlagsCounter() As Integer
        Dim NCRangeLimitCounter As Integer
        Dim Watt As Double
        Dim DistLOS As Double
        Dim DistTarget As Double
        ' Becomes True with the first error line written, so the "Errors / warnings:" heading is
        ' printed only once.
        Dim ErrorStatus As Boolean
        ' StartDate starts far in the future and EndDate far in the past, so the first log to
        ' finish its loop replaces both; if none does, these values are printed.
        Dim StartDate As New DateTime(2300, 12, 31)
        Dim EndDate As New DateTime(1000, 12, 31)
        ' TimeSpent sums each log's span between its first and last point timestamps, so gaps
        ' between logs are not counted.
        Dim TimeSpent As Long
        Dim TimeSpentBatt As Long

        ' Sum of 3D segment lengths, where FlightDistance sums ground distance only.
        Dim FlightDistanceWithAlt As Double
        ' Always 0 here, so each log is processed from its first point.
        Dim ActualTrackIndex As Long
        Dim LastGoodGPSIndex As Long
        Dim ActualTrack As Long

        ' Raw elevation statistics; points with a raw value of 0 are left out of them.
        Dim MaxElevationRaw As Double
        Dim MinElevationRaw As Double
        Dim AvgElevationRaw As Double
        ' Sum over all logs of the capacity used in each log.
        Dim MaxCapacity As Long
        Dim MaxFC_I2C_ErrorCounter As Long
        Dim MaxFC_SPI_ErrorCounter As Long

        ' A click while a run is active only sets the abort flag; the running loop sees it after
        ' its current LoadGPX call returns.
        If btnCalcSumm.Text = "Cancel" Then
            summloadabort = True
            btnCalcSumm.Enabled = False
            btnCalcSumm.Text = "Please wait..."
            ' Lets the new label paint before this nested click returns to the running handler.
            Application.DoEvents()
            Exit Sub
        End If

        'Find how many logs are checked
        For YearI As Integer = 0 To TVLog.Nodes.Count - 1
            ' Only nodes at the fourth level are counted; a checked node at a higher level adds
            ' nothing.
            For MonthI As Integer = 0 To TVLog.Nodes(YearI).Nodes.Count - 1
                For DayI As Integer = 0 To TVLog.Nodes(YearI).Nodes(MonthI).Nodes.Count - 1
                    For FileI As Integer = 0 To TVLog.Nodes(YearI).Nodes(MonthI).Nodes(DayI).Nodes.Count - 1
                        If TVLog.Nodes(YearI).Nodes(MonthI).Nodes(DayI).Nodes(FileI).Checked Then TotalCount = TotalCount + 1
                    Next
                Next
            Next
        Next
        ' With nothing checked, return before any control is changed, so the button keeps its
        ' label.
        If TotalCount = 0 Then Exit Sub


        ' From here on a click on this button takes the cancel branch above.
        btnCalcSumm.Text = "Cancel"

        ' The tree is disabled so the checked set cannot change while DoEvents processes events;
        ' the second pass must find the same nodes counted here.
        TVLog.Enabled = False
        TVLog.Cursor = Cursors.WaitCursor
        SplitContainer1.Cursor = Cursors.WaitCursor

        ' Stays enabled so the user can click it to cancel.
        btnCalcSumm.Enabled = True

        Application.DoEvents()

        'Set up status display
        tsPb.Maximum = TotalCount
        ' Progress counts whole files, from 0 to TotalCount.
        tsPb.Value = 0
        tsPb.Style = ProgressBarStyle.Continuous
        tsPb.Visible = True
        tslblStatus.Text = "Parsing logs..."
        ' Cleared so the dash line under the header is sized from the header alone.
        txtStats.Clear()

        'Set basic values
        MaxHeight = 0
        MaxSpeed = 0
        ' Start values for the minimums that any real reading is smaller than; MaxBaroHeight and
        ' MaxSpeed are not declared in this method and are reset here for each run.
        MinHeight = 1000000000000000000
        MaxBaroHeight = 0
        MinBaroHeight = 999999999999999999
        MaxTargetDist = 0
        ' Satellite and voltage extremes are kept as strings, starting from these text values.
        MaxSat = "0"
        MinSat = "255"
        AvgSat = "0"
        MinVolt = "99999"
        MaxVolt = "0"
        MinCurr = 99999
        ' ReDim with bound 11 gives indices 0 to 11; the loops run to motorcount - 1, so
        ' motorcount must not exceed 12.
        ReDim MinMotorCurr(11)
        ReDim AvgMotorCurr(11)
        ReDim MaxMotorCurr(11)
        ReDim MinMotorTemp(11)
        ReDim AvgMotorTemp(11)
        ReDim MaxMotorTemp(11)
        MinWatt = 99999
        MinVSpeed = 999999999999999999
        MinMagnet = 99999
        MinMagnetInc = 99999
        ' Sized so every index in the counter array has a message in ErrorCodesNaviStrings.
        ReDim ErrorCodesNavi(ErrorCodesNaviStrings.Length - 1)
        ReDim FCFlagsCounter(2)
        ' MinElevationRaw keeps the smallest nonzero raw value and MaxElevationRaw the
        ' largest. The starting value doubles as the "no raw data" marker
        ' tested in the output.
        MinElevationRaw = 99999999999.0

        ' -1 marks that no point with a GPS fix has been seen yet.
        firstGoodGPS = -1

        'Clear BL Temp values
        For MotorI As Integer = 0 To motorcount - 1
            ' Only the minimums need a start value; maximum and average slots are already 0 from
            ' ReDim. Slots at motorcount and above stay 0 and are never printed.
            MinMotorTemp(MotorI) = 999
            MinMotorCurr(MotorI) = 999
        Next

        'Need to check each track - could be time consuming for multi-track flights!
        'Start by finding the log file that is checked
        For YearI As Integer = 0 To TVLog.Nodes.Count - 1
            For MonthI As Integer = 0 To TVLog.Nodes(YearI).Nodes.Count - 1
                For DayI As Integer = 0 To TVLog.Nodes(YearI).Nodes(MonthI).Nodes.Count - 1
                    For FileI As Integer = 0 To TVLog.Nodes(YearI).Nodes(MonthI).Nodes(DayI).Nodes.Count - 1
                        ' Walks the tree in the same order as the counting pass, handling each
                        ' checked file node.
                        If TVLog.Nodes(YearI).Nodes(MonthI).Nodes(DayI).Nodes(FileI).Checked Then
                            LogNumber = LogNumber + 1


                            ' The node's Name is passed as the file to load; the code below reads
                            ' the loaded track from MKGPX.
                            LoadGPX(TVLog.Nodes(YearI).Nodes(MonthI).Nodes(DayI).Nodes(FileI).Name, False, False, LogNumber, TotalCount, False)

                            ' Cancel path: restore the controls as at a normal end, drop the
                            ' loaded track and write no summary.
                            If summloadabort Then
                                btnCalcSumm.Enabled = True
                                btnCalcSumm.Text = "Calculate summary"
                                SplitContainer1.Cursor = Cursors.VSplit
                                TVLog.Cursor = Cursors.Hand
                                TVLog.Enabled = True
                                tsPb.Maximum = 100
                                tsPb.Style = ProgressBarStyle.Marquee
                                tsPb.Visible = False
                                MKGPX = New _GPX
                                CurrentGPXFile = ""
                                TimerResetStatusText.Enabled = True
                                ' Reset so the next run is not cancelled at its first check.
                                summloadabort = False
                                Exit Sub
                            End If
                            ' Continue For moves to the next file node, so a bad file advances
                            ' neither ParsedCounter nor the progress bar.
                            If BadGPXFile = True Then
                                BadGPXCounter = BadGPXCounter + 1
                                Continue For
                            End If

                            'Find the actual track in the log file
                            ActualTrackIndex = 0
                            ' Every point of the file is used. The track must hold at least one
                            ' point, since index Length - 1 is read on the next lines, outside the
                            ' Try.
                            LastGoodGPSIndex = MKGPX.trk.trkseg.trkpt.Length - 1

                            ' PointCount counts trackpoints, not seconds. It is the divisor for
                            ' every average, so two logs of 300 points each give 600, and the
                            ' averages divide by 601.
                            PointCount += LastGoodGPSIndex + 1
                            ' Adds the FlightTime difference between last and first point, printed
                            ' later as seconds; e.g. 30 at the first point and 330 at the last
                            ' adds 300.
                            TimeSpentBatt = TimeSpentBatt + (MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.FlightTime - MKGPX.trk.trkseg.trkpt(ActualTrackIndex).ext.FlightTime)
                            ' Reset for each log, so distance from start is measured from this
                            ' log's own first fixed point.
                            firstGoodGPS = -1

                            '### Calculate the values ###
                            Try
                                ' Any exception in a point (for example a non-numeric flag string
                                ' passed to CInt) goes to the Catch, which abandons the rest of
                                ' this log: sums from its earlier points stay, but its dates,
                                ' time, capacity and error counters are not added.
                                For ActualTrack = ActualTrackIndex To LastGoodGPSIndex

                                    ' calculate flight and target distance for the current GPS log
                                    ' A point without a GPS fix has lat and lon 0.
                                    If ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lat) <> 0 Or ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lon) <> 0 Then
                                        Dim dy As Double
                                        Dim dx As Double
                                        Dim dz As Double
                                        Dim latdiff As Double
                                        Dim segmentWithAlt As Double
                                        Dim losDistance As Double
                                        Dim elevationDiff As Double


                                        ' if this is the first known "good" GPS log, set this point as the start point
                                        If firstGoodGPS = -1 Then
                                            ' All later points of this log measure their straight
                                            ' distance from this point.
                                            firstGoodGPS = ActualTrack
                                        End If
                                        ' Flat-earth approximation: 111.32387156969608 km per
                                        ' degree of latitude. A latitude difference of 0.001
                                        ' degrees gives dy = 0.1113 km.
                                        dy = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lat))
                                        ' Mean latitude of the two points in radians (0.01745 is
                                        ' about pi/180), so the cosine shrinks east-west degrees
                                        ' away from the equator.
                                        latdiff = (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lat)) / 2 * 0.01745
                                        ' At latitude 48 the cosine is about 0.669, so 0.001
                                        ' degrees of longitude gives dx of about 0.0745 km.
                                        dx = 111.32387156969608 * Math.Cos(latdiff) * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lon))
                                        ' With dx = 0.0745 and dy = 0.1113 km, the root is about
                                        ' 0.134 km, so dz is about 134 m.
                                        dz = Math.Sqrt(dx * dx + dy * dy) * 1000  ' calculate into meters

                                        ' GPS elevation used for LOS
                                        If UseGPSElevationForLOSToolStripMenuItem.Checked Then

                                            ' Line of sight is the hypotenuse of ground distance
                                            ' and GPS elevation: dz = 300 m and ele = 40 m give
                                            ' about 302.6 m.
                                            losDistance = Math.Pow((Math.Pow(dz, 2) + Math.Pow(MKGPX.trk.trkseg.trkpt(ActualTrack).ele, 2)), 0.5)

                                            ' Barometer elevation used for LOS
                                        Else
                                            ' Altimeter units times 5/100 give metres, so a
                                            ' reading of 800 adds a 40 m height leg.
                                            losDistance = Math.Pow((Math.Pow(dz, 2) + Math.Pow((ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0)) * 5 / 100), 2)), 0.5)
                                        End If

                                        ' Too large measurement values usually indicates a wrong or non functional GPS sensor
                                        If dz > 5000 Then dz = 0
                                        ' Checked apart from dz; resetting dz only affects
                                        ' DistTarget, since dz is recomputed before it is added to
                                        ' the flight distance.
                                        If losDistance > 5000 Then losDistance = 0

                                        ' Running maxima across all logs, not reset between files.
                                        If DistTarget < dz Then DistTarget = dz
                                        If DistLOS < losDistance Then DistLOS = losDistance

                                        ' A segment needs a previous point, so the first fixed
                                        ' point of a log adds none; the previous point is taken as
                                        ' it is, whether or not it had a fix.
                                        If ActualTrack > ActualTrackIndex And ActualTrack > firstGoodGPS Then

                                            ' calculate distances between all points of the flight path
                                            dy = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack - 1).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lat))
                                            latdiff = (ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack - 1).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lat)) / 2 * 0.01745
                                            dx = 111.32387156969608 * Math.Cos(latdiff) * (ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack - 1).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).lon))
                                            dz = Math.Sqrt(dx * dx + dy * dy) * 1000  ' calculate into meters

                                            ' GPS elevation used for LOS
                                            If UseGPSElevationForLOSToolStripMenuItem.Checked Then

                                                elevationDiff = MKGPX.trk.trkseg.trkpt(ActualTrack).ele - MKGPX.trk.trkseg.trkpt(ActualTrack - 1).ele
                                                If elevationDiff < 0 Then
                                                    elevationDiff = elevationDiff * -1
                                                End If

                                                ' Segment of 3D length: 30 m on the ground and a GPS
                                                ' elevation change of 40 m give 50 m.
                                                segmentWithAlt = Math.Pow((Math.Pow(dz, 2) + Math.Pow(elevationDiff, 2)), 0.5)

                                                ' Barometer elevation used for LOS
                                            Else
                                                elevationDiff = (ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0)) - ToDouble(MKGPX.trk.trkseg.trkpt(ActualTrack - 1).ext.Altimeter(0)))
                                                If elevationDiff < 0 Then
                                                    elevationDiff = elevationDiff * -1
                                                End If
                                                ' The altimeter difference is scaled to metres
                                                ' first: a change of 20 units is 1 m.
                                                segmentWithAlt = Math.Pow((Math.Pow(dz, 2) + Math.Pow((elevationDiff * 5 / 100), 2)), 0.5)
                                            End If

                                            ' FlightDistance sums the ground distance only, while
                                            ' FlightDistanceWithAlt sums the 3D path including the height
                                            ' change.
                                            FlightDistance = FlightDistance + dz
                                            ' Both sums are in metres and run across all logs.
                                            FlightDistanceWithAlt = FlightDistanceWithAlt + segmentWithAlt

                                        End If
                                    End If

                                    ' Height, speed, satellite, voltage and current statistics
                                    ' take in every point, with or without a GPS fix.
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ele > MaxHeight Then MaxHeight = MKGPX.trk.trkseg.trkpt(ActualTrack).ele
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ele < MinHeight Then MinHeight = MKGPX.trk.trkseg.trkpt(ActualTrack).ele
                                    AvgHeight += MKGPX.trk.trkseg.trkpt(ActualTrack).ele

                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0) > MaxBaroHeight Then MaxBaroHeight = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0)
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0) < MinBaroHeight Then MinBaroHeight = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0)
                                    ' Sum for the average, divided by PointCount + 1 in the
                                    ' output.
                                    AvgBaroHeight = AvgBaroHeight + MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Altimeter(0)

                                    ' Only the maximum ground speed is kept; it is in cm/s as
                                    ' printed for UNIT 0.
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.GroundSpeed > MaxSpeed Then MaxSpeed = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.GroundSpeed

                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.VerticalSpeed > MaxVSpeed Then MaxVSpeed = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.VerticalSpeed
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.VerticalSpeed < MinVSpeed Then MinVSpeed = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.VerticalSpeed
                                    AvgVSpeed = AvgVSpeed + MKGPX.trk.trkseg.trkpt(ActualTrack).ext.VerticalSpeed

                                    ' Target distance is in cm, as the unit conversions in the
                                    ' output show.
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.TargetDistance > MaxTargetDist Then MaxTargetDist = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.TargetDistance
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).sat > MaxSat Then MaxSat = MKGPX.trk.trkseg.trkpt(ActualTrack).sat
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).sat < MinSat Then MinSat = MKGPX.trk.trkseg.trkpt(ActualTrack).sat
                                    AvgSat = AvgSat + MKGPX.trk.trkseg.trkpt(ActualTrack).sat

                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Voltage < MinVolt Then MinVolt = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Voltage
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Voltage > MaxVolt Then MaxVolt = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Voltage

                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current < MinCurr Then MinCurr = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current > MaxCurr Then MaxCurr = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current
                                    AvgCurr = AvgCurr + MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current

                                    'calculate wattages
                                    Watt = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Voltage * MKGPX.trk.trkseg.trkpt(ActualTrack).ext.Current
                                    If MinWatt > Watt Then MinWatt = Watt
                                    If MaxWatt < Watt Then MaxWatt = Watt
                                    AvgWatt = AvgWatt + Watt

                                    ' An empty string means no reading; such a point is left out
                                    ' of the magnet figures but still counts in the average's
                                    ' divisor.
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField <> "" Then
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField < MinMagnet Then MinMagnet = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField > MaxMagnet Then MaxMagnet = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField
                                        AvgMagnet += MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetField
                                    End If

                                    ' An inclination of 0 is taken as no reading and left out, as
                                    ' with the magnet field.
                                    If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0) = 0 Then
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0) < MinMagnetInc Then MinMagnetInc = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0)
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0) > MaxMagnetInc Then MaxMagnetInc = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0)
                                        AvgMagnetInc += MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MagnetInclination(0)
                                    End If

                                    ' A raw elevation of 0 counts as absent; if no point has one,
                                    ' MinElevationRaw keeps its start value and the raw line is
                                    ' not printed.
                                    If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw = 0 Then
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw < MinElevationRaw Then MinElevationRaw = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw
                                        If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw > MaxElevationRaw Then MaxElevationRaw = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw
                                        AvgElevationRaw += MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ele_raw
                                    End If

                                    ' "000" and "" mean no error. Any other code is converted to
                                    ' an integer and used as an index into ErrorCodesNavi, so
                                    ' "007" counts at index 7. A code beyond the array is not
                                    ' counted.
                                    If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ErrorCode = "000" And Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ErrorCode = "" AndAlso CInt(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ErrorCode) < ErrorCodesNavi.Length Then ErrorCodesNavi(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.ErrorCode) += 1

                                    'Get the Motor values
                                    'Current
                                    For MotorI As Integer = 0 To motorcount - 1
                                        ' A point without per-motor current data is skipped for
                                        ' all motors at once.
                                        If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent Is Nothing Then
                                            If MinMotorCurr(MotorI) > MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent(MotorI) Then MinMotorCurr(MotorI) = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent(MotorI)
                                            If MaxMotorCurr(MotorI) < MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent(MotorI) Then MaxMotorCurr(MotorI) = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent(MotorI)
                                            AvgMotorCurr(MotorI) = AvgMotorCurr(MotorI) + MKGPX.trk.trkseg.trkpt(ActualTrack).ext.MotorCurrent(MotorI)
                                        End If
                                    Next
                                    'Temp
                                    For MotorI As Integer = 0 To motorcount - 1
                                        ' Same rule for motor temperatures: no array, no
                                        ' contribution from this point.
                                        If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature Is Nothing Then
                                            If MinMotorTemp(MotorI) > MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature(MotorI) Then MinMotorTemp(MotorI) = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature(MotorI)
                                            If MaxMotorTemp(MotorI) < MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature(MotorI) Then MaxMotorTemp(MotorI) = MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature(MotorI)
                                            AvgMotorTemp(MotorI) = AvgMotorTemp(MotorI) + MKGPX.trk.trkseg.trkpt(ActualTrack).ext.BL_Temperature(MotorI)
                                        End If
                                    Next

                                    'Get the FCFlag Problems
                                    If Not MKGPX.trk.trkseg.trkpt(ActualTrack).ext.FCFlags2(0) = "" Then
                                        ' "0x" is replaced by "&H" so CInt reads the string as a
                                        ' hex literal: "0x1A" becomes "&H1A", which is 26. A bit
                                        ' counts when the value ANDed with its mask equals the
                                        ' mask. Counters 0 and 1 test bits 4 and 5 of the first
                                        ' flag string, counter 2 bit 2 of the second.
                                        If (CInt(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.FCFlags2(0).Replace("0x", "&H")) And ErrorCodesBits(4)) = ErrorCodesBits(4) Then FCFlagsCounter(0) += 1
                                        If (CInt(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.FCFlags2(0).Replace("0x", "&H")) And ErrorCodesBits(5)) = ErrorCodesBits(5) Then FCFlagsCounter(1) += 1
                                        If (CInt(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.FCFlags2(1).Replace("0x", "&H")) And ErrorCodesBits(2)) = ErrorCodesBits(2) Then FCFlagsCounter(2) += 1
                                    End If

                                    'Get the NCFlag Navi Problem
                                    If MKGPX.trk.trkseg.trkpt(ActualTrack).ext.NCFlag.StartsWith("0x") Then
                                        ' NCFlag may come with or without the "0x" prefix; both
                                        ' forms reach CInt as an "&H" hex string and are tested
                                        ' for bit 3.
                                        If (CInt(MKGPX.trk.trkseg.trkpt(ActualTrack).ext.NCFlag.Replace("0x", "&H")) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then NCRangeLimitCounter += 1
                                    Else
                                        ' Without a prefix, "&H" is put in front of the whole
                                        ' string.
                                        If (CInt("&H" & MKGPX.trk.trkseg.trkpt(ActualTrack).ext.NCFlag.ToLower) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then NCRangeLimitCounter += 1
                                    End If

                                Next 'For ActualTrack = ActualTrackIndex To LastGoodGPSIndex

                                ' Set the start date, if that of the current log is smaller
                                If StartDate > MKGPX.trk.trkseg.trkpt(ActualTrackIndex).time Then StartDate = MKGPX.trk.trkseg.trkpt(ActualTrackIndex).time

                                ' Set the end date, if that of the current log is larger
                                If EndDate < MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).time Then EndDate = MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).time

                                ' add the duration of the current log to the total duration of all logs
                                TimeSpent = TimeSpent + DateDiff(DateInterval.Second, MKGPX.trk.trkseg.trkpt(ActualTrackIndex).time, MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).time)

                                ' Used battery capacity for the current log
                                MaxCapacity = MaxCapacity + (MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.Capacity - MKGPX.trk.trkseg.trkpt(ActualTrackIndex).ext.Capacity)

                                'error counter sum
                                'Maximum values of these two counters are reached at end of flight!
                                If IsNumeric(MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.FC_I2C_ErrorCounter) = True Then MaxFC_I2C_ErrorCounter = MaxFC_I2C_ErrorCounter + CInt(MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.FC_I2C_ErrorCounter)
                                ' Like the I2C counter, the SPI count is taken from the last point
                                ' only and summed across logs; a non-numeric value adds nothing.
                                If IsNumeric(MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.FC_SPI_ErrorCounter) = True Then MaxFC_SPI_ErrorCounter = MaxFC_SPI_ErrorCounter + CInt(MKGPX.trk.trkseg.trkpt(LastGoodGPSIndex).ext.FC_SPI_ErrorCounter)

                            Catch ex As Exception
                                ' Skips the progress update for this file and goes on with the
                                ' next file node.
                                Continue For
                            End Try

                            'log file done, so raise the progress counter
                            ParsedCounter = ParsedCounter + 1
                            ' Shows how many files have been fully processed so far.
                            tsPb.Value = ParsedCounter
                            ' Repaints the progress bar and lets a Cancel click be handled before
                            ' the next file loads.
                            Application.DoEvents()

                        End If
                    Next
                Next
            Next
        Next
        'get average vars
        AvgWatt = AvgWatt \ (PointCount + 1)
        ' The backslash is integer division: Double operands are rounded to whole numbers first,
        ' so AvgWatt, AvgMagnet and AvgMagnetInc come out whole; a sum of 9500 over 100 points
        ' gives 9500 \ 101 = 94.
        AvgMagnet = AvgMagnet \ (PointCount + 1)
        AvgMagnetInc = AvgMagnetInc \ (PointCount + 1)
        ' Ordinary division, but still over all points, including those that had no raw elevation.
        AvgElevationRaw = AvgElevationRaw / (PointCount + 1)

        ' Motor averages are also divided by the full point count, counting points without motor
        ' data.
        For MotorI As Integer = 0 To motorcount - 1
            AvgMotorCurr(MotorI) = AvgMotorCurr(MotorI) / (PointCount + 1)
            AvgMotorTemp(MotorI) = AvgMotorTemp(MotorI) / (PointCount + 1)
        Next

        '### Create output ###
        txtStats.Text &= "Flight summary of " & CStr(TotalCount - BadGPXCounter) & " GPX logs" & vbNewLine
        ' Dash line built from the text so far, which is only the header and its line break.
        txtStats.Text &= StrDup(txtStats.Text.Length - 1, "-") & vbNewLine

        ' If no log got through its loop, the two start values from the top of the method are
        ' printed here.
        txtStats.Text &= "Flight date span: " & StartDate & " - " & EndDate & vbNewLine

        ' TimeSpan shows the seconds as hours, minutes and seconds: 3725 is shown as 01:02:05.
        txtStats.Text &= "Total duration  : " & TimeSpent & " secs, " & TimeSpan.FromSeconds(TimeSpent).ToString & vbNewLine
        txtStats.Text &= "Batt. time      : " & TimeSpentBatt & " secs, " & TimeSpan.FromSeconds(TimeSpentBatt).ToString & vbNewLine & vbNewLine

        ' UNIT 0 prints the raw units, 1 metric and 2 imperial; any other value prints nothing for
        ' this block.
        Select Case UNIT
            Case 0
                txtStats.Text &= "Elevation(GPS)  : " & MinHeight & "  " & Math.Round((AvgHeight / (PointCount + 1)), 2) & "  " & MaxHeight & " m (min/avg/max)" & vbNewLine
                If MinElevationRaw <> 99999999999.0 Then txtStats.Text &= "GPS alt. (raw)  : " & MinElevationRaw & "  " & Math.Round(AvgElevationRaw, 3) & "  " & MaxElevationRaw & " m" & vbNewLine
                ' Raw altimeter units, labelled with their scale of 5 cm per unit.
                txtStats.Text &= "Altitude(Barom.): " & MinBaroHeight & "  " & Math.Round(AvgBaroHeight / (PointCount + 1), 2) & "  " & MaxBaroHeight & " (1=5cm)" & vbNewLine
                txtStats.Text &= "Vertical speed:   " & MinVSpeed & "    " & Math.Round(AvgVSpeed / (PointCount + 1), 2) & "  " & MaxVSpeed & " cm/s" & vbNewLine
                txtStats.Text &= "Max speed:        " & MaxSpeed & " cm/s" & vbNewLine
                txtStats.Text &= "Max target dist.: " & MaxTargetDist & " cm" & vbNewLine
                ' DistTarget and DistLOS are already metres, so UNIT 0 and 1 print them alike.
                txtStats.Text &= "Max distance/LOS: " & Math.Round(DistTarget, 1) & " m" & " / " & Math.Round(DistLOS, 1) & " m" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance, 1) & " m (ground) /" & Math.Round(FlightDistanceWithAlt, 1) & " m (+alt)" & vbNewLine & vbNewLine
            Case 1
                txtStats.Text &= "Elevation(GPS)  : " & MinHeight & "  " & Math.Round((AvgHeight / (PointCount + 1)), 2) & "  " & MaxHeight & " m (min/avg/max)" & vbNewLine
                If MinElevationRaw <> 99999999999.0 Then txtStats.Text &= "GPS alt. (raw)  : " & MinElevationRaw & "  " & Math.Round(AvgElevationRaw, 3) & "  " & MaxElevationRaw & " m" & vbNewLine
                ' Altimeter units to metres: 1000 units times 5/100 is 50 m.
                txtStats.Text &= "Altitude(Barom.): " & MinBaroHeight * 5 / 100 & "  " & Math.Round(AvgBaroHeight / (PointCount + 1) * 5 / 100, 2) & "  " & MaxBaroHeight * 5 / 100 & " m" & vbNewLine
                txtStats.Text &= "Vertical speed  : " & MinVSpeed / 100 & "  " & Math.Round(AvgVSpeed / (PointCount + 1) / 100, 2) & "  " & MaxVSpeed / 100 & " m/s" & vbNewLine
                ' cm/s times 3.6/100 gives km/h: 1000 cm/s is 36 km/h.
                txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 3.6 / 100, 1) & " km/h" & vbNewLine
                txtStats.Text &= "Max target dist.: " & MaxTargetDist / 100 & " m" & vbNewLine
                txtStats.Text &= "Max distance/LOS: " & Math.Round(DistTarget, 1) & " m" & " / " & Math.Round(DistLOS, 1) & " m" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance, 1) & " m (ground) /" & Math.Round(FlightDistanceWithAlt, 1) & " m (+alt)" & vbNewLine & vbNewLine
            Case 2
                ' 3.28083 feet per metre: 100 m is 328.08 ft.
                txtStats.Text &= "Elevation(GPS)  : " & Math.Round(MinHeight * 3.28083, 2) & "  " & Math.Round((AvgHeight / (PointCount + 1) * 3.28083), 2) & "  " & Math.Round(MaxHeight * 3.28083, 2) & " ft (min/avg/max)" & vbNewLine
                If MinElevationRaw <> 99999999999.0 Then txtStats.Text &= "GPS alt. (raw)  : " & Math.Round(MinElevationRaw * 3.28083, 3) & "  " & Math.Round(AvgElevationRaw * 3.28083, 3) & "  " & Math.Round(MaxElevationRaw * 3.28083, 3) & " ft" & vbNewLine
                ' Each altimeter unit is 5 cm, times 0.0328083 feet per cm: 1000 units is about
                ' 164.04 ft.
                txtStats.Text &= "Altitude(Barom.): " & Math.Round(MinBaroHeight * 5 * 0.0328083, 2) & "  " & Math.Round(AvgBaroHeight / (PointCount + 1) * 5 * 0.0328083, 2) & "  " & Math.Round(MaxBaroHeight * 5 * 0.0328083, 2) & " ft" & vbNewLine
                txtStats.Text &= "Vertical speed  : " & Math.Round(MinVSpeed * 0.0328084, 2) & "  " & Math.Round((AvgVSpeed / (PointCount + 1)) * 0.0328084, 2) & "  " & Math.Round(MaxVSpeed * 0.0328084, 2) & " ft/s" & vbNewLine
                ' cm/s times 2.236936/100 gives mph: 1000 cm/s is about 22.4 mph.
                txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 2.236936 / 100, 1) & " mph" & vbNewLine
                ' Target distance is in cm, so it is multiplied by feet per cm.
                txtStats.Text &= "Max target dist.: " & MaxTargetDist * 0.0328083 & " ft" & vbNewLine
                txtStats.Text &= "Max distance/LOS: " & Math.Round(DistTarget * 3.28083, 1) & " ft" & " / " & Math.Round(DistLOS * 3.28083, 1) & " ft" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance * 3.28083, 1) & " ft (ground) /" & Math.Round(FlightDistanceWithAlt * 3.28083, 1) & " ft (+alt)" & vbNewLine & vbNewLine
        End Select

        ' Satellite count averaged over all points and rounded to a whole number.
        txtStats.Text &= "Sats    : " & MinSat & "  " & Math.Round(AvgSat / (PointCount + 1), 0) & "  " & MaxSat & vbNewLine
        txtStats.Text &= "Voltage : min. " & MinVolt & ", max. " & MaxVolt & " V" & vbNewLine
        txtStats.Text &= "Current : " & MinCurr & "  " & Math.Round(AvgCurr / (PointCount + 1), 0) & "  " & MaxCurr & " A" & vbNewLine
        ' MinWatt is rounded here, AvgWatt is already whole from the integer division, and MaxWatt
        ' is printed as it stands.
        txtStats.Text &= "Wattage : " & Math.Round(MinWatt, 0) & "  " & AvgWatt & "  " & MaxWatt & " W" & vbNewLine
        ' Sum of the capacity used in each log that finished its loop.
        txtStats.Text &= "Capacity: " & MaxCapacity & " mAh" & vbNewLine & vbNewLine

        'Create BL output
        Dim AvgM As String
        Dim Motorvars As String

        For MotorI As Integer = 0 To motorcount - 1
            ' A motor whose average current is exactly -1 is left out of the output.
            If Not AvgMotorCurr(MotorI) = -1 Then
                AvgM = CStr(Math.Round(AvgMotorTemp(MotorI), 0))
                ' An average temperature of -1 is shown as 0.
                If AvgM = "-1" Then AvgM = "0"
                ' Raw motor current is divided by 10 to give amperes: 125 is shown as 12.5 A.
                Motorvars = "Motor" & MotorI + 1 & ": " & Format((MinMotorCurr(MotorI) / 10), "0.0") & "  " & Format(Math.Round((AvgMotorCurr(MotorI) / 10), 1), "0.0") & "  " & Format((MaxMotorCurr(MotorI) / 10), "0.0") & " A"
                Select Case UNIT
                    Case 0, 1
                        ' Pads the current part to 30 characters so the temperature columns line
                        ' up.
                        txtStats.Text &= Motorvars & Space(30 - Motorvars.Length) &
                                     "Temp: " & MinMotorTemp(MotorI) & "  " & AvgM & "  " & MaxMotorTemp(MotorI) & " °C" & vbNewLine
                    Case 2
                        ' Celsius to Fahrenheit as 1.8 times C plus 32: 50 °C is 122 °F.
                        txtStats.Text &= Motorvars & Space(30 - Motorvars.Length) &
                                     "Temp: " & Math.Round(1.8 * MinMotorTemp(MotorI) + 32) & "  " & Math.Round(1.8 * CDbl(AvgM) + 32) &
                                     "  " & Math.Round(1.8 * MaxMotorTemp(MotorI) + 32) & " °F" & vbNewLine
                End Select
            End If
        Next

        Dim MSG As String = " (ok)"
        ' A field outside 80 to 120 percent is marked with "(!)".
        If MaxMagnet > 120 Or MinMagnet < 80 Then MSG = " (!)"
        txtStats.Text &= vbNewLine & "Magnet Field:        " & MinMagnet & "  " & AvgMagnet & "  " & MaxMagnet & " %" & MSG & vbNewLine

        ' MinMagnetInc still at its start value means no point had a nonzero inclination.
        If MinMagnetInc = 99999 Then
            txtStats.Text &= "Magnet Inclination:  -" & vbNewLine & vbNewLine
        Else
            txtStats.Text &= "Magnet Inclination:  " & MinMagnetInc & "  " & AvgMagnetInc & "  " & MaxMagnetInc & " deg" & vbNewLine & vbNewLine
        End If

        'gps corruption
        If corruptGPXLoaded = True Then
            ' corruptGPXLoaded, ProblemAt and MKGPX here describe only the last file loaded, so
            ' the track count is that file's point count minus one.
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "Corrupt GPX file end detected! (Loaded " & MKGPX.trk.trkseg.trkpt.Length - 1 & " tracks)"
            ErrorStatus = True
        End If

        'gps corruption
        If Not ProblemAt(0) = "" Then
            ' An empty first entry of ProblemAt means no problems; otherwise every entry is
            ' printed with its GPS time.
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "Corrupt data inbetween detected! (Loaded " & MKGPX.trk.trkseg.trkpt.Length - 1 & " tracks)"
            For ProblemI As Integer = 0 To ProblemAt.Length - 1
                txtStats.Text &= vbNewLine & "Problem #" & ProblemI + 1 & " found at GPS time: " & ProblemAt(ProblemI) & vbNewLine
            Next
            ErrorStatus = True
        End If

        ' I2C errors
        If MaxFC_I2C_ErrorCounter > 0 Then
            ' Sum of the end-of-log I2C counters over all logs.
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "I2C errors:  " & MaxFC_I2C_ErrorCounter
            ErrorStatus = True
        End If

        ' SPI errors
        If MaxFC_SPI_ErrorCounter > 0 Then
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "SPI errors:  " & MaxFC_SPI_ErrorCounter
            ErrorStatus = True
        End If

        'Print out the NaviError errors
        For ErrorI As Integer = 0 To ErrorCodesNavi.Length - 1
            ' The array index is the error code, so the message and the code printed come from the
            ' same index.
            If ErrorCodesNavi(ErrorI) > 0 Then
                If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbNewLine & "Error """ & ErrorCodesNaviStrings(ErrorI) & """ (" & ErrorI & ") occured " & ErrorCodesNavi(ErrorI) & " times!"
                ErrorStatus = True
            End If
        Next

        'Print out the FC flag problems
        If FCFlagsCounter(0) > 0 Then
            ' The message index matches the bit number tested for this counter.
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings(4) & """ (4) occured " & FCFlagsCounter(0) & " times!"
            ErrorStatus = True
        End If

        If FCFlagsCounter(1) > 0 Then
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings(5) & """ (5) occured " & FCFlagsCounter(1) & " times!"
            ErrorStatus = True
        End If

        If FCFlagsCounter(2) > 0 Then
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings2(2) & """ (2) occured " & FCFlagsCounter(2) & " times!"
            ErrorStatus = True
        End If

        'Print out NC range limit errors
        If NCRangeLimitCounter > 0 Then
            If ErrorStatus = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "NC-Flag """ & NCFlagsStrings(3) & """ (2) occured " & NCRangeLimitCounter & " times!"
            ErrorStatus = True
        End If

        ' Printed only when no error or warning line was written above.
        If ErrorStatus = False Then txtStats.Text &= "No errors found ;)"
        If BadGPXCounter > 0 Then
            ' Failed files are reported after the error list, and only when there was at least
            ' one.
            txtStats.Text &= vbNewLine & vbNewLine & CStr(BadGPXCounter) & " GPX files with loading errors"
        End If

        '### Clean up ###
        ' garbage collection, after the corrupt-file lines above read the last log's track
        MKGPX = New _GPX
        ' No file counts as loaded after the summary.
        CurrentGPXFile = ""

        ' The tab title counts only the files that loaded.
        TabControl1.TabPages(0).Text = "Multi Flight Summary (" & CStr(TotalCount - BadGPXCounter) & " log files)"

        ' After a completed run the button is hidden, while the cancel path leaves it visible and
        ' enabled.
        btnCalcSumm.Visible = False
        btnCalcSumm.Text = "Calculate summary"
        SplitContainer1.Cursor = Cursors.VSplit
        TVLog.Cursor = Cursors.Hand
        TVLog.Enabled = True
        ' The progress bar goes back to the hidden marquee state, as in the cancel path.
        tsPb.Maximum = 100
        tsPb.Style = ProgressBarStyle.Marquee
        tsPb.Visible = False
        ' Started here as in the cancel path, after the status text set at the start of the run.
        TimerResetStatusText.Enabled = True

    End Sub

End Class
