' Builds the flight summary text in txtStats from the loaded GPX track. ShowGPXData makes one pass
' over the chosen range of track points, keeping minima, maxima and running sums for position,
' altitude, speed, power, magnet, motor, error-code and flag values. It then prints them in the
' unit mode chosen by UNIT and ends with a list of errors and warnings. The range is GridView's
' first and last selected rows, or else the whole track. The class fields MaxSpeed, MaxBaroHeight
' and firstGoodGPS are reset and refilled on every call, and ShowExtraInfo is called last to fill
' in the remaining values.
Option Explicit On
Imports System.Math
Imports System.IO
Imports IxdaNia.GPX
Imports IxdaNia.Globals
Imports IxdaNia.Utils
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "GUI output"
    ''' <summary>
    ''' Reads MKGPX and the flags BadGPXFile, corruptGPXLoaded and ProblemAt, which are set
    ''' elsewhere, so a track must already be loaded. Every figure is rebuilt from scratch on each
    ''' call, and txtStats is cleared before the new text is appended.
    ''' </summary>
    Private Sub ShowGPXData()
        Dim Elevation As Double
        Dim AltBaro As Long
        Dim CurrentAvg, CurrentMax As Single
        Dim Wattage, WattageMax, WattageAvg As Double
        Dim VSpeedMax, VSpeedAvg As Long
        Dim MagnetFieldMax As Integer
        Dim MagnetFieldAvg As Long
        Dim MagnetInclinMax, MagnetInclinAvg As Double
        Dim ShowCurrentGPXFile As String
        Dim LaserMeasurements, LaserMeasurementsMax As Double
        Dim EleRawMin, EleRawMax, EleRawAvg As Double

        ShowCurrentGPXFile = CurrentGPXFile
        ' A bad file skips all statistics. The status text turns red and shows the file name, the
        ' status reset timer is disabled, all views are cleared, the bad-file view is shown and
        ' the progress bar is hidden before returning.
        If BadGPXFile Then
            TimerResetStatusText.Enabled = False
            tslblStatus.ForeColor = Color.Red
            tslblStatus.Text = "(Bad GPX file) " & CurrentGPXFile

            ClearAllViews(False)
            ShowBadGPX(ShowCurrentGPXFile, 0, "")
            tsPb.Visible = False

            Exit Sub
        End If
        TimerResetStatusText.Enabled = False

        txtStats.Clear()

        Dim TrackIndex As Long

        'Add distance
        Dim distB, distLos, flightDistance, flightDistanceBaro As Double
        Dim ElevationMax As Double = 0
        MaxSpeed = 0
        ' Minimum trackers start at very large sentinel values and maximum trackers start at zero,
        ' so the first point of the range replaces every minimum. A maximum stays at 0 when every
        ' value in the range is negative.
        Dim ElevationMin As Double = 1000000000000000000
        MaxBaroHeight = 0
        Dim AltBaroMin As Long = 999999999999999999
        Dim TargetDistMax As Double = 0
        ' Satellite counts and voltages are kept as strings and compared through CDbl on every
        ' point. SatsMin starts at "255" so that any real count replaces it.
        Dim SatsMax As String = "0"
        Dim SatsMin As String = "255"
        Dim SatsAvg As String = "0"
        Dim VoltageMin As String = "99999"
        Dim VoltageMax As String = "0"
        Dim CurrentMin As Single = 99999
        'measuring the motor currents
        Dim MotorCurMin(11) As Double
        ' Each per-motor array has slots 0 to 11, and only the first motorcount slots are touched,
        ' so motorcount must not exceed 12. Maxima and sums start at 0 from the declaration.
        Dim MotorCurSum(11) As Double
        Dim MotorCurMax(11) As Double
        'measuring the motor temp
        Dim MotorBLTempMin(11) As Double
        Dim MotorBLTempSum(11) As Double
        Dim MotorBLTempMax(11) As Double
        'Wattage
        Dim WattageMin As Double = 99999
        Dim VSpeedMin As Long = 999999999999999999
        Dim MagnetFieldMinInt As Int32 = 99999
        Dim MagnetInclinMin As Double = 99999
        Dim LaserMeasurementMin As Double
        'ErrorCodesNaviStrings
        Dim ErrorCodesNaviStringsCount(0 To ErrorCodesNaviStrings.Length - 1) As Integer
        ' FCFlags2StringsCount holds one counter for each of the three FlightCtrl flag masks
        ' tested in the loop, and NCFlagsStringsCount counts the single NC flag mask.
        ' ErrorCodesNaviStringsCount has one slot per text in ErrorCodesNaviStrings, so an error
        ' code indexes its own text directly.
        Dim FCFlags2StringsCount(0 To 2) As Integer
        Dim NCFlagsStringsCount As Integer

        ' If EleRawMin still holds exactly 99999999999.0 after the loop, no raw GPS altitude was
        ' found. That decides whether the start altitude and the raw altitude line are printed.
        EleRawMin = 99999999999.0
        LaserMeasurementMin = 99999999999.0

        ' -1 means no point with a GPS position (lat/lon not both 0) has been seen yet; it is reset
        ' on every call.
        firstGoodGPS = -1
        ' Motor current and temperature minima start at 999, so the first real reading below that
        ' replaces them.
        For k = 0 To motorcount - 1
            MotorBLTempMin(k) = 999
            MotorCurMin(k) = 999
        Next
        Dim startSelected, endSelected As Long
        ' When both selection ends compare equal to Nothing, the whole track is used, from point 0
        ' to the last point.
        If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
            startSelected = GridView.firstselected
            endSelected = GridView.lastselected
        Else
            startSelected = 0
            endSelected = CType(MKGPX.trk.trkseg.trkpt.Length - 1, Long)
        End If

        ' Both ends are inclusive, so the point count is endSelected - startSelected + 1. Every
        ' average below divides by that count, including points that lack the value being
        ' averaged.
        For TrackIndex = startSelected To endSelected
            'find the first valid track - avoid crach if first track is corrupt
            'If the current track has a lat or a lon other than 0 (a GPS fix), then the track data is ok
            If ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lat) <> 0 Or ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lon) <> 0 Then
                ' The first point with a GPS position becomes the origin for the
                ' distance-to-start values.
                If firstGoodGPS = -1 Then firstGoodGPS = TrackIndex
                'calc distance to start in m
                Dim dy As Double = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lat))
                ' Uses a flat-earth approximation. A degree difference is multiplied by
                ' 111.32387156969608 km, longitude is scaled by the cosine of the mean latitude
                ' (0.01745 converts degrees to radians), and the result is multiplied by 1000 to
                ' give metres. Example: from 48.0000/11.0000 to 48.0010/11.0000, dy is about
                ' -0.1113 km and dx is 0, so distGround is about 111.3 m.
                Dim MidLat As Double = (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lat)) / 2 * 0.01745
                Dim dx As Double = 111.32387156969608 * Math.Cos(MidLat) * (ToDouble(MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lon))
                Dim distGround As Double = Math.Sqrt(dx * dx + dy * dy) * 1000
                Dim distg2g As Double
                ' The line-of-sight distance combines ground distance and height by Pythagoras.
                ' When the menu item is checked, the height is the GPS elevation ele. Otherwise it
                ' is the barometric Altimeter(0) reading in 5 cm steps. Example: ground 30 m and
                ' altimeter 800 (800 * 5 / 100 = 40 m) give 50 m.
                If UseGPSElevationForLOSToolStripMenuItem.Checked Then
                    distg2g = (distGround ^ 2 + (MKGPX.trk.trkseg.trkpt(TrackIndex).ele ^ 2)) ^ 0.5
                Else
                    distg2g = (distGround ^ 2 + ((ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0)) * 5 / 100) ^ 2)) ^ 0.5
                End If
                ' distB and distLos keep the largest ground and line-of-sight distances from the
                ' first GPS point seen anywhere in the range.
                If distB < distGround Then distB = distGround
                If distLos < distg2g Then distLos = distg2g
                'calc distance from start to end of flight
                If TrackIndex > startSelected And TrackIndex > firstGoodGPS Then
                    ' Each segment needs a predecessor inside the range that comes after the first
                    ' GPS point, and it is measured with the same approximation from that
                    ' predecessor to this point. flightDistance sums the ground lengths, and
                    ' flightDistanceBaro sums the lengths including the height change.
                    dy = 111.32387156969608 * (ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex - 1).lat) - ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lat))
                    MidLat = (ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex - 1).lat) + ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lat)) / 2 * 0.01745
                    dx = 111.32387156969608 * Math.Cos(MidLat) * (ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex - 1).lon) - ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).lon))
                    Dim distGround1 As Double = Math.Sqrt(dx * dx + dy * dy) * 1000
                    Dim distg2g1, dAlt As Double
                    If UseGPSElevationForLOSToolStripMenuItem.Checked Then
                        ' The height change is made positive, so climbing and descending both add
                        ' length. Example: altimeter 100 then 140 gives 40 steps, which is 2 m,
                        ' and a 10 m ground segment then counts as about 10.2 m.
                        dAlt = MKGPX.trk.trkseg.trkpt(TrackIndex).ele - MKGPX.trk.trkseg.trkpt(TrackIndex - 1).ele
                        If dAlt < 0 Then dAlt = -dAlt
                        distg2g1 = (distGround1 ^ 2 + (dAlt) ^ 2) ^ 0.5
                    Else
                        dAlt = ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0)) - ToDouble(MKGPX.trk.trkseg.trkpt(TrackIndex - 1).ext.Altimeter(0))
                        If dAlt < 0 Then dAlt = -dAlt
                        distg2g1 = (distGround1 ^ 2 + ((dAlt * 5 / 100) ^ 2)) ^ 0.5
                    End If
                    flightDistance += distGround1
                    flightDistanceBaro += distg2g1
                End If
            End If
            ' The values from here on are collected for every point in the range, including points
            ' without a GPS position.
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ele > ElevationMax Then ElevationMax = MKGPX.trk.trkseg.trkpt(TrackIndex).ele
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ele < ElevationMin Then ElevationMin = MKGPX.trk.trkseg.trkpt(TrackIndex).ele
            ' The elevation sum feeds the GPS elevation average. Points without a GPS position
            ' still add to both this sum and the divisor.
            Elevation += MKGPX.trk.trkseg.trkpt(TrackIndex).ele
            ' Laser values are only gathered when HasLaser is set. The laser line is printed under
            ' the same condition.
            If HasLaser Then
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Laser > LaserMeasurementsMax Then LaserMeasurementsMax = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Laser
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Laser < LaserMeasurementMin Then LaserMeasurementMin = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Laser
                LaserMeasurements += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Laser
            End If
            ' Altimeter(0) is compared as a Double but stored in Long variables, so MaxBaroHeight,
            ' AltBaroMin and the sum AltBaro all hold whole numbers of 5 cm steps.
            If CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0)) > MaxBaroHeight Then MaxBaroHeight = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0), Long)
            If CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0)) < AltBaroMin Then AltBaroMin = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0), Long)
            AltBaro += CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Altimeter(0))

            ' Ground and vertical speeds are in cm/s, which is the unit the raw mode 0 prints. The
            ' vertical speed extremes are kept as Long, while the sum VSpeedAvg is a Long running
            ' total.
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.GroundSpeed > MaxSpeed Then MaxSpeed = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.GroundSpeed
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.VerticalSpeed > VSpeedMax Then VSpeedMax = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.VerticalSpeed, Long)
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.VerticalSpeed < VSpeedMin Then VSpeedMin = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.VerticalSpeed, Long)
            VSpeedAvg += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.VerticalSpeed

            If CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.TargetDistance) > TargetDistMax Then TargetDistMax = CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.TargetDistance)
            ' The satellite sum is carried in the SatsAvg string and parsed again on every point.
            ' For example, "120" plus a point with 8 satellites becomes "128".
            If MKGPX.trk.trkseg.trkpt(TrackIndex).sat > CDbl(SatsMax) Then SatsMax = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).sat, String)
            If MKGPX.trk.trkseg.trkpt(TrackIndex).sat < CDbl(SatsMin) Then SatsMin = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).sat, String)
            SatsAvg = CStr(CDbl(SatsAvg) + MKGPX.trk.trkseg.trkpt(TrackIndex).sat)
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Voltage < CDbl(VoltageMin) Then VoltageMin = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Voltage, String)
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Voltage > CDbl(VoltageMax) Then VoltageMax = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Voltage, String)

            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current < CurrentMin Then CurrentMin = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current, Single)
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current > CurrentMax Then CurrentMax = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current, Single)
            CurrentAvg += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current
            'Wattage calculation
            Wattage = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Voltage * MKGPX.trk.trkseg.trkpt(TrackIndex).ext.Current
            If WattageMin > Wattage Then WattageMin = Wattage
            If WattageMax < Wattage Then WattageMax = Wattage
            WattageAvg += Wattage

            ' An empty MagnetField string is left out of min, max and sum, but the average later
            ' still divides by the full point count.
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField <> "" Then
                If CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField) < MagnetFieldMinInt Then MagnetFieldMinInt = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField, Int32)
                If CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField) > MagnetFieldMax Then MagnetFieldMax = CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField, Int32)
                MagnetFieldAvg += CDbl(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetField)
            End If
            ' Inclination and raw GPS altitude are only used when they differ from Nothing. Their
            ' minima keep the sentinel values, 99999 and 99999999999.0, when no value passes this
            ' check.
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0) <> Nothing Then
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0) < MagnetInclinMin Then MagnetInclinMin = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0)
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0) > MagnetInclinMax Then MagnetInclinMax = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0)
                MagnetInclinAvg += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MagnetInclination(0)
            End If
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw <> Nothing Then
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw < EleRawMin Then EleRawMin = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw > EleRawMax Then EleRawMax = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw
                EleRawAvg += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ele_raw
            End If
            'Error Counting
            ' A code without a text in ErrorCodesNaviStrings is not counted.
            If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ErrorCode <> "000" And MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ErrorCode <> "" AndAlso CInt(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ErrorCode) < ErrorCodesNaviStringsCount.Length Then
                ' Reached only when the code is neither "000" nor empty. AndAlso keeps CInt from
                ' running on an empty string, and the length check skips codes without a text. For
                ' example, "007" is counted in slot 7.
                ErrorCodesNaviStringsCount(CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.ErrorCode, Integer)) += 1
            End If

            ' Motor values are skipped for points whose MotorCurrent or BL_Temperature array is
            ' Nothing. When present, each array must hold at least motorcount entries.
            For k = 0 To motorcount - 1
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent IsNot Nothing Then
                    If MotorCurMin(k) > MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent(k) Then MotorCurMin(k) = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent(k)
                    If MotorCurMax(k) < MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent(k) Then MotorCurMax(k) = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent(k)
                    MotorCurSum(k) += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.MotorCurrent(k)
                End If
            Next
            For k = 0 To motorcount - 1
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature IsNot Nothing Then
                    If MotorBLTempMin(k) > MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature(k) Then MotorBLTempMin(k) = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature(k)
                    If MotorBLTempMax(k) < MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature(k) Then MotorBLTempMax(k) = MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature(k)
                    MotorBLTempSum(k) += MKGPX.trk.trkseg.trkpt(TrackIndex).ext.BL_Temperature(k)
                End If
            Next

            ' Flag values are hex strings. Replacing "0x" with "&H" lets VB's string-to-Integer
            ' conversion read them as hex, so "0x30" becomes 48. A point is counted when every bit
            ' of the ErrorCodesBits mask is set.
            If BadGPXFile = False Then
                'FlightCtrl flag search
                'counts all flags
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.FCFlags2(0) <> "" Then
                    If (CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.FCFlags2(0).Replace("0x", "&H"), Integer) And ErrorCodesBits(4)) = ErrorCodesBits(4) Then
                        FCFlags2StringsCount(0) += 1
                    End If
                    If (CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.FCFlags2(0).Replace("0x", "&H"), Integer) And ErrorCodesBits(5)) = ErrorCodesBits(5) Then
                        FCFlags2StringsCount(1) += 1
                    End If
                    If (CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.FCFlags2(1).Replace("0x", "&H"), Integer) And ErrorCodesBits(2)) = ErrorCodesBits(2) Then
                        FCFlags2StringsCount(2) += 1
                    End If
                End If

                ' NCFlag may arrive with or without the "0x" prefix. Bare hex digits get "&H"
                ' prepended, so "1a" becomes "&H1a" (26) before mask ErrorCodesBits(3) is applied.
                If MKGPX.trk.trkseg.trkpt(TrackIndex).ext.NCFlag.StartsWith("0x") Then
                    If (CType(MKGPX.trk.trkseg.trkpt(TrackIndex).ext.NCFlag.Replace("0x", "&H"), Integer) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then
                        NCFlagsStringsCount += 1
                    End If
                Else
                    If (CType("&H" & MKGPX.trk.trkseg.trkpt(TrackIndex).ext.NCFlag.ToLower, Integer) And ErrorCodesBits(3)) = ErrorCodesBits(3) Then
                        NCFlagsStringsCount += 1
                    End If
                End If
            End If
        Next

        ' The power sum is rounded to Long and then integer-divided, so the power average is a
        ' whole number. Example: 25 points summing to 2505.6 W give 2506 \ 25 = 100 W.
        WattageAvg = CType(WattageAvg, Long) \ ((endSelected - startSelected) + 1) '+1 because of tracks 0-24 = 25
        ' MagnetFieldAvg is a Long, so \= truncates the average to a whole percentage.
        MagnetFieldAvg \= (endSelected - startSelected) + 1
        ' Integer division leaves the inclination average a whole number of degrees, like the
        ' magnet field; the raw GPS altitude average keeps its fraction.
        MagnetInclinAvg = CType(MagnetInclinAvg, Long) \ ((endSelected - startSelected) + 1)
        EleRawAvg /= (endSelected - startSelected) + 1
        ' Motor sums are turned into averages in place, so from here on MotorCurSum(k) and
        ' MotorBLTempSum(k) hold averages, not totals.
        For k = 0 To motorcount - 1
            MotorCurSum(k) /= (endSelected - startSelected) + 1
            MotorBLTempSum(k) /= (endSelected - startSelected) + 1
        Next

        ' ExtraMsgShown records whether any error or warning line has been written. The first such
        ' line adds the "Errors / warnings:" heading, and if none is written, "No errors found ;)"
        ' is appended at the end.
        Dim ExtraMsgShown As Boolean

        If BadGPXFile Then
            ExtraMsgShown = True
            txtStats.Text &= vbCrLf & "GPX file has no flight data!"
        Else
            Dim duration As Long
            ' The duration is the whole number of seconds between the first and last point of the
            ' range. For example, 125 is printed as "125 secs, 00:02:05".
            duration = DateDiff(DateInterval.Second, MKGPX.trk.trkseg.trkpt(startSelected).time, MKGPX.trk.trkseg.trkpt(endSelected).time)

            txtStats.Text &= "Flight date: " & MKGPX.trk.trkseg.trkpt(startSelected).time
            ' A partial range gets a suffix with 1-based point numbers, so indexes 10 to 49 print
            ' as "[Track 11-50]".
            If startSelected <> 0 Or endSelected <> MKGPX.trk.trkseg.trkpt.Length - 1 Then
                txtStats.Text &= " [Track " & (startSelected + 1) & "-" & (endSelected + 1) & "]" & vbCrLf
            Else
                txtStats.Text &= vbCrLf
            End If
            ' The ".f" custom format adds tenths of a second after each long time string, for
            ' example ".3".
            txtStats.Text &= "Flight time: " & MKGPX.trk.trkseg.trkpt(startSelected).time.ToLongTimeString &
                MKGPX.trk.trkseg.trkpt(startSelected).time.ToString(".f", ci) & " - " &
                MKGPX.trk.trkseg.trkpt(endSelected).time.ToLongTimeString &
                MKGPX.trk.trkseg.trkpt(endSelected).time.ToString(".f", ci) & _
            vbCrLf & "Duration   : " & duration & " secs, " & System.TimeSpan.FromSeconds(duration).ToString() & vbCrLf
            ' Battery time and capacity are read from the last point of the range, not computed as
            ' differences across the range.
            txtStats.Text &= "Batt. time : " & MKGPX.trk.trkseg.trkpt(endSelected).ext.FlightTime & " secs, " & System.TimeSpan.FromSeconds(MKGPX.trk.trkseg.trkpt(endSelected).ext.FlightTime).ToString() & _
            vbCrLf & vbCrLf
            ' The start location is the first point with a GPS position. Its raw altitude is
            ' appended only when some raw altitude was seen, converted to feet with 3.28083 in
            ' mode 2.
            If firstGoodGPS > -1 Then
                'start location
                If EleRawMin <> 99999999999.0 Then
                    Select Case UNIT
                        Case 0, 1
                            txtStats.Text &= "Start Location  : " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat & " / " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon & " @" & Math.Round(MKGPX.trk.trkseg.trkpt(firstGoodGPS).ext.ele_raw, 1) & "m" & vbCrLf
                        Case 2
                            txtStats.Text &= "Start Location  : " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat & " / " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon & " @" & Math.Round(MKGPX.trk.trkseg.trkpt(firstGoodGPS).ext.ele_raw * 3.28083, 1) & "ft" & vbCrLf
                    End Select
                Else
                    txtStats.Text &= "Start Location  : " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lat & " / " & MKGPX.trk.trkseg.trkpt(firstGoodGPS).lon & vbCrLf
                End If
            Else
                txtStats.Text &= "Start Location  : no good GPS values found!"
            End If
            ' UNIT selects the output: 0 prints device units such as cm/s and 5 cm barometric
            ' steps, 1 prints metric values, and 2 prints imperial values. Line labels and their
            ' order are the same in all three modes.
            Select Case UNIT
                Case 0
                    txtStats.Text &= "Elevation(GPS)  : " & ElevationMin & "  " & Math.Round(Elevation / (endSelected - startSelected + 1), 2) & "  " & ElevationMax & " m (min/avg/max)" & vbCrLf
                    If EleRawMin <> 99999999999.0 Then
                        txtStats.Text &= "GPS alt. (raw)  : " & EleRawMin & "  " & Math.Round(EleRawAvg, 3) & "  " & EleRawMax & " m" & vbCrLf
                    End If
                    ' Mode 0 prints barometric values as raw steps, which the "(1=5cm)" suffix
                    ' explains.
                    txtStats.Text &= "Altitude(Barom.): " & AltBaroMin & "  " & Math.Round((AltBaro / (endSelected - startSelected + 1)), 2) & "  " & MaxBaroHeight & " (1=5cm)" & vbCrLf
                    If HasLaser Then
                        txtStats.Text &= "Altitude(Laser) : " & LaserMeasurementMin & "  " & Math.Round(LaserMeasurements / (endSelected - startSelected + 1), 2) & "  " & LaserMeasurementsMax & " m" & vbCrLf
                    End If
                    txtStats.Text &= "Vertical speed:   " & VSpeedMin & "    " & Math.Round(VSpeedAvg / (endSelected - startSelected + 1), 2) & "  " & VSpeedMax & " cm/s" & vbCrLf
                    txtStats.Text &= "Max speed:        " & MaxSpeed & " cm/s" & vbCrLf
                    txtStats.Text &= "Max target dist.: " & TargetDistMax & " cm" & vbCrLf
                    txtStats.Text &= "Max distance/LOS: " & Math.Round(distB, 1) & " m / " & Math.Round(distLos, 1) & " m" & vbCrLf
                    txtStats.Text &= "Flight distance : " & Math.Round(flightDistance, 1) & " m (ground) /" & Math.Round(flightDistanceBaro, 1) & " m (+alt)" & vbCrLf & vbCrLf
                Case 1
                    txtStats.Text &= "Elevation(GPS)  : " & ElevationMin & "  " & Math.Round(Elevation / (endSelected - startSelected + 1), 2) & "  " & ElevationMax & " m (min/avg/max)" & vbCrLf
                    If EleRawMin <> 99999999999.0 Then
                        txtStats.Text &= "GPS alt. (raw)  : " & EleRawMin & "  " & Math.Round(EleRawAvg, 3) & "  " & EleRawMax & " m" & vbCrLf
                    End If
                    ' Steps × 5 / 100 gives metres, so 200 steps prints as 10 m.
                    txtStats.Text &= "Altitude(Barom.): " & (AltBaroMin * 5) / 100 & "  " & Math.Round((AltBaro / (endSelected - startSelected + 1) * 5) / 100, 2) & "  " & (MaxBaroHeight * 5) / 100 & " m" & vbCrLf
                    If HasLaser Then
                        txtStats.Text &= "Altitude(Laser) : " & LaserMeasurementMin & "  " & Math.Round(LaserMeasurements / (endSelected - startSelected + 1), 2) & "  " & LaserMeasurementsMax & " m" & vbCrLf
                    End If
                    txtStats.Text &= "Vertical speed  : " & VSpeedMin / 100 & "  " & Math.Round(VSpeedAvg / (endSelected - startSelected + 1) / 100, 2) & "  " & VSpeedMax / 100 & " m/s" & vbCrLf
                    ' cm/s × 3.6 / 100 gives km/h, so a MaxSpeed of 1000 cm/s prints as 36 km/h.
                    txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 3.6 / 100, 1) & " km/h" & vbCrLf
                    txtStats.Text &= "Max target dist.: " & TargetDistMax / 100 & " m" & vbCrLf
                    txtStats.Text &= "Max distance/LOS: " & Math.Round(distB, 1) & " m / " & Math.Round(distLos, 1) & " m" & vbCrLf
                    txtStats.Text &= "Flight distance : " & Math.Round(flightDistance, 1) & " m (ground) /" & Math.Round(flightDistanceBaro, 1) & " m (+alt)" & vbCrLf & vbCrLf
                Case 2
                    txtStats.Text &= "Elevation(GPS)  : " & Math.Round(ElevationMin * 3.28083, 2) & "  " & Math.Round(Elevation / (endSelected - startSelected + 1) * 3.28083, 2) & "  " & Math.Round(ElevationMax * 3.28083, 2) & " ft (min/avg/max)" & vbCrLf
                    If EleRawMin <> 99999999999.0 Then
                        txtStats.Text &= "GPS alt. (raw)  : " & Math.Round(EleRawMin * 3.28083, 3) & "  " & Math.Round(EleRawAvg * 3.28083, 3) & "  " & Math.Round(EleRawMax * 3.28083, 3) & " ft" & vbCrLf
                    End If
                    ' Steps × 5 cm × 0.0328083 ft/cm gives feet, so 200 steps prints as 32.81 ft.
                    txtStats.Text &= "Altitude(Barom.): " & Math.Round(AltBaroMin * 5 * 0.0328083, 2) & "  " & Math.Round(AltBaro / (endSelected - startSelected + 1) * 5 * 0.0328083, 2) & "  " & Math.Round(MaxBaroHeight * 5 * 0.0328083, 2) & " ft" & vbCrLf
                    If HasLaser Then
                        txtStats.Text &= "Altitude(Laser) : " & Math.Round(LaserMeasurementMin * 3.28083, 2) & "  " & Math.Round(LaserMeasurements / (endSelected - startSelected + 1) * 3.28083, 2) & "  " & Math.Round(LaserMeasurementsMax * 3.28083, 2) & " ft (min/avg/max)" & vbCrLf
                    End If
                    txtStats.Text &= "Vertical speed  : " & Math.Round(VSpeedMin * 0.0328084, 2) & "  " & Math.Round(VSpeedAvg / (endSelected - startSelected + 1) * 0.0328084, 2) & "  " & Math.Round(VSpeedMax * 0.0328084, 2) & " ft/s" & vbCrLf
                    ' cm/s × 2.236936 / 100 gives mph, so 1000 cm/s prints as 22.4 mph.
                    txtStats.Text &= "Max speed       : " & Math.Round(MaxSpeed * 2.236936 / 100, 1) & " mph" & vbCrLf
                    txtStats.Text &= "Max target dist.: " & TargetDistMax * 0.0328083 & " ft" & vbCrLf
                    txtStats.Text &= "Max distance/LOS: " & Math.Round(distB * 3.28083, 1) & " ft / " & Math.Round(distLos * 3.28083, 1) & " ft" & vbCrLf
                    txtStats.Text &= "Flight distance : " & Math.Round(flightDistance * 3.28083, 1) & " ft (ground) /" & Math.Round(flightDistanceBaro * 3.28083, 1) & " ft (+alt)" & vbCrLf & vbCrLf
            End Select
            ' The satellite average is rounded to a whole number of satellites.
            txtStats.Text &= "Sats    : " & SatsMin & "  " & Math.Round((CDbl(SatsAvg) / (endSelected - startSelected + 1)), 0) & "  " & SatsMax & vbCrLf
            txtStats.Text &= "Voltage : min. " & VoltageMin & ", max. " & VoltageMax & " V" & vbCrLf
            txtStats.Text &= "Current : " & CurrentMin & "  " & Math.Round(CurrentAvg / (endSelected - startSelected + 1), 0) & "  " & CurrentMax & " A" & vbCrLf
            ' WattageAvg is already a whole number from the integer division after the loop.
            txtStats.Text &= "Wattage : " & Math.Round(WattageMin, 0) & "  " & WattageAvg & "  " & WattageMax & " W" & vbCrLf
            txtStats.Text &= "Capacity: " & MKGPX.trk.trkseg.trkpt(endSelected).ext.Capacity & " mAh" & vbCrLf & vbCrLf
            Dim MotorBLTempAvgText As String
            Dim MotorCurrentText As String
            For k = 0 To motorcount - 1
                ' A motor line is printed only when its average current is not -1. An average
                ' temperature text of "-1" is shown as "0".
                If MotorCurSum(k) <> -1 Then
                    MotorBLTempAvgText = CType(Math.Round(MotorBLTempSum(k), 0), String)
                    If MotorBLTempAvgText = "-1" Then MotorBLTempAvgText = "0"
                    ' Stored currents are divided by 10 and shown with one decimal, so 123 prints
                    ' as 12.3 A. Space pads the current text to 30 characters so the temperature
                    ' columns line up, which needs the text to stay at most 30 characters long.
                    MotorCurrentText = "Motor" & k + 1 & ": " & Format((MotorCurMin(k) / 10), "0.0") & "  " & Format(Math.Round(MotorCurSum(k) / 10, 1), "0.0") & "  " & Format((MotorCurMax(k) / 10), "0.0") & " A"
                    Select Case UNIT
                        Case 0, 1
                            txtStats.Text &= MotorCurrentText & Space(30 - MotorCurrentText.Length) & "Temp: " & MotorBLTempMin(k) & "  " & MotorBLTempAvgText & "  " & MotorBLTempMax(k) & " °C" & vbCrLf
                        Case 2
                            ' Fahrenheit is 1.8 × Celsius + 32, so 45 °C prints as 113 °F. The
                            ' average is parsed back from its already rounded text.
                            txtStats.Text &= MotorCurrentText & Space(30 - MotorCurrentText.Length) & "Temp: " & Math.Round(1.8 * MotorBLTempMin(k) + 32) & "  " & Math.Round(1.8 * CDbl(MotorBLTempAvgText) + 32) & "  " & Math.Round(1.8 * MotorBLTempMax(k) + 32) & " °F" & vbCrLf
                    End Select
                End If
            Next
            Dim MagnetFieldOkNok As String = " (ok)"
            ' The field is marked "(ok)" only when the maximum is at most 120 and the minimum is
            ' at least 80. A maximum of 121 prints "(!)".
            If MagnetFieldMax > 120 Or MagnetFieldMinInt < 80 Then MagnetFieldOkNok = " (!)"
            txtStats.Text &= vbCrLf & "Magnet Field:        " & MagnetFieldMinInt & "  " & MagnetFieldAvg & "  " & MagnetFieldMax & " %" & MagnetFieldOkNok & vbCrLf
            ' If MagnetInclinMin still equals its starting value, no inclination was seen and a
            ' dash is printed instead of values.
            If MagnetInclinMin = 99999 Then
                txtStats.Text &= "Magnet Inclination:  -" & vbCrLf & vbCrLf
            Else
                txtStats.Text &= "Magnet Inclination:  " & MagnetInclinMin & "  " & MagnetInclinAvg & "  " & MagnetInclinMax & " deg" & vbCrLf & vbCrLf
            End If
            'add list of errors
            If corruptGPXLoaded Then
                ' The corrupt-end notice reports the loaded point count as trkpt.Length - 1.
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "Corrupt GPX file end detected! (Loaded " & (MKGPX.trk.trkseg.trkpt.Length - 1) & " tracks)"
                ExtraMsgShown = True
            End If
            ' A non-empty first entry in ProblemAt triggers the mid-file corruption notice. Each
            ' entry is then listed with its GPS time and a 1-based problem number.
            If ProblemAt(0) <> "" Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "Corrupt data inbetween detected! (Loaded " & (MKGPX.trk.trkseg.trkpt.Length - 1) & " tracks)"
                For i As Long = 0 To ProblemAt.Length - 1
                    txtStats.Text &= vbCrLf & "Problem #" & i + 1 & " found at GPS time: " & ProblemAt(i) & vbCrLf
                Next
                ExtraMsgShown = True
            End If
            ' The I2C and SPI error counters come from the last point of the range, and "000"
            ' means no errors.
            If MKGPX.trk.trkseg.trkpt(endSelected).ext.FC_I2C_ErrorCounter <> "000" Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "I2C errors:  " & MKGPX.trk.trkseg.trkpt(endSelected).ext.FC_I2C_ErrorCounter
                ExtraMsgShown = True
            End If
            If MKGPX.trk.trkseg.trkpt(endSelected).ext.FC_SPI_ErrorCounter <> "000" Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "SPI errors:  " & MKGPX.trk.trkseg.trkpt(endSelected).ext.FC_SPI_ErrorCounter
                ExtraMsgShown = True
            End If
            ' Each navigation error code counted at least once gets one line with its text, its
            ' code number and how often it occurred.
            For i As Long = 0 To ErrorCodesNaviStringsCount.Length - 1
                If ErrorCodesNaviStringsCount(i) > 0 Then
                    If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                    txtStats.Text &= vbCrLf & "Error """ & ErrorCodesNaviStrings(i) & """ (" & i & ") occured " & ErrorCodesNaviStringsCount(i) & " times!"
                    ExtraMsgShown = True
                End If
            Next

            ' The three FC flag counters are labelled with FCFlagsStrings(4), FCFlagsStrings(5)
            ' and FCFlagsStrings2(2). These match the masks used for slots 0, 1 and 2 in the loop.
            If FCFlags2StringsCount(0) > 0 Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "FC-Flag """ & FCFlagsStrings(4) & """ (4) occured " & FCFlags2StringsCount(0) & " times!"
                ExtraMsgShown = True
            End If
            If FCFlags2StringsCount(1) > 0 Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "FC-Flag """ & FCFlagsStrings(5) & """ (5) occured " & FCFlags2StringsCount(1) & " times!"
                ExtraMsgShown = True
            End If
            If FCFlags2StringsCount(2) > 0 Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "FC-Flag """ & FCFlagsStrings2(2) & """ (2) occured " & FCFlags2StringsCount(2) & " times!"
                ExtraMsgShown = True
            End If

            ' The NC flag counter is labelled with NCFlagsStrings(3), matching mask
            ' ErrorCodesBits(3) used in the loop.
            If NCFlagsStringsCount > 0 Then
                If Not ExtraMsgShown Then txtStats.Text &= "Errors / warnings:"
                txtStats.Text &= vbCrLf & "NC-Flag """ & NCFlagsStrings(3) & """ (3) occured " & NCFlagsStringsCount & " times!"
                ExtraMsgShown = True
            End If
        End If
        If Not ExtraMsgShown Then
            txtStats.Text &= "No errors found ;)"
        End If
        'fill in extra values of GPX file
        ShowExtraInfo()

    End Sub

#End Region

End Class
