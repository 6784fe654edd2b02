' Renders one 640×480 on-screen-display frame for a chosen point of the GPX log held by Main and
' shows it in pbOSD. UpdateOSD reads the point at settime and, when asked, the next sync point
' from VirtualOSD, blending the two by tick/10. It then draws text, a heading tape, altitude and
' speed tapes, a vario arrow, a roll-rotated pitch ladder, distance figures and a row of status
' icons. The private text helpers draw through the shared fields g and horizonGraphics, which
' exist only while UpdateOSD runs. At the end every black pixel is made transparent, so black
' fills act as erasers.
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Globalization

Public Class OSD

    ''' <summary>
    ''' Graphics of the frame bitmap. It is created and disposed inside UpdateOSD, and DrawString,
    ''' DrawGPSMode and DrawStringErr draw through it, so those helpers only work during that call.
    ''' </summary>
    Dim g As Graphics
    ''' <summary>
    ''' Graphics of the temporary pitch-ladder bitmap, used by DrawLadder and DrawLadderLabel while
    ''' UpdateOSD builds the horizon.
    ''' </summary>
    Dim horizonGraphics As Graphics
    ''' <summary>
    ''' Index of the following track point. It is read from VirtualOSD only when drawbetweens is
    ''' True; each later blend re-checks drawbetweens, so a value left from an earlier call is not
    ''' used.
    ''' </summary>
    Dim nextSynctime As Integer
    Dim OSDFont As Font
    ''' <summary>
    ''' Invariant culture keeps the ".f" tenths-of-second suffix written with a period.
    ''' </summary>
    Dim ci As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' settime indexes trkpt. With drawbetweens, each blended value is a + (b - a) / (10 / tick):
    ''' altimeter 100 and 120 with tick 3 gives 100 + 20 / 3.33 = 106. With tick 0, VB "/" yields
    ''' Infinity, so the settime value is used unchanged.
    ''' </summary>
    Public Sub UpdateOSD(ByVal settime As Integer, Optional ByVal drawbetweens As Boolean = False, Optional ByVal tick As Integer = 0)

        Dim position As Integer

        ' Nothing is drawn when the log is unusable or the window is fully transparent.
        If Main.BadGPXFile Or Main.MKGPX.trk.trkseg.trkpt Is Nothing Or Me.Opacity = 0 Then Exit Sub

        ' Far alignment makes x the right edge of the text for values anchored on the right.
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Far

        Dim osdImage As New Bitmap(640, 480)

        g = Graphics.FromImage(osdImage)

        g.InterpolationMode = Drawing2D.InterpolationMode.High
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        g.DrawImage(My.Resources.SAT, 10, 5)


        ' Flags are stored as text with a "0x" prefix; swapping it for "&H" lets CInt read it as a
        ' VB hex literal. (flags And mask) = mask holds only when every bit of the mask is set.
        ' With NCFlag bit 7 set, the satellite/time line is drawn normally, otherwise in red.
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(7)) = Main.ErrorCodesBits(7) Then
            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).sat & "  " & Main.MKGPX.trk.trkseg.trkpt(settime).time.ToLongTimeString & _
                       Main.MKGPX.trk.trkseg.trkpt(settime).time.ToString(".f", ci), 31, 3, , False)
        Else
            DrawStringErr(Main.MKGPX.trk.trkseg.trkpt(settime).sat & "  " & Main.MKGPX.trk.trkseg.trkpt(settime).time.ToLongTimeString & _
                       Main.MKGPX.trk.trkseg.trkpt(settime).time.ToString(".f", ci), 31, 3)
        End If

        g.DrawImage(My.Resources.BAT, 10, 29)
        DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Capacity & " mAh", 31, 27)

        ' UNIT 0 shows recorded units, 1 metres and km/h, and 2 feet and mph; the same choice
        ' repeats for the tapes below.
        Select Case Main.UNIT
            Case 0  'RAW
                'ele
                If Main.UseRAWGPSaltitudeForOSDToolStripMenuItem.Checked Then
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ext.ele_raw, 1) & " m", 480, 27)
                Else
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ele, 1) & " m", 480, 27)
                End If

                'Alt
                DrawString("Alt: " & Math.Round(CDbl(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)), 1) & " (1=5cm)", 480, 50)

                'Spd
                DrawString("Spd: " & Main.MKGPX.trk.trkseg.trkpt(settime).ext.GroundSpeed & " cm/s", 480, 73)
            ' Altimeter counts × 5 / 100 give metres (200 → 10 m). GroundSpeed in cm/s / 100 × 3.6
            ' gives km/h (1000 → 36 km/h).
            Case 1 'km/h
                'ele
                If Main.UseRAWGPSaltitudeForOSDToolStripMenuItem.Checked Then
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ext.ele_raw, 1) & " m", 480, 27)
                Else
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ele, 1) & " m", 480, 27)
                End If

                'Alt
                DrawString("Alt: " & Math.Round(CDbl(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)) * 5 / 100, 1) & " m", 480, 50)

                'Spd
                DrawString("Spd: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ext.GroundSpeed * 3.6 / 100, 1) & " km/h", 480, 73)
            ' Metres × 3.28083 give feet. Altimeter counts × 5 × 0.0328083 is 5 cm per count in
            ' feet, and cm/s / 100 × 2.236936 gives mph (1000 cm/s → 22.4 mph).
            Case 2 'MPH
                'ele
                If Main.UseRAWGPSaltitudeForOSDToolStripMenuItem.Checked Then
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ext.ele_raw * 3.28083, 1) & " ft", 480, 27)
                Else
                    DrawString("Ele: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ele * 3.28083, 1) & " ft", 480, 27)
                End If

                'Alt
                DrawString("Alt: " & Math.Round(CDbl(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)) * 5 * 0.0328083, 1) & " ft", 480, 50)

                'Spd
                DrawString("Spd: " & Math.Round(Main.MKGPX.trk.trkseg.trkpt(settime).ext.GroundSpeed * 2.236936 / 100, 1) & " mph", 480, 73)
        End Select

        ' Power is the unrounded product of Current and Voltage.
        DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Current * Main.MKGPX.trk.trkseg.trkpt(settime).ext.Voltage & " W", 31, 75)


        ' FCFlags2(0) bits 6 and 7 add the up and down arrow images at the right edge.
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(6)) = Main.ErrorCodesBits(6) Then
            g.DrawImage(My.Resources.vUP, 618, 207)
        End If
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(7)) = Main.ErrorCodesBits(7) Then
            g.DrawImage(My.Resources.vDOWN, 618, 254)
        End If

        Dim cRect As Rectangle

        ''<---Compass--->
        Dim compass As Integer

        Dim compasspen As New Pen(Color.White, 2)

        Dim numberstring As String
        Dim tapeX As Integer

        Dim tapeShift As Integer
        Dim compassIndex As Integer

        ' Heading comes from index 3 when Compass has more than two entries, otherwise from index
        ' 0. The same index feeds the blend and the Dir text.
        If Main.MKGPX.trk.trkseg.trkpt(settime).ext.Compass.Length > 2 Then
            compassIndex = 3
        End If

        Dim nextdir As Integer
        Dim interdir As Integer
        Dim d1 As Integer
        Dim d2 As Integer


        If drawbetweens Then
            nextSynctime = VirtualOSD.NextInterpSyncTime
            If nextSynctime <= (Main.MKGPX.trk.trkseg.trkpt.Length - 1) And nextSynctime > 0 Then

                interdir = CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Compass(compassIndex))
                nextdir = CInt(Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.Compass(compassIndex))
                ' Across north, both headings are shifted so the one near 360 becomes 0, blended,
                ' then shifted back. For 350 → 10 with tick 2: d1 = 10, nextdir = 20, compass = 0
                ' + 20 / 5 - 10 = -6, wrapped to 354.
                If interdir > 190 And nextdir < 150 Then
                    d1 = 360 - interdir
                    interdir = 0
                    nextdir = nextdir + d1
                    compass = CInt(interdir + (nextdir - interdir) / (10 / tick) - d1)
                ElseIf interdir < 150 And nextdir > 190 Then
                    ' Mirror case. For 10 → 350 with tick 2: d2 = 10, interdir = 20, nextdir = 0,
                    ' compass = 20 - 4 - 10 = 6.
                    d2 = 360 - nextdir
                    nextdir = 0
                    interdir = interdir + d2

                    compass = CInt(interdir + (nextdir - interdir) / (10 / tick) - d2)
                Else
                    ' Pairs not straddling the 150–190 thresholds are blended linearly.
                    compass = CInt(interdir + (nextdir - interdir) / (10 / tick))
                End If

                ' Brings the result into 0..359. The extra step for values at or below -370 lets
                ' the last line finish the wrap.
                If compass >= 360 Then compass -= 360
                If compass <= -370 Then compass += 360
                If compass < 0 Then compass += 360

            Else
                ' With no valid next point, the settime heading is used unblended.
                compass = CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Compass(compassIndex))
            End If
        Else
            compass = CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Compass(compassIndex))
        End If

        ' The text shows the recorded heading of the settime point, not the blended one.
        DrawString("Dir: " & Main.MKGPX.trk.trkseg.trkpt(settime).ext.Compass(compassIndex) & "°", 480, 3)

        'Reset variables
        tapeShift = CInt(compass.ToString.Substring(compass.ToString.Length - 1) * 8)
        ' tapeShift is the heading's last digit × 8 px. At 8 px per degree, the tape slides within
        ' one 10° cell; heading 123 gives 24.
        tapeX = 100
        numberstring = ""


        ' Ticks are 20 px (2.5°) apart and drawn only between x 180 and 460. Positions where tapeX
        ' is a multiple of 80 (10°) get a long tick and a label; the rest get a short one.
        Do Until tapeX > 540
            If tapeX - tapeShift > 180 And tapeX - tapeShift < 460 Then
                If tapeX Mod 80 = 0 Then
                    g.DrawLine(compasspen, tapeX - tapeShift, 0, tapeX - tapeShift, 12)
                    ' Label of the tick at x = tapeX - tapeShift. For heading 123 the tick at x =
                    ' 296 reads 123 - 3 - 360 = -240, wrapped to 120; the pointer at x = 320 is 24
                    ' px (3 degrees) further.
                    numberstring = CStr(compass - tapeShift / 8 - (400 - tapeX / 8))
                    ' Normalises the label into 0..359 in the same way as the heading.
                    If CDbl(numberstring) >= 360 Then numberstring = CDbl(numberstring) - 360
                    If CDbl(numberstring) <= -370 Then numberstring = CDbl(numberstring) + 360
                    If CDbl(numberstring) < 0 Then numberstring = CDbl(numberstring) + 360
                    ' The numeric text is compared to whole numbers, so exact cardinal headings
                    ' are replaced by a letter.
                    Select Case numberstring
                        Case 0
                            numberstring = "N"
                        Case 90
                            numberstring = "E"
                        Case 180
                            numberstring = "S"
                        Case 270
                            numberstring = "W"
                    End Select

                    ' Centres multi-digit labels using (Length × 14) \ 2, which is 7 px per
                    ' character: "120" moves 21 px left. Single letters move 10 px.
                    If numberstring.Length > 1 Then
                        DrawString(numberstring, tapeX - tapeShift - numberstring.Length * 14 \ 2, 14)
                    Else
                        DrawString(numberstring, tapeX - tapeShift - 10, 14)
                    End If
                Else
                    g.DrawLine(compasspen, tapeX - tapeShift, 0, tapeX - tapeShift, 6)
                End If
            End If
            tapeX += 20
        Loop

        ' The chevron at x 320, the frame's centre, marks the current heading on the tape.
        g.DrawLine(compasspen, 312, 10, 320, 2)
        g.DrawLine(compasspen, 320, 2, 328, 10)

        Dim altimeter As Double
        Dim vario As Double

        Dim intervario As Single
        Dim nextvario As Single

        Dim interalt As String
        Dim nextalt As String

        Dim varioScale As Double

        'Set the correct altimeter destination according the PPM to Pixels
        If drawbetweens And nextSynctime <= (Main.MKGPX.trk.trkseg.trkpt.Length - 1) And nextSynctime > 0 Then


            ' Altimeter and vertical speed are blended with the same tick/10 rule as the heading.
            interalt = Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)
            nextalt = Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.Altimeter(0)
            altimeter = CDbl(interalt) + (CDbl(nextalt) - CDbl(interalt)) / (10 / tick)

            intervario = Main.MKGPX.trk.trkseg.trkpt(settime).ext.VerticalSpeed
            nextvario = Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.VerticalSpeed
            vario = intervario + (nextvario - intervario) / (10 / tick)

        Else
            altimeter = Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)
            vario = Main.MKGPX.trk.trkseg.trkpt(settime).ext.VerticalSpeed
        End If

        ' Screen y grows downward, so negating makes a climb move the arrow up.
        vario = -vario

        'Set Alt and Vario granularity
        Select Case Main.UNIT
            ' varioScale is pixels per display unit. Unit 1 divides by 100 and unit 2 converts to
            ' feet before scaling.
            Case 0
                varioScale = 0.0662
            Case 1
                vario = vario / 100
                varioScale = 6.62
            Case 2
                vario = vario * 0.0328084
                varioScale = 2.01
        End Select

        Select Case Main.UNIT
            ' The tape uses metres or feet; UNIT 0 keeps raw altimeter counts.
            Case 1
                altimeter = Math.Round(altimeter * 5 / 100, 1)
            Case 2
                altimeter = Math.Round(altimeter * 5 * 0.0328083, 1)
        End Select

        ' Tape spine from y 100 down to 440 + altitude × 4.4. At 4.4 px per unit, 44 px equal 10
        ' units.
        g.DrawLine(compasspen, 562, 100, 562, CInt(440 + altimeter * 4.4))

        Dim pattern As New Pen(Color.White, 2)

        ' GDI+ scales dash lengths by the 2 px pen width, so {1,21} repeats every 44 px (10 units)
        ' and {1,10} every 22 px (5 units). The lines start at an altitude-dependent y, so the
        ' marks scroll with altitude.
        pattern.DashPattern = New Single() {1, 21, 1, 21}
        For i As Integer = 563 To 569
            g.DrawLine(pattern, i, CInt(438 + altimeter * 4.4), i, 100)
        Next

        pattern.DashPattern = New Single() {1, 10, 1, 10}
        For i As Integer = 563 To 566
            g.DrawLine(pattern, i, CInt(438 + altimeter * 4.4), i, 100)
        Next

        ' Value v is labelled at y = 240 + altitude × 4.4 - 4.4v, which puts the current altitude
        ' near y 240, beside the readout. For altitude 12.5 the origin is 295: label 0 at 295, 10
        ' at 251, 20 at 207. The y1 - 14 offset centres the text.
        Dim maxalt As Integer = CInt(240 + altimeter * 4.4)
        Dim minalt As Integer = 110

        For y1 As Integer = minalt To maxalt
            ' VB Mod keeps the sign of the dividend, so the test still matches exact multiples of
            ' 44 when y1 is below the origin.
            If Math.Round(CInt(240 + altimeter * 4.4) - y1, 0) Mod 44 = 0 Then
                DrawString(CInt(240 + altimeter * 4.4 - y1) / 4.4, 568, y1 - 14)
            End If
        Next

        ' The second pass runs from 210 downward and adds the labels under the origin. For 12.5
        ' these are -10 at 339 and -20 at 383. A negative altitude stretches the lower bound by
        ' its magnitude.
        If altimeter < 0 Then
            Dim maxalt1 As Integer = CInt(360 + (-altimeter) * 4.4)
            Dim minalt1 As Integer = 210
            For y1 As Integer = minalt1 To maxalt1
                If Math.Round(CInt(240 + altimeter * 4.4) - y1, 0) Mod 44 = 0 Then
                    DrawString(CInt(240 + altimeter * 4.4 - y1) / 4.4, 568, y1 - 14)
                End If
            Next
        Else
            Dim maxalt2 As Integer = CInt(360 + altimeter * 4.4)
            Dim minalt2 As Integer = 210
            For y1 As Integer = minalt2 To maxalt2
                If Math.Round(CInt(240 + altimeter * 4.4) - y1, 0) Mod 44 = 0 Then
                    DrawString(CInt(240 + altimeter * 4.4 - y1) / 4.4, 568, y1 - 14)
                End If
            Next
        End If

        ' The black fill covers the tape behind the readout; once black is made transparent at the
        ' end, that area is cleared.
        g.DrawRectangle(compasspen, 571, 226, 68, 24)

        cRect = New Rectangle(572, 227, 66, 22)
        g.FillRectangle(Brushes.Black, cRect)

        ' Negative values get one fewer digit, so the minus sign keeps the text about the same
        ' width.
        If altimeter >= 0 Then
            DrawString(Format(altimeter, "0000.0"), 572, 225)
        Else
            DrawString(Format(altimeter, "000.0"), 572, 225)
        End If


        ' Pointer into the readout box, then the vario stalk running from y 239 toward the arrow.
        g.DrawLine(compasspen, 564, 239, 570, 231)
        g.DrawLine(compasspen, 564, 239, 570, 245)
        g.DrawLine(compasspen, 553, 239, 562, 239)
        g.DrawLine(compasspen, 553, 239, 553, CInt(239 + vario * varioScale * 0.96))

        ' vsp4 repeats vsp1, closing the triangle whose tip points at the tape.
        Dim vsp1 As Point = New Point(552, CInt(239 + vario * varioScale) - 7)
        Dim vsp2 As Point = New Point(563, CInt(239 + vario * varioScale))
        Dim vsp3 As Point = New Point(552, CInt(239 + vario * varioScale) + 7)
        Dim vsp4 As Point = New Point(552, CInt(239 + vario * varioScale) - 7)

        Dim vsp As Point() = {vsp1, vsp2, vsp3, vsp4}

        g.FillPolygon(Brushes.White, vsp)

        ' The label is right-aligned at x 550 and negated back, so a climb reads positive. UNIT 1
        ' with VerticalSpeed 150 gives vario -1.5, an arrow about 10 px up, and the label "1.5".
        DrawString(Format(Math.Round(-vario, 1), "0.0"), 550, CInt(239 + vario * varioScale) - 13, sf)


        '' < ------ Speed Scale --->
        Dim speed As Double

        Dim interspd As Integer
        Dim nextspd As Integer

        ' Ground speed is blended like altitude.
        If drawbetweens And nextSynctime <= (Main.MKGPX.trk.trkseg.trkpt.Length - 1) And nextSynctime > 0 Then

            interspd = Main.MKGPX.trk.trkseg.trkpt(settime).ext.GroundSpeed
            nextspd = Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.GroundSpeed

            speed = interspd + (nextspd - interspd) / (10 / tick)

        Else
            speed = Main.MKGPX.trk.trkseg.trkpt(settime).ext.GroundSpeed
        End If


        ' UNIT 0 leaves speed in cm/s on the tape.
        Select Case Main.UNIT
            Case 1
                speed = Math.Round((speed * 3.6) / 100, 1) 'cmg_kmph
            Case 2
                speed = Math.Round(speed * 2.236936 / 100, 1) ' "speed MPH"
        End Select

        ' The speed tape mirrors the altitude tape on the left side, with 0 at y 240 + speed ×
        ' 4.4.
        g.DrawLine(compasspen, 74, 100, 74, CInt(240 + speed * 4.4))
        pattern.Dispose()
        pattern = New Pen(Color.White, 2)
        pattern.DashPattern = New Single() {1, 21, 1, 21}
        For i As Integer = 69 To 73
            g.DrawLine(pattern, i, CInt(240 + speed * 4.4), i, 100)
        Next

        pattern.DashPattern = New Single() {1, 10, 1, 10}
        For i As Integer = 71 To 73
            g.DrawLine(pattern, i, CInt(240 + speed * 4.4), i, 100)
        Next
        pattern.Dispose()

        Dim maxspd As Integer = CInt(240 + speed * 4.4)
        Dim minspd As Integer = 115

        ' A single pass from 115 down to the origin, so only labels of 0 and above appear,
        ' right-aligned to x 70.
        For y1 As Integer = minspd To maxspd
            If Math.Round(CInt(240 + speed * 4.4) - y1, 0) Mod 44 = 0 Then
                DrawString(CInt(240 + speed * 4.4 - y1) / 4.4, 70, y1 - 14, sf)
            End If
        Next

        ' Speed readout box, cleared under its black fill like the altitude box.
        g.DrawRectangle(compasspen, 5, 226, 60, 24)

        cRect = New Rectangle(5, 227, 59, 22)
        g.FillRectangle(Brushes.Black, cRect)
        cRect = Nothing

        DrawString(Format(speed, "000.0"), 7, 225)
        g.DrawLine(compasspen, 72, 239, 66, 231)
        g.DrawLine(compasspen, 72, 239, 66, 245)
        '' Speed Scale < -------

        ''Roll and Pitch
        g.DrawEllipse(compasspen, 220, 140, 200, 200)
        ' The W-shaped aircraft symbol is centred on 320,240, the centre of the circle.
        g.DrawLine(compasspen, 262, 240, 288, 240)
        g.DrawLine(compasspen, 288, 240, 304, 256)
        g.DrawLine(compasspen, 304, 256, 320, 240)
        g.DrawLine(compasspen, 320, 240, 336, 256)
        g.DrawLine(compasspen, 336, 256, 352, 240)
        g.DrawLine(compasspen, 352, 240, 376, 240)

        Dim roll As Double
        Dim interroll As Double
        Dim nextroll As Double

        Dim pitch As Double
        Dim interpitch As Double
        Dim nextpitch As Double

        Dim pitchadj As Integer

        If drawbetweens And nextSynctime <= (Main.MKGPX.trk.trkseg.trkpt.Length - 1) And nextSynctime > 0 Then

            interroll = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).ext.RollAngle)
            nextroll = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.RollAngle)
            roll = interroll + (nextroll - interroll) / (10 / tick)

            interpitch = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NickAngle)
            nextpitch = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(nextSynctime).ext.NickAngle)
            pitch = interpitch + (nextpitch - interpitch) / (10 / tick)

        Else
            roll = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).ext.RollAngle)
            pitch = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NickAngle)
        End If

        ' 8 px per degree of pitch, so rungs 10° apart sit 80 px apart.
        pitchadj = CInt(pitch * 8)

        Dim ladderoffset As Integer = 0

        ' The ladder bitmap is 360×400 with its centre at y 200. Drawn at 140,40, that centre
        ' lands on 320,240.
        Dim horizon As New Bitmap(360, 400)
        horizonGraphics = Graphics.FromImage(horizon)

        horizonGraphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        horizonGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Rungs run from -180° to 180° in 10° steps, and rungs outside y 10..390 are skipped. For
        ' pitch 5, pitchadj is 40: the 0° rung is at 160, +10° at 80 and -10° at 240.
        For i As Integer = -18 To 18
            ladderoffset = 200 - (i * 80) - pitchadj
            If ladderoffset > 10 And ladderoffset < 390 Then
                DrawLadder(i * 10, ladderoffset)
            End If
        Next

        ' Rotating about the bitmap centre by the roll angle (degrees, clockwise on screen because
        ' y points down) banks the whole ladder around the aircraft symbol.
        Dim rotated As Image = RotateImage(horizon, CSng(roll))
        g.DrawImage(rotated, 140, 40, 360, 400)
        rotated.Dispose()
        horizon.Dispose()
        horizonGraphics.Dispose()

        ''Top
        cRect = New Rectangle(500, 366, 140, 114)
        ' After transparency, this fill erases ladder and tape drawing from the lower-right corner
        ' used for distance and position text.
        g.FillRectangle(Brushes.Black, cRect)

        ''Bottom
        cRect = New Rectangle(30, 430, 60, 54)
        ' Erases the lower-left area in the same way.
        g.FillRectangle(Brushes.Black, cRect)

        ''Distance & Altitude
        Dim dy As Double = 111.32387156969608 * (Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(CInt(Main.firstGoodGPS)).lat) - Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).lat))
        ' The fixed factor turns degree differences into kilometres, since the result × 1000 is
        ' shown in metres. Longitude is shrunk by the cosine of the mean latitude (× 0.01745
        ' converts to radians). Distance is measured from the firstGoodGPS point to the current
        ' point.
        Dim meanLat As Double = (Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(CInt(Main.firstGoodGPS)).lat) + Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).lat)) / 2 * 0.01745
        Dim dx As Double = 111.32387156969608 * Cos(meanLat) * (Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(CInt(Main.firstGoodGPS)).lon) - Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).lon))
        Dim dist As Double = Sqrt(dx * dx + dy * dy) * 1000
        Dim lineOfSight As Double

        ' Line of sight is the hypotenuse of ground distance and height. Height is either GPS
        ' elevation or altimeter counts × 5 / 100 m. For 300 m and 40 m: √91600 = 302.7.
        If Main.UseGPSElevationForLOSToolStripMenuItem.Checked Then
            lineOfSight = (Math.Pow(dist, 2) + Math.Pow(Main.MKGPX.trk.trkseg.trkpt(settime).ele, 2)) ^ 0.5
        Else
            lineOfSight = (Math.Pow(dist, 2) + ((Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Altimeter(0)) * 5 / 100) ^ 2)) ^ 0.5
        End If

        ' UNIT 0 and 1 both show metres; UNIT 2 converts both figures to feet.
        Select Case Main.UNIT
            Case 0, 1
                DrawString(Math.Round(dist, 1) & "/" & Math.Round(lineOfSight, 1) & " m", 637, 366, sf)
            Case 2
                DrawString(Math.Round(dist * 3.28083, 1) & "/" & Math.Round(lineOfSight * 3.28083, 1) & " ft", 637, 366, sf)
        End Select

        ' NCFlag bit 5 draws latitude and longitude in green.
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(5)) = Main.ErrorCodesBits(5) Then

            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).lat, 637, 386, sf, True)
            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).lon, 637, 406, sf, True)
        Else
            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).lat, 637, 386, sf)
            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).lon, 637, 406, sf)
        End If

        ' "000" means no error; any other code with a text is read as an index into the error text
        ' table.
        If Main.MKGPX.trk.trkseg.trkpt(settime).ext.ErrorCode <> "000" AndAlso CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.ErrorCode) < Main.ErrorCodesNaviStrings.Length Then
            DrawStringErr(Main.ErrorCodesNaviStrings(CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.ErrorCode)), 10, 380)
        End If

        ' NCFlag bit 3 shows the NCFlagsStrings(3) text in red.
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(3)) = Main.ErrorCodesBits(3) Then

            DrawStringErr(Main.NCFlagsStrings(3), 10, 404)
        End If

        ' The icons sit in a row from y 432 to the bottom edge. FLY is 60 wide at x 1, and the
        ' rest are 64 wide from x 61 to 573, so the row tiles the width.
        position = 432

        ' Each icon shows its ENG_ image when its flag bit is set and the plain image otherwise.
        ' Bits come from FCFlags2(0), FCFlags2(1) or NCFlag.
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then
            g.DrawImage(My.Resources.ENG_FLY, 1, position, 60, 48)
        Else
            g.DrawImage(My.Resources.FLY, 1, position, 60, 48)
        End If

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then

            g.DrawImage(My.Resources.ENG_CAREFREE, 189, position, 64, 48)
        Else
            g.DrawImage(My.Resources.CAREFREE, 189, position, 64, 48)
        End If

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then

            g.DrawImage(My.Resources.ENG_ALTHOLD, 253, position, 64, 48)
        Else
            g.DrawImage(My.Resources.ALTHOLD, 253, position, 64, 48)
        End If

        'Volt
        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(5)) = Main.ErrorCodesBits(5) Then

            g.DrawImage(My.Resources.ENG_LOWBATT, 445, position, 64, 48)
            ' The same FCFlags2(0) bit 5 also turns the voltage and current text red.
            DrawStringErr(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Voltage & " V / " & Main.MKGPX.trk.trkseg.trkpt(settime).ext.Current & " A", 31, 50)
        Else
            g.DrawImage(My.Resources.LOWBATT, 445, position, 64, 48)
            DrawString(Main.MKGPX.trk.trkseg.trkpt(settime).ext.Voltage & " V / " & Main.MKGPX.trk.trkseg.trkpt(settime).ext.Current & " A", 31, 50)
        End If

        g.DrawImage(My.Resources.WATT, 10, 64)

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then

            g.DrawImage(My.Resources.ENG_FAILSAVE, 509, position, 64, 48)
        Else
            g.DrawImage(My.Resources.FAILSAVE, 509, position, 64, 48)
        End If


        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(4)) = Main.ErrorCodesBits(4) Then

            g.DrawImage(My.Resources.ENG_EMGLAND, 573, position, 64, 48)
        Else
            g.DrawImage(My.Resources.EMGLAND, 573, position, 64, 48)
        End If


        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then

            g.DrawImage(My.Resources.ENG_FREEFLY, 61, position, 64, 48)
        Else
            g.DrawImage(My.Resources.FREEFLY, 61, position, 64, 48)
        End If

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(6)) = Main.ErrorCodesBits(6) Then

            g.DrawImage(My.Resources.ENG_MANCTRL, 125, position, 64, 48)
        Else
            g.DrawImage(My.Resources.MANCTRL, 125, position, 64, 48)
        End If

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then

            g.DrawImage(My.Resources.ENG_RETHOME, 381, position, 64, 48)
        Else
            g.DrawImage(My.Resources.RETHOME, 381, position, 64, 48)
        End If

        If (CInt(Main.MKGPX.trk.trkseg.trkpt(settime).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then

            g.DrawImage(My.Resources.ENG_POSHOLD, 317, position, 64, 48)
        Else
            g.DrawImage(My.Resources.POSHOLD, 317, position, 64, 48)
        End If

        Dim gpsmode As String = "---"
        Dim gpsModeRed As Boolean = False

        ' GPSSticks(3) holds the mode character with its quotes, such as "'H'". Unmatched values
        ' leave "---", and only "'?'" is drawn in red.
        Select Case Main.MKGPX.trk.trkseg.trkpt(settime).ext.GPSSticks(3)
            Case "'-'" : gpsmode = "NO GPS FIX"
            Case "'/'" : gpsmode = "GPS OFF"
            Case "'?'" : gpsmode = "COMING HOME, UNKNOWN POS!" : gpsModeRed = True
            Case "'H'" : gpsmode = "COMING HOME"
            Case "'W'" : gpsmode = "FLYING WAYPOINTS"
            Case "'D'" : gpsmode = "DYN. POSITION HOLD"
            Case "'P'" : gpsmode = "POSITION HOLD"
            Case "'m'" : gpsmode = "MANUAL CONTROL"
        End Select

        DrawGPSMode(gpsmode, 317, 40, gpsModeRed)

        ' Black becomes transparent, so the frame overlays whatever lies behind pbOSD and every
        ' black fill above turns into a cleared area.
        osdImage.MakeTransparent(Color.Black)
        ' Clone gives the picture box its own bitmap, since osdImage is disposed below; the
        ' previous frame is disposed once it is replaced.
        Dim previous As Image = pbOSD.Image
        pbOSD.Image = osdImage.Clone
        If previous IsNot Nothing Then previous.Dispose()
        osdImage.Dispose()

        ' Once g is disposed, the helpers that draw through it cannot be used until the next call.
        g.Dispose()
        sf.Dispose()
        compasspen.Dispose()

    End Sub

    ''' <summary>
    ''' Outlines the text by drawing it four times offset diagonally by 1 px in the dark brush, then
    ''' once in the light brush at x,y. With fmt left Nothing, x,y is the top-left corner. green
    ''' switches to the green palette.
    ''' </summary>
    Private Sub DrawString(ByVal txt As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal fmt As StringFormat = Nothing, Optional ByVal green As Boolean = False)

        Dim darkb As Brush
        Dim lightb As Brush

        If green = False Then
            darkb = Brushes.DimGray
            lightb = Brushes.White
        Else
            darkb = Brushes.DarkGreen
            lightb = Brushes.PaleGreen
        End If

        g.DrawString(txt, New Font("Tahoma", 16), darkb, x - 1, y - 1, fmt)
        g.DrawString(txt, New Font("Tahoma", 16), darkb, x + 1, y + 1, fmt)
        g.DrawString(txt, New Font("Tahoma", 16), darkb, x - 1, y + 1, fmt)
        g.DrawString(txt, New Font("Tahoma", 16), darkb, x + 1, y - 1, fmt)

        g.DrawString(txt, New Font("Tahoma", 16), lightb, x, y, fmt)
    End Sub

    ''' <summary>
    ''' Uses the same outline as DrawString in 10-point Courier, centred on x; red selects the red
    ''' palette.
    ''' </summary>
    Private Sub DrawGPSMode(ByVal txt As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal red As Boolean = False)

        Dim darkb As Brush
        Dim lightb As Brush

        If red = False Then
            darkb = Brushes.DimGray
            lightb = Brushes.White
        Else
            darkb = Brushes.DarkRed
            lightb = Brushes.Red
        End If

        Dim fmt As New StringFormat
        fmt.Alignment = StringAlignment.Center

        g.DrawString(txt, New Font("Courier", 10), darkb, x - 1, y - 1, fmt)
        g.DrawString(txt, New Font("Courier", 10), darkb, x + 1, y + 1, fmt)
        g.DrawString(txt, New Font("Courier", 10), darkb, x - 1, y + 1, fmt)
        g.DrawString(txt, New Font("Courier", 10), darkb, x + 1, y - 1, fmt)

        g.DrawString(txt, New Font("Courier", 10), lightb, x, y, fmt)
    End Sub

    ''' <summary>
    ''' Red outlined variant of DrawString with no format, so x,y is the top-left corner.
    ''' </summary>
    Private Sub DrawStringErr(ByVal txt As String, ByVal x As Integer, ByVal y As Integer)
        g.DrawString(txt, New Font("Tahoma", 16), Brushes.DarkRed, x - 1, y - 1)
        g.DrawString(txt, New Font("Tahoma", 16), Brushes.DarkRed, x + 1, y + 1)
        g.DrawString(txt, New Font("Tahoma", 16), Brushes.DarkRed, x - 1, y + 1)
        g.DrawString(txt, New Font("Tahoma", 16), Brushes.DarkRed, x + 1, y - 1)

        g.DrawString(txt, New Font("Tahoma", 16), Brushes.Red, x, y)
    End Sub

    ''' <summary>
    ''' Draws on horizonGraphics, so it only works while the ladder bitmap is being built in UpdateOSD.
    ''' </summary>
    Private Sub DrawLadderLabel(ByVal txt As String, ByVal x As Integer, ByVal y As Integer)
        horizonGraphics.DrawString(txt, New Font("Tahoma", 16), Brushes.DimGray, x - 1, y - 1)
        horizonGraphics.DrawString(txt, New Font("Tahoma", 16), Brushes.DimGray, x + 1, y + 1)
        horizonGraphics.DrawString(txt, New Font("Tahoma", 16), Brushes.DimGray, x - 1, y + 1)
        horizonGraphics.DrawString(txt, New Font("Tahoma", 16), Brushes.DimGray, x + 1, y - 1)

        horizonGraphics.DrawString(txt, New Font("Tahoma", 16), Brushes.White, x, y)
    End Sub

    ''' <summary>
    ''' Needs horizonGraphics. 0 and 180 get a full-width line; positive rungs get end ticks pointing down,
    ''' negative ones pointing up.
    ''' </summary>
    Private Sub DrawLadder(ByVal ldeg As Integer, ByVal y As Integer)

        Dim ladderpen As New Pen(Color.White, 2)

        ' Two inner rung segments leave a 60 px gap around the bitmap's centre x of 180, where the
        ' label goes.
        horizonGraphics.DrawLine(ladderpen, 88, y, 150, y)
        horizonGraphics.DrawLine(ladderpen, 210, y, 272, y)

        If ldeg = 0 Or ldeg = 180 Then
            horizonGraphics.DrawLine(ladderpen, 20, y, 340, y)
        ElseIf ldeg > 0 Then
            ' The integer angle is turned into text implicitly. Labels are placed at x 164 for
            ' positive rungs and 162 for negative ones.
            DrawLadderLabel(ldeg, 164, y - 14)
            horizonGraphics.DrawLine(ladderpen, 88, y, 88, y + 10)
            horizonGraphics.DrawLine(ladderpen, 272, y, 272, y + 10)
        ElseIf ldeg < 0 Then
            DrawLadderLabel(ldeg, 162, y - 14)
            horizonGraphics.DrawLine(ladderpen, 88, y, 88, y - 10)
            horizonGraphics.DrawLine(ladderpen, 272, y, 272, y - 10)
        End If
        ladderpen.Dispose()
    End Sub

    ''' <summary>
    ''' Returns a new bitmap of the same size with img turned about its centre by a translate,
    ''' rotate, translate-back sequence. Corners that rotate out are clipped, and uncovered corners
    ''' stay empty. The caller owns and disposes both images.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Shared Function RotateImage(ByVal img As Image, _
                                        ByVal rotationAngle As Single) _
                                        As Image

        'Create a new empty bitmap to hold rotated image
        Dim bmp As New Bitmap(img.Width, img.Height)

        'Make a graphics object from the empty bitmap
        Dim graphic As Graphics = Graphics.FromImage(bmp)

        'Move rotation point to center of image
        graphic.TranslateTransform(bmp.Width / 2, bmp.Height / 2)

        'Rotate
        graphic.RotateTransform(rotationAngle)

        'Move image back
        graphic.TranslateTransform(-bmp.Width / 2, -bmp.Height / 2)

        'Draw passed in image onto graphics object
        graphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        ' Drawing at the origin applies the accumulated transform, so the image lands rotated.
        graphic.DrawImage(img, New Point(0, 0))

        'Clean up
        graphic.Dispose()

        'Return the result
        Return bmp
    End Function

    ''' <summary>
    ''' Focus is handed straight to VirtualOSD whenever this window receives it.
    ''' </summary>
    Private Sub OSD_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        VirtualOSD.Focus()
    End Sub

End Class
