' Loads several GPX logs the user selects into the one shared MKGPX point array and writes a
' combined flight summary into txtStats. It first leaves summary mode, stops playback, clears the
' views and empties the point array. For each file it notes the array length, calls LoadGPX,
' treats the indices from that length to the new end as this file's points, and folds them into
' running min/max/sum statistics. After the last file it turns sums into averages, writes the
' report in the unit system chosen by UNIT, lists error and flag counts, then refreshes the views,
' restores the progress bar and cursors, and sets a combined caption.
Imports System.IO
Imports System.Math
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.EventArgs
Imports System.Net.NetworkInformation
Imports System.IO.Compression
Imports System.IO.IsolatedStorage
Imports vb = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Globalization.CultureInfo
Imports Ionic

Partial Public Class Main
    Inherits System.Windows.Forms.Form


    'load multiple GPX files as one log
    Private Sub tsmLoadMultipleFilesAsOneLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmLoadMultipleFilesAsOneLog.Click
        ' Counts files that LoadGPX flagged through BadGPXFile. The heading subtracts it from the
        ' number of selected files, and the closing note reports it.
        Dim filecount As Long
        Dim totalcount As Long
        ' Sum over files of last-point FlightTime minus first-point FlightTime, in seconds.
        Dim totalbattduration As Long
        ' Sum of each file's own first-to-last GPS time span. Gaps between files are left out,
        ' unlike the date span built from StartDateComp and EndDateComp.
        Dim MultiLogDuration As Long
        'Statistikken
        Dim GPSElevationMin As Double 'Min Elevation [m]
        Dim GPSElevationMax As Double 'Max Elevation [m]
        Dim BAROElevationMin As Long 'Min Altitude [m]
        Dim BAROElevationAvg As Long
        Dim SatsMin As String
        Dim SatsMax As String
        Dim SatsAvg As String
        Dim VoltMin As String
        Dim VoltMax As String
        Dim CurrMin As Single
        Dim CurrMax As Single
        Dim CurrAvg As Single
        Dim motorCurrentMin() As Double
        Dim motorCurrentMax() As Double
        Dim motorCurrentAvg() As Double
        Dim motorTempMin() As Double
        Dim motorTempMax() As Double
        Dim motorTempAvg() As Double
        Dim watts As Double
        Dim wattsMin As Double
        Dim wattMax As Double
        Dim wattAvg As Double
        Dim NCFlags As Integer
        ' Starts far above any reading so the first laser value replaces it.
        Dim LaserMin As Double = 99999999999
        Dim LaserMax As Double
        Dim LaserAVG As Double
        Dim TargetDistMax As Double
        Dim VertSpeedMin As Long
        Dim VertSpeedMax As Long
        Dim VertSpeedAvg As Long
        ' Hit counters for three flight-controller flag bits: index 0 for bit 4 and index 1 for
        ' bit 5 of FCFlags2(0), index 2 for bit 2 of FCFlags2(1).
        Dim FCFlags(2) As Integer
        ' Magnet and inclination minimums start at 99999 so the first reading replaces them. The
        ' report later prints "-" for inclination when that sentinel is still there.
        Dim MagnetMin As Integer = 99999
        Dim MagnetMax As Integer
        Dim MagnetAvg As Long
        Dim MagnetInclinatioMin As Double = 99999
        Dim MagnetInclinatioMax As Double
        Dim MagnetInclinatioAvg As Double
        Dim Distance As Double
        Dim DistanceWithAlt As Double
        Dim MaxDistance As Double
        Dim MaxDistanceWithAlt As Double
        Dim FlightDistance As Double
        Dim FlightDistanceWithAlt As Double
        'temp vars
        Dim GPSElevationAvg As Double
        Dim ff As Long
        Dim StartDateComp As New DateTime
        Dim EndDateComp As New DateTime
        ' The raw GPS altitude minimum starts at the same sentinel as LaserMin. The report hides
        ' the "GPS alt. (raw)" line if no point changed it.
        Dim GPSElevationRAWMIN, GPSElevationRAWMax, GPSElevationRAWAvg As Double
        Dim GPSElevationRAWCount As Long
        Dim CapacityAccumulated As Long
        Dim FC_I2C_ErrorCounter_Accu As Long
        Dim FC_SPI_ErrorCounter_Accu As Long
        ' One counter per entry of ErrorCodesNaviStrings, indexed by the numeric navigation error
        ' code.
        Dim errorCodes(ErrorCodesNaviStrings.Length - 1) As Integer
        NCFlags = 0
        GPSElevationRAWMIN = 99999999999

        ' Start and end start at far-future and far-past sentinels, so the first file's first and
        ' last times always replace them.
        StartDateComp = #12/31/2300#
        EndDateComp = #12/31/1000#

        'Open File
        If OpenGPXFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        'SUMMARY mode? No, return to normal mode
        If SummaryModeToolStripMenuItem.Checked Then
            ' Unchecking the menu item and then running its click handler takes the form out of
            ' summary mode before the single combined log is built.
            SummaryModeToolStripMenuItem.Checked = False
            SummaryModeToolStripMenuItem_Click(Me, Nothing)
        End If

        'lock player
        TVLog.Enabled = False
        Player.Text = "Player"
        If Player.TimerPlayer.Enabled Then
            Player.btnStop_Click()
        End If

        'Reset screen etc
        ClearAllViews(True)
        'Update mouse cursor (busy)
        TVLog.Cursor = Cursors.WaitCursor
        SplitContainer1.Cursor = Cursors.WaitCursor
        If VirtualOSD.tsbPlay.Text = "Pause" Then VirtualOSD.tsbStop_Click(Me, Nothing)

        cmdline = ""

        'Select root node
        TVLog.SelectedNode = TVLog.TopNode

        'Max the progressbar
        tsPb.Maximum = OpenGPXFileDialog.FileNames.Length - 1
        tsPb.Value = 0
        tsPb.Style = ProgressBarStyle.Continuous
        tsPb.Visible = True
        Application.DoEvents()

        'Delete all entries
        MKGPX.trk.trkseg.trkpt = Nothing

        'Init vars
        GPSElevationMax = 0
        ' MaxSpeed, MaxBaroHeight and firstGoodGPS are not declared here, so these resets change
        ' form-level state other views may read.
        MaxSpeed = 0
        GPSElevationMin = 999999999999999999
        MaxBaroHeight = 0
        BAROElevationMin = 999999999999999999
        TargetDistMax = 0
        SatsMax = "0"
        SatsMin = "255"
        SatsAvg = "0"
        VoltMin = "99999"
        VoltMax = "0"
        CurrMin = 99999
        CurrMax = 0
        CurrAvg = 0
        ReDim motorCurrentMin(12 - 1)
        ReDim motorCurrentMax(12 - 1)
        ReDim motorCurrentAvg(12 - 1)
        ReDim motorTempMin(12 - 1)
        ReDim motorTempMax(12 - 1)
        ReDim motorTempAvg(12 - 1)
        wattsMin = 99999
        VertSpeedMin = 999999999999999999
        MagnetMin = 99999
        firstGoodGPS = -1

        'set default values
        For i = 0 To motorcount - 1
            ' Minimums start at 999 so any real motor current or temperature below that replaces
            ' them. Maximums and sums keep their zero defaults from ReDim.
            motorTempMin(i) = 999
            motorCurrentMin(i) = 999
        Next

        'load GPX Files
        For f = 0 To OpenGPXFileDialog.FileNames.Length - 1
            ' Only names ending in .GPX (any case) are loaded. Other files are skipped without
            ' touching filecount.
            If OpenGPXFileDialog.FileNames(f).ToString.ToUpper().EndsWith(".GPX") Then
                'variables
                Dim l As Long

                ' l is the array length before this file is added, so it is also the index of this
                ' file's first point. With no points yet it is 0.
                If MKGPX.trk.trkseg.trkpt Is Nothing Then
                    l = 0
                Else
                    l = MKGPX.trk.trkseg.trkpt.Length
                End If

                ' Files are loaded one after another in dialog order into the shared array. The
                ' statistics below read only the slice this call added.
                LoadGPX(OpenGPXFileDialog.FileNames(f), False, False, f, OpenGPXFileDialog.FileNames.Length - 1, True)
                ' A bad file jumps straight to the label before Next, which also skips the
                ' DoEvents call.
                If BadGPXFile Then
                    filecount += 1
                    GoTo nächste
                End If

                Dim l2 As Long
                ' l2 is the last index after loading. For example, a first file of 120 points
                ' gives l = 0 and l2 = 119, and a second file of 80 points then gives l = 120 and
                ' l2 = 199.
                l2 = MKGPX.trk.trkseg.trkpt.Length - 1
                'duration (incl. cap)
                totalbattduration += MKGPX.trk.trkseg.trkpt(l2).ext.FlightTime - MKGPX.trk.trkseg.trkpt(l).ext.FlightTime
                'track of logs
                totalcount += (l2 + 1) - l
                ' Reset per file so the distance-from-start and the segment sums never link points
                ' of two different files.
                firstGoodGPS = -1
                'all tracks
                Try
                    ' Any exception in this block leaves the loop for this file. Values already
                    ' summed for earlier points are kept.
                    For i = l To l2
                        'check for 0-GPS coordinate
                        If ToDouble(MKGPX.trk.trkseg.trkpt(i).lat) <> 0 Or ToDouble(MKGPX.trk.trkseg.trkpt(i).lon) <> 0 Then
                            'set first good gps
                            If firstGoodGPS = -1 Then firstGoodGPS = i
                            'distance
                            Dim dy = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(i).lat))
                            ' Equirectangular approximation: the longitude difference is shrunk by
                            ' the cosine of the mean latitude, which 0.01745 turns from degrees
                            ' into radians. At a mean latitude of 60° the factor is about 0.5.
                            Dim bx = ((ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(i).lat)) / 2) * 0.01745
                            Dim dx = 111.32387156969608 * Math.Cos(bx) * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(i).lon))
                            ' dx and dy are in km, so ×1000 gives metres. For example, a latitude
                            ' change of 0.001° with no longitude change gives 0.11132 km, about
                            ' 111.3 m.
                            Distance = Math.Sqrt(dx * dx + dy * dy) * 1000
                            ' The slant line-of-sight distance to the first good point adds height
                            ' as a right-angle leg. GPS ele is used as metres, while Altimeter(0)
                            ' counts 5 cm steps. For example, a barometric value of 200 gives 10
                            ' m, and with 30 m ground distance the result is √(900+100) ≈ 31.6 m.
                            If UseGPSElevationForLOSToolStripMenuItem.Checked Then
                                'use gps height in los calc.
                                DistanceWithAlt = Math.Pow(Math.Pow(Distance, 2) + Math.Pow(MKGPX.trk.trkseg.trkpt(i).ele, 2), 0.5)
                            Else
                                'use baro height in los calc.
                                DistanceWithAlt = Math.Pow(Math.Pow(Distance, 2) + Math.Pow((ToDouble(MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0)) * 5 / 100), 2), 0.5)
                            End If
                            'fix gps track jumping to zero (could happend with 48 sat version)
                            ' >5000 m >5000m alt (skip gps)
                            If Distance > 5000 Then Distance = 0
                            ' Values above 5000 m are set to 0 so a jump in the track cannot
                            ' become the maximum distance.
                            If DistanceWithAlt > 5000 Then DistanceWithAlt = 0
                            'max dist
                            If MaxDistance < Distance Then MaxDistance = Distance
                            If MaxDistanceWithAlt < DistanceWithAlt Then MaxDistanceWithAlt = DistanceWithAlt

                            'distance
                            If i > l And i > firstGoodGPS Then
                                ' The same approximation is reused, this time between consecutive
                                ' points i−1 and i, to measure one step of the path.
                                dy = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(i - 1).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(i).lat))
                                bx = ((ToDouble(MKGPX.trk.trkseg.trkpt(i - 1).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(i).lat)) / 2) * 0.01745
                                dx = 111.32387156969608 * Math.Cos(bx) * (ToDouble(MKGPX.trk.trkseg.trkpt(i - 1).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(i).lon))
                                Distance = Math.Sqrt(dx * dx + dy * dy) * 1000
                                If UseGPSElevationForLOSToolStripMenuItem.Checked Then
                                    ' The height leg of a step is the absolute height change
                                    ' between the two points. In barometric mode, 40 units of
                                    ' change gives 2 m.
                                    Dim ca = Math.Abs(MKGPX.trk.trkseg.trkpt(i).ele - MKGPX.trk.trkseg.trkpt(i - 1).ele)
                                    DistanceWithAlt = Math.Pow(Math.Pow(Distance, 2) + Math.Pow(ca, 2), 0.5)
                                Else
                                    Dim ca = Math.Abs(ToDouble(MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0)) - ToDouble(MKGPX.trk.trkseg.trkpt(i - 1).ext.Altimeter(0)))
                                    DistanceWithAlt = Math.Pow(Math.Pow(Distance, 2) + Math.Pow((ca * 5 / 100), 2), 0.5)
                                End If
                                'distance
                                FlightDistance += Distance
                                ' Path totals add each step as it comes. Unlike the distance from
                                ' the start, steps over 5000 m are not zeroed here.
                                FlightDistanceWithAlt += DistanceWithAlt
                            End If
                        End If
                        '1st method
                        If MKGPX.trk.trkseg.trkpt(i).ele > GPSElevationMax Then GPSElevationMax = MKGPX.trk.trkseg.trkpt(i).ele
                        If MKGPX.trk.trkseg.trkpt(i).ele < GPSElevationMin Then GPSElevationMin = MKGPX.trk.trkseg.trkpt(i).ele
                        GPSElevationAvg += MKGPX.trk.trkseg.trkpt(i).ele
                        'laser
                        If HasLaser Then
                            If MKGPX.trk.trkseg.trkpt(i).ext.Laser > LaserMax Then LaserMax = MKGPX.trk.trkseg.trkpt(i).ext.Laser
                            If MKGPX.trk.trkseg.trkpt(i).ext.Laser < LaserMin Then LaserMin = MKGPX.trk.trkseg.trkpt(i).ext.Laser
                            LaserAVG += MKGPX.trk.trkseg.trkpt(i).ext.Laser
                        End If
                        '2nd method
                        If MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0) > MaxBaroHeight Then MaxBaroHeight = MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0)
                        ' The barometric minimum and maximum stay in raw 5 cm units until the
                        ' report converts them by UNIT.
                        If MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0) < BAROElevationMin Then BAROElevationMin = MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0)
                        BAROElevationAvg += MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0)

                        ' Ground and vertical speeds are in cm/s, as the metric-raw report prints
                        ' them.
                        If MKGPX.trk.trkseg.trkpt(i).ext.GroundSpeed > MaxSpeed Then MaxSpeed = MKGPX.trk.trkseg.trkpt(i).ext.GroundSpeed
                        If MKGPX.trk.trkseg.trkpt(i).ext.VerticalSpeed > VertSpeedMax Then VertSpeedMax = MKGPX.trk.trkseg.trkpt(i).ext.VerticalSpeed
                        If MKGPX.trk.trkseg.trkpt(i).ext.VerticalSpeed < VertSpeedMin Then VertSpeedMin = MKGPX.trk.trkseg.trkpt(i).ext.VerticalSpeed
                        VertSpeedAvg += MKGPX.trk.trkseg.trkpt(i).ext.VerticalSpeed

                        If MKGPX.trk.trkseg.trkpt(i).ext.TargetDistance > TargetDistMax Then TargetDistMax = MKGPX.trk.trkseg.trkpt(i).ext.TargetDistance
                        ' SatsMax starts at "0" and keeps the largest count, and SatsMin starts at
                        ' "255" and keeps the smallest. The output prints SatsMin first and
                        ' SatsMax last to give min/avg/max order.
                        If MKGPX.trk.trkseg.trkpt(i).sat > SatsMax Then SatsMax = MKGPX.trk.trkseg.trkpt(i).sat
                        If MKGPX.trk.trkseg.trkpt(i).sat < SatsMin Then SatsMin = MKGPX.trk.trkseg.trkpt(i).sat
                        SatsAvg += MKGPX.trk.trkseg.trkpt(i).sat
                        ' VoltMin and VoltMax are strings, so these comparisons run on the mixed
                        ' string and numeric values under Visual Basic's late-bound rules.
                        If MKGPX.trk.trkseg.trkpt(i).ext.Voltage < VoltMin Then VoltMin = MKGPX.trk.trkseg.trkpt(i).ext.Voltage
                        If MKGPX.trk.trkseg.trkpt(i).ext.Voltage > VoltMax Then VoltMax = MKGPX.trk.trkseg.trkpt(i).ext.Voltage
                        If MKGPX.trk.trkseg.trkpt(i).ext.Current < CurrMin Then CurrMin = MKGPX.trk.trkseg.trkpt(i).ext.Current
                        If MKGPX.trk.trkseg.trkpt(i).ext.Current > CurrMax Then CurrMax = MKGPX.trk.trkseg.trkpt(i).ext.Current
                        CurrAvg += MKGPX.trk.trkseg.trkpt(i).ext.Current
                        ' Instant power is voltage times current for this point. Its minimum,
                        ' maximum and sum use the same per-point sweep as the other values.
                        watts = MKGPX.trk.trkseg.trkpt(i).ext.Voltage * MKGPX.trk.trkseg.trkpt(i).ext.Current
                        If wattsMin > watts Then wattsMin = watts
                        If wattMax < watts Then wattMax = watts
                        wattAvg += watts
                        ' Points with an empty magnet field are left out of the min, max and sum.
                        ' Points with a zero inclination are likewise left out below.
                        If MKGPX.trk.trkseg.trkpt(i).ext.MagnetField <> "" Then
                            If MKGPX.trk.trkseg.trkpt(i).ext.MagnetField < MagnetMin Then MagnetMin = MKGPX.trk.trkseg.trkpt(i).ext.MagnetField
                            If MKGPX.trk.trkseg.trkpt(i).ext.MagnetField > MagnetMax Then MagnetMax = MKGPX.trk.trkseg.trkpt(i).ext.MagnetField
                            MagnetAvg += MKGPX.trk.trkseg.trkpt(i).ext.MagnetField
                        End If
                        If MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0) <> 0 Then
                            If MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0) < MagnetInclinatioMin Then MagnetInclinatioMin = MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0)
                            If MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0) > MagnetInclinatioMax Then MagnetInclinatioMax = MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0)
                            MagnetInclinatioAvg += MKGPX.trk.trkseg.trkpt(i).ext.MagnetInclination(0)
                        End If
                        'RAW gps heigth (ignore VBOOL off)
                        If MKGPX.trk.trkseg.trkpt(i).ext.ele_raw <> 0 Then
                            If MKGPX.trk.trkseg.trkpt(i).ext.ele_raw < GPSElevationRAWMIN Then GPSElevationRAWMIN = MKGPX.trk.trkseg.trkpt(i).ext.ele_raw
                            If MKGPX.trk.trkseg.trkpt(i).ext.ele_raw > GPSElevationRAWMax Then GPSElevationRAWMax = MKGPX.trk.trkseg.trkpt(i).ext.ele_raw
                            GPSElevationRAWAvg += MKGPX.trk.trkseg.trkpt(i).ext.ele_raw
                            GPSElevationRAWCount += 1
                        End If
                        'errorcodes
                        If MKGPX.trk.trkseg.trkpt(i).ext.ErrorCode <> "000" And MKGPX.trk.trkseg.trkpt(i).ext.ErrorCode <> "" AndAlso CInt(MKGPX.trk.trkseg.trkpt(i).ext.ErrorCode) < errorCodes.Length Then
                            ' ErrorCode is used directly as an index into errorCodes, whose length
                            ' comes from ErrorCodesNaviStrings. A code without a text there is not
                            ' counted.
                            errorCodes(MKGPX.trk.trkseg.trkpt(i).ext.ErrorCode) += 1
                        End If
                        ' Per-motor current and temperature are read only for points whose arrays
                        ' exist. Index ff follows motorcount, and the local arrays hold 12 motors.
                        For ff = 0 To motorcount - 1
                            If Not MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent Is Nothing Then
                                If motorCurrentMin(ff) > MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent(ff) Then
                                    motorCurrentMin(ff) = MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent(ff)
                                End If
                                If motorCurrentMax(ff) < MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent(ff) Then
                                    motorCurrentMax(ff) = MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent(ff)
                                End If
                                motorCurrentAvg(ff) += MKGPX.trk.trkseg.trkpt(i).ext.MotorCurrent(ff)
                            End If
                        Next
                        For ff = 0 To motorcount - 1
                            If Not MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature Is Nothing Then
                                If motorTempMin(ff) > MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature(ff) Then
                                    motorTempMin(ff) = MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature(ff)
                                End If
                                If motorTempMax(ff) < MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature(ff) Then
                                    motorTempMax(ff) = MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature(ff)
                                End If
                                motorTempAvg(ff) += MKGPX.trk.trkseg.trkpt(i).ext.BL_Temperature(ff)
                            End If
                        Next
                        ' Flags are hex text such as "0x1A". Replacing "0x" with "&H" lets CInt
                        ' parse it, giving 26. A flag counts only when every bit of the mask from
                        ' ErrorCodesBits is set.
                        If MKGPX.trk.trkseg.trkpt(i).ext.FCFlags2(0) <> "" Then
                            If (CInt(MKGPX.trk.trkseg.trkpt(i).ext.FCFlags2(0).Replace("0x", "&H")) And ErrorCodesBits(4)) = ErrorCodesBits(4) Then
                                FCFlags(0) += 1
                            End If
                            If (CInt(MKGPX.trk.trkseg.trkpt(i).ext.FCFlags2(0).Replace("0x", "&H")) And ErrorCodesBits(5)) = ErrorCodesBits(5) Then
                                FCFlags(1) += 1
                            End If
                            ' The third flag counter reads the second FCFlags2 entry, but the
                            ' guard checks only that the first entry is not empty.
                            If (CInt(MKGPX.trk.trkseg.trkpt(i).ext.FCFlags2(1).Replace("0x", "&H")) And ErrorCodesBits(2)) = ErrorCodesBits(2) Then
                                FCFlags(2) += 1
                            End If
                        End If
                        ' NCFlag may come with or without the "0x" prefix. For example, both
                        ' "0x1a" and "1a" become "&H1a", which is 26.
                        If MKGPX.trk.trkseg.trkpt(i).ext.NCFlag.StartsWith("0x") Then
                            If (CInt(MKGPX.trk.trkseg.trkpt(i).ext.NCFlag.Replace("0x", "&H")) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then
                                NCFlags += 1
                            End If
                        Else
                            If (CInt("&H" & MKGPX.trk.trkseg.trkpt(i).ext.NCFlag.ToLower) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then
                                NCFlags += 1
                            End If
                        End If
                    Next

                    'Time (earliest start, latest end)
                    If StartDateComp > MKGPX.trk.trkseg.trkpt(l).time Then
                        StartDateComp = MKGPX.trk.trkseg.trkpt(l).time
                    End If
                    ' The date span keeps the earliest first-point time and the latest last-point
                    ' time over all loaded files.
                    If EndDateComp < MKGPX.trk.trkseg.trkpt(l2).time Then
                        EndDateComp = MKGPX.trk.trkseg.trkpt(l2).time
                    End If
                    ' DateDiff in seconds is added per file, so idle time between files is not
                    ' part of the total duration.
                    MultiLogDuration += DateDiff(DateInterval.Second, MKGPX.trk.trkseg.trkpt(l).time, MKGPX.trk.trkseg.trkpt(l2).time)
                    'Cap
                    CapacityAccumulated += MKGPX.trk.trkseg.trkpt(l2).ext.Capacity - MKGPX.trk.trkseg.trkpt(l).ext.Capacity
                    'FC error counter
                    If IsNumeric(MKGPX.trk.trkseg.trkpt(l2).ext.FC_I2C_ErrorCounter) Then FC_I2C_ErrorCounter_Accu += CInt(MKGPX.trk.trkseg.trkpt(l2).ext.FC_I2C_ErrorCounter)
                    ' The FC error counters are taken from each file's last point and summed over
                    ' files. Non-numeric text is ignored through IsNumeric.
                    If IsNumeric(MKGPX.trk.trkseg.trkpt(l2).ext.FC_SPI_ErrorCounter) Then FC_SPI_ErrorCounter_Accu += CInt(MKGPX.trk.trkseg.trkpt(l2).ext.FC_SPI_ErrorCounter)
                Catch ex As Exception
                    ' Continue For moves on to the next file, so after an exception this file's
                    ' times, capacity and counters are not added.
                    Continue For
                End Try
                'progress again
                Application.DoEvents()
            End If
nächste:
        Next
        'add info to status textbox
        'calc avg
        wattAvg = wattAvg \ (totalcount + 1)
        MagnetAvg = MagnetAvg \ (totalcount + 1)
        MagnetInclinatioAvg = MagnetInclinatioAvg \ (totalcount + 1)
        ' Only the points with a raw GPS altitude were summed.
        GPSElevationRAWAvg = GPSElevationRAWAvg / GPSElevationRAWCount
        ' Motor averages use the same divisor as the other point averages.
        For i = 0 To motorcount - 1
            motorCurrentAvg(i) = motorCurrentAvg(i) / (totalcount + 1)
            motorTempAvg(i) = motorTempAvg(i) / (totalcount + 1)
        Next
        'total flight
        txtStats.Text &= "Flight summary of " & OpenGPXFileDialog.FileNames.Length - filecount & " GPX logs" & vbNewLine
        ' The dash line is one character shorter than all text in txtStats so far, including the
        ' line break just added.
        txtStats.Text &= StrDup(txtStats.Text.Length - 1, "-") & vbNewLine
        txtStats.Text &= "Flight date span: " & StartDateComp & " - " & EndDateComp & vbNewLine
        ' TimeSpan.FromSeconds formats the seconds. For example, 3725 shows as 01:02:05.
        txtStats.Text &= "Total duration: " & MultiLogDuration & " secs, " & TimeSpan.FromSeconds(MultiLogDuration).ToString & vbNewLine
        txtStats.Text &= "Batt. time    : " & totalbattduration & " secs, " & TimeSpan.FromSeconds(totalbattduration).ToString & vbNewLine & vbNewLine
        ' UNIT 0 prints device units (cm, cm/s, barometric steps), UNIT 1 converts to metres, m/s
        ' and km/h, and UNIT 2 to feet, ft/s and mph.
        Select Case UNIT
            Case 0  '=metric
                txtStats.Text &= "Elevation(GPS)  : " & GPSElevationMin & "  " & Math.Round((GPSElevationAvg) / (totalcount + 1), 2) & "  " & GPSElevationMax & " m (min/avg/max)" & vbNewLine
                If GPSElevationRAWMIN <> 99999999999 Then txtStats.Text &= "GPS alt. (raw)  : " & GPSElevationRAWMIN & "  " & Math.Round(GPSElevationRAWAvg, 3) & "  " & GPSElevationRAWMax & " m" & vbNewLine
                ' In this mode the barometric values are printed unscaled, and the label notes
                ' that one unit is 5 cm.
                txtStats.Text &= "Altitude(Barom.): " & BAROElevationMin & "  " & Math.Round(BAROElevationAvg / (totalcount + 1), 2) & "  " & MaxBaroHeight & " (1=5cm)" & vbNewLine
                If HasLaser Then
                    txtStats.Text &= "Altitude(Laser) : " & LaserMin & "  " & Math.Round(LaserAVG / (totalcount + 1), 2) & "  " & LaserMax & " m" & vbNewLine
                End If
                txtStats.Text &= "Vertical speed:   " & VertSpeedMin & "    " & Math.Round(VertSpeedAvg / (totalcount + 1), 2) & "  " & VertSpeedMax & " cm/s" & vbNewLine
                txtStats.Text &= "Max speed:        " & MaxSpeed & " cm/s" & vbNewLine
                txtStats.Text &= "Max target dist.: " & TargetDistMax & " cm" & vbNewLine
                txtStats.Text &= "Max distance/LOS: " & Math.Round(MaxDistance, 1) & " m / " & Math.Round(MaxDistanceWithAlt, 1) & " m" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance, 1) & " m (ground) /" & Math.Round(FlightDistanceWithAlt, 1) & " m (+alt)" & vbNewLine & vbNewLine
            Case 1 ' metric
                txtStats.Text &= "Elevation(GPS)  : " & GPSElevationMin & "  " & Math.Round((GPSElevationAvg) / (totalcount + 1), 2) & "  " & GPSElevationMax & " m (min/avg/max)" & vbNewLine
                If GPSElevationRAWMIN <> 99999999999 Then txtStats.Text &= "GPS alt. (raw)  : " & GPSElevationRAWMIN & "  " & Math.Round(GPSElevationRAWAvg, 3) & "  " & GPSElevationRAWMax & " m" & vbNewLine
                ' ×5/100 turns 5 cm steps into metres. For example, a maximum of 600 prints as 30
                ' m.
                txtStats.Text &= "Altitude(Barom.): " & BAROElevationMin * 5 / 100 & "  " & Math.Round(CDbl(BAROElevationAvg) / CDbl(totalcount + 1) * 5 / 100, 2) & "  " & MaxBaroHeight * 5 / 100 & " m" & vbNewLine
                If HasLaser Then
                    txtStats.Text &= "Altitude(Laser) : " & LaserMin & "  " & Math.Round(LaserAVG / (totalcount + 1), 2) & "  " & LaserMax & " m" & vbNewLine
                End If
                ' Dividing cm/s by 100 gives m/s. For example, −150 prints as −1.5.
                txtStats.Text &= "Vertical speed  : " & VertSpeedMin / 100 & "  " & Math.Round(CDbl(VertSpeedAvg) / CDbl(totalcount + 1) / 100, 2) & "  " & VertSpeedMax / 100 & " m/s" & vbNewLine
                ' cm/s ×3.6/100 gives km/h. For example, 1000 cm/s becomes 36 km/h.
                txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 3.6 / 100, 1) & " km/h" & vbNewLine
                txtStats.Text &= "Max target dist.: " & TargetDistMax / 100 & " m" & vbNewLine
                txtStats.Text &= "Max distance/LOS: " & Math.Round(MaxDistance, 1) & " m / " & Math.Round(MaxDistanceWithAlt, 1) & " m" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance, 1) & " m (ground) /" & Math.Round(FlightDistanceWithAlt, 1) & " m (+alt)" & vbNewLine & vbNewLine
            Case 2  '= us
                txtStats.Text &= "Elevation(GPS)  : " & Math.Round(GPSElevationMin * 3.28083, 2) & "  " & Math.Round((GPSElevationAvg) / (totalcount + 1) * 3.28083, 2) & "  " & Math.Round(GPSElevationMax * 3.28083, 2) & " ft (min/avg/max)" & vbNewLine
                If GPSElevationRAWMIN <> 99999999999 Then txtStats.Text &= "GPS alt. (raw)  : " & Math.Round((GPSElevationRAWMIN * 3.28083), 3) & "  " & Math.Round((GPSElevationRAWAvg * 3.28083), 3) & "  " & Math.Round((GPSElevationRAWMax * 3.28083), 3) & " ft" & vbNewLine
                ' ×5 gives centimetres, and 0.0328083 feet per centimetre converts them. For
                ' example, 600 steps gives 3000 cm, about 98.42 ft.
                txtStats.Text &= "Altitude(Barom.): " & Math.Round(BAROElevationMin * 5 * 0.0328083, 2) & "  " & Math.Round(CDbl(BAROElevationAvg) / CDbl(totalcount + 1) * 5 * 0.0328083, 2) & "  " & Math.Round(MaxBaroHeight * 5 * 0.0328083, 2) & " ft" & vbNewLine
                If HasLaser Then
                    txtStats.Text &= "Altitude(Laser) : " & Math.Round(LaserMin * 3.28083, 2) & "  " & Math.Round(LaserAVG / (totalcount + 1) * 3.28083, 2) & "  " & Math.Round(LaserMax * 3.28083, 2) & " ft (min/avg/max)" & vbNewLine
                End If
                txtStats.Text &= "Vertical speed  : " & Math.Round(VertSpeedMin * 0.0328084, 2) & "  " & Math.Round(CDbl(VertSpeedAvg) / CDbl(totalcount + 1) * 0.0328084, 2) & "  " & Math.Round(VertSpeedMax * 0.0328084, 2) & " ft/s" & vbNewLine
                ' cm/s ×2.236936/100 gives mph. For example, 1000 cm/s is about 22.4 mph.
                txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 2.236936 / 100, 1) & " mph" & vbNewLine
                txtStats.Text &= "Max target dist.: " & TargetDistMax * 0.0328083 & " ft" & vbNewLine
                txtStats.Text &= "Max distance/LOS: " & Math.Round(MaxDistance * 3.28083, 1) & " ft / " & Math.Round(MaxDistanceWithAlt * 3.28083, 1) & " ft" & vbNewLine
                txtStats.Text &= "Flight distance : " & Math.Round(FlightDistance * 3.28083, 1) & " ft (ground) /" & Math.Round(FlightDistanceWithAlt * 3.28083, 1) & " ft (+alt)" & vbNewLine & vbNewLine
        End Select
        'sats
        txtStats.Text &= "Sats    : " & SatsMin & "  " & Math.Round(CDbl(SatsAvg) / (totalcount + 1), 0) & "  " & SatsMax & vbNewLine
        ' Voltage shows only min and max, with no average.
        txtStats.Text &= "Voltage : min. " & VoltMin & ", max. " & VoltMax & " V" & vbNewLine
        txtStats.Text &= "Current : " & CurrMin & "  " & Math.Round(CDbl(CurrAvg / (totalcount + 1)), 0) & "  " & CurrMax & " A" & vbNewLine
        txtStats.Text &= "Wattage : " & Math.Round(wattsMin, 0) & "  " & wattAvg & "  " & wattMax & " W" & vbNewLine
        ' The capacity sums each file's last-minus-first Capacity, so a battery change between
        ' files does not carry over.
        txtStats.Text &= "Capacity: " & CapacityAccumulated & " mAh" & vbNewLine & vbNewLine
        For i = 0 To motorcount - 1
            Dim BLTempAVGStr As String
            ' A motor whose average equals −1 is left out of the list.
            If motorCurrentAvg(i) = -1 Then Continue For
            BLTempAVGStr = Math.Round(motorTempAvg(i), 0)
            ' A rounded average temperature of −1 is shown as 0.
            If BLTempAVGStr = "-1" Then BLTempAVGStr = "0"
            ' Motor currents are divided by 10 before printing, so a stored 125 shows as 12.5 A.
            Dim moto As String = "Motor" & (i + 1) & ": " & Format(motorCurrentMin(i) / 10, "0.0") & "  " & Format(Math.Round(motorCurrentAvg(i) / 10, 1), "0.0") & "  " & Format(motorCurrentMax(i) / 10, "0.0") & " A"
            Select Case UNIT
                Case 0, 1 ' Metric
                    ' Space pads the current part to 30 characters so the temperature columns line
                    ' up. This holds while the current text stays under 30 characters.
                    txtStats.Text &= moto & Space(30 - moto.Length) & "Temp: " & motorTempMin(i) & "  " & BLTempAVGStr & "  " & motorTempMax(i) & " °C" & vbNewLine
                Case 2 'US
                    ' Celsius to Fahrenheit is 1.8·C+32. For example, 40 °C prints as 104 °F.
                    txtStats.Text &= moto & Space(30 - moto.Length) & "Temp: " & Math.Round(1.8 * motorTempMin(i) + 32) & "  " & Math.Round(1.8 * CDbl(BLTempAVGStr) + 32) & "  " & Math.Round(1.8 * motorTempMax(i) + 32) & " °F" & vbNewLine
            End Select
        Next
        'Mgnet OK?
        Dim mok As String
        mok = " (ok)"
        ' The magnet field counts as ok only when both the min and the max stay within 80 to 120
        ' percent.
        If MagnetMax > 120 Or MagnetMin < 80 Then
            mok = " (!)"
        End If
        txtStats.Text &= vbNewLine & "Magnet Field:        " & MagnetMin & "  " & MagnetAvg & "  " & MagnetMax & " %" & mok & vbNewLine
        ' If the minimum still equals its 99999 start value, no point had a non-zero inclination.
        If MagnetInclinatioMin = 99999 Then
            txtStats.Text &= "Magnet Inclination:  -" & vbNewLine & vbNewLine
        Else
            txtStats.Text &= "Magnet Inclination:  " & MagnetInclinatioMin & "  " & MagnetInclinatioAvg & "  " & MagnetInclinatioMax & " deg" & vbNewLine & vbNewLine
        End If
        'Notes/errors
        Dim ErrorsLoading As Boolean = False
        ' corruptGPXLoaded and ProblemAt are form-level results left by LoadGPX. The counts quoted
        ' are the combined array length minus one.
        If corruptGPXLoaded = True Then
            ' ErrorsLoading makes sure the "Errors / warnings:" header is written once, before
            ' whichever entry comes first.
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "Corrupt GPX file end detected! (Loaded " & MKGPX.trk.trkseg.trkpt.Length - 1 & " tracks)"
            ErrorsLoading = True
        End If
        If ProblemAt(0) <> "" Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "Corrupt data inbetween detected! (Loaded " & MKGPX.trk.trkseg.trkpt.Length - 1 & " tracks)"
            ' Each entry of ProblemAt gets its own line, numbered from 1.
            For i = 0 To ProblemAt.Length - 1
                txtStats.Text &= vbNewLine & "Problem #" & i + 1 & " found at GPS time: " & ProblemAt(i) & vbNewLine
            Next
            ErrorsLoading = True
        End If
        If FC_I2C_ErrorCounter_Accu > 0 Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "I2C errors:  " & FC_I2C_ErrorCounter_Accu
            ErrorsLoading = True
        End If
        If FC_SPI_ErrorCounter_Accu > 0 Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "SPI errors:  " & FC_SPI_ErrorCounter_Accu
            ErrorsLoading = True
        End If
        ' Only codes with a non-zero count are listed, with their text from ErrorCodesNaviStrings
        ' and their index.
        For i = 0 To errorCodes.Length - 1
            If errorCodes(i) > 0 Then
                If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbNewLine & "Error """ & ErrorCodesNaviStrings(i) & """ (" & i & ") occured " & errorCodes(i) & " times!"
                ErrorsLoading = True
            End If
        Next
        'fc flags
        If FCFlags(0) > 0 Then
            ' The bit numbers printed match the masks tested in the loop: 4 and 5 of the first
            ' flag entry, and 2 of the second.
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings(4) & """ (4) occured " & FCFlags(0) & " times!"
            ErrorsLoading = True
        End If
        If FCFlags(1) > 0 Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings(5) & """ (5) occured " & FCFlags(1) & " times!"
            ErrorsLoading = True
        End If
        If FCFlags(2) > 0 Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "FC-Flag """ & FCFlagsStrings2(2) & """ (2) occured " & FCFlags(2) & " times!"
            ErrorsLoading = True
        End If
        If NCFlags > 0 Then
            If ErrorsLoading = False Then txtStats.Text &= "Errors / warnings:"
            txtStats.Text &= vbNewLine & "NC-Flag """ & NCFlagsStrings(3) & """ (3) occured " & NCFlags & " times!"
            ErrorsLoading = True
        End If
        ' This line appears only when none of the checks above wrote an entry.
        If ErrorsLoading = False Then
            txtStats.Text &= "No errors found ;)"
        End If
        ' Files rejected by LoadGPX are named by count only. Skipped non-.GPX names are not
        ' included.
        If filecount > 0 Then txtStats.Text &= vbNewLine & vbNewLine & filecount & " GPX files with loading errors"
        'show panel etc
        ShowExtraInfo()
        ' The sync offset for this form is reset to 0 before the views redraw the combined log.
        SyncTime(Me) = 0
        'Start updating
        UpdateViews()
        ' The combined log is marked as loaded by hand, and the progress bar is put back to its
        ' default Marquee state with a maximum of 100.
        HasLoadedManual = True
        'Stop progressbar
        tsPb.Visible = False
        tsPb.Maximum = 100
        tsPb.Style = ProgressBarStyle.Marquee
        tsPb.Value = 0
        'Change caption
        CurrentGPXFile = "(Combined Logs from " & System.IO.Path.GetFileName(OpenGPXFileDialog.FileNames(0)) & " to " & System.IO.Path.GetFileName(OpenGPXFileDialog.FileNames(OpenGPXFileDialog.FileNames.Length - 1)) & ")"
        'unlock player
        TVLog.Enabled = True
        'Change mouse cursor
        SplitContainer1.Cursor = Cursors.VSplit
        ' The caption is built from the first and last names in dialog order. The cursors are
        ' reset to the same ones the tree and splitter use outside loading.
        TVLog.Cursor = Cursors.Hand
    End Sub

End Class
