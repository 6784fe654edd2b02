''' <summary>
''' Draws a line graph of the selected per-point track channels from Main.MKGPX, over either the
''' GridView selection or the whole track, with a value axis, a point-number axis and colored
''' channel labels, and lets the user zoom, pan and pick a point with the mouse. UpdateGraph does
''' all of the drawing. Mouse drags only change the shared scale fields highvalue, lowvalue, Tx and
''' xOffset and then enable TimerUpdate, whose tick redraws once. Clicks write the chosen point into
''' Main.SyncTime(Me), and SyncTime moves the pTime marker to it. Index ties this form to its slot
''' in Main's arrays, including the _graphValues form whose lwSel list chooses the channels. Mouse
''' enter and leave timers hide the tool strip and, when the borderless option is on, switch the
''' window border.
''' </summary>
Public Class GraphView

    ''' <summary>
    ''' Slot of this view in Main._graphView, Main._graphValues, Main.MKGraphPos and
    ''' Main.MKGraphSiz; the caption shows it plus one.
    ''' </summary>
    Public Index As Integer
    Dim zoomV As Double
    Dim zoomT As Double
    ''' <summary>
    ''' Value units per plot pixel, set in UpdateGraph from the visible range and the plot height.
    ''' It is 0 until first set, and the plot mapping then leaves value offsets unscaled.
    ''' </summary>
    Dim Vy As Double
    ''' <summary>
    ''' Horizontal scale times ten: each track point is Tx / 10 pixels wide. The default 10 draws
    ''' one point per pixel, 5 draws two points per pixel, and time-axis dragging keeps it at 1 or
    ''' more.
    ''' </summary>
    Dim Tx As Double = 10
    ''' <summary>
    ''' Last Y of a value-axis drag; each move event zooms by the distance moved since the previous
    ''' event, not since the press.
    ''' </summary>
    Dim vZoomLast As Integer
    Dim tZoomLast As Integer
    ''' <summary>
    ''' Last mouse location of a plot drag, used the same incremental way for panning in both
    ''' directions.
    ''' </summary>
    Dim xyMoveLast As Point
    ''' <summary>
    ''' Pan offset in track points, added to each point's position before scaling, so positive
    ''' values shift the trace right.
    ''' </summary>
    Dim xOffset As Double
    ''' <summary>
    ''' Visible value range: highvalue maps to the top plot row and lowvalue to the bottom. Zoom and
    ''' pan edit them directly. The huge start value for lowvalue lets any real first sample replace
    ''' it.
    ''' </summary>
    Dim highvalue As Double = 0
    Dim lowvalue As Double = 1000000000000000000
    ''' <summary>
    ''' Range found by the last scan, rounded to two decimals; every reset path copies these back
    ''' into highvalue and lowvalue.
    ''' </summary>
    Dim orighighvalue As Double = 0
    Dim origlowvalue As Double = 1000000000000000000
    ''' <summary>
    ''' Inclusive first and last track point indices being drawn, taken from the GridView selection
    ''' or the whole track; every position and click conversion is relative to firstSeg.
    ''' </summary>
    Dim firstSeg As Long
    Dim lastSeg As Long
    Public GVName As String = ""
    ''' <summary>
    ''' Set by MouseEnter on a focused form and cleared by the next plot mouse move, so the tool
    ''' strip appears only when that first move lands inside the strip's height.
    ''' </summary>
    Dim MouseEntered As Boolean
    ''' <summary>
    ''' Set by window moves and by pointer moves over pbT or pTime; the next MouseEnter clears it
    ''' instead of starting the border-restore timer.
    ''' </summary>
    Dim MovedOut As Boolean

    ''' <summary>
    ''' Cancelling the close and hiding keeps this instance in Main._graphView reusable, together
    ''' with its zoom and pan state; application exit and Windows shutdown close it.
    ''' </summary>
    Private Sub GraphView_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Or e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        e.Cancel = True
        Visible = False
        ' Main is notified only after Visible is set to False, so it sees this view as hidden.
        Main.UpdateOpenGraphsIndicator()
    End Sub

    Private Sub GraphView_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' Position and size are stored only when not minimized, so a minimized window's
        ' coordinates never overwrite the saved layout.
        MovedOut = True
        If Not WindowState = FormWindowState.Minimized Then
            Main.MKGraphPos(Index) = Location
            Main.MKGraphSiz(Index) = Size
        End If
    End Sub

    Private Sub GraphView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Geometry is saved and the redraw is left to TimerWinSizeChanged, so a drag-resize that
        ' fires many Resize events ends in a single redraw.
        If Visible And Not WindowState = FormWindowState.Minimized Then
            Main.MKGraphPos(Index) = Location
            Main.MKGraphSiz(Index) = Size
            TimerWinSizeChanged.Enabled = True
        End If
    End Sub

    Private Sub GraphView_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Index 0 gives the caption "GraphView 1 (" plus GVName plus ")".
        Text = "GraphView " & Index + 1 & " (" & GVName & ")"
        ' Drawing is skipped while Main is loading; otherwise the range is rescanned with zoom and
        ' pan reset, then the marker is placed.
        If Not Main.isLoading Then
            UpdateGraph(True, True)
            SyncTime()
        End If
    End Sub

    Private Sub tsbSelectValues_Click(sender As Object, e As EventArgs) Handles tsbSelectValues.Click
        ' Centers the _graphValues window horizontally on this view, 30 pixels below its top edge.
        ' It is shown with this view as owner, which keeps it above this view.
        Main._graphValues(Index).Left = Main._graphView(Index).Left + Main._graphView(Index).Width / 2 - Main._graphValues(Index).Width / 2
        Main._graphValues(Index).Top = Main._graphView(Index).Top + 30
        If Not Main._graphValues(Index).Visible Then Main._graphValues(Index).Show(Main._graphView(Index))
    End Sub

    Private Sub tsbFitX_Click(sender As Object, e As EventArgs) Handles tsbFitX.Click
        ' No rescan; the original range, pan and Tx are restored and Tx is then fitted to the
        ' width. SyncTime follows because the marker position depends on Tx and xOffset.
        UpdateGraph(False, True, True)
        SyncTime()
    End Sub

    ''' <summary>
    ''' Redraws pbV, pbT and pbGraph. getNewLowHigh rescans the samples for the range and stores it
    ''' as the original range; reset restores that original range, zero pan and Tx = 10; fit
    ''' recomputes Tx. Zoom and pan callers pass False for all three so the current view is kept.
    ''' </summary>
    Public Sub UpdateGraph(getNewLowHigh As Boolean, reset As Boolean, Optional fit As Boolean = False)

        ' Nothing is drawn without track points, with a zero-height plot box (bitmaps and scaling
        ' need a height), or while Main is loading.
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Or pbGraph.Height = 0 Or Main.isLoading Then Exit Sub

        ' Any nonzero selection bound means a GridView selection is active and only that range is
        ' drawn; both bounds 0 means the whole track, up to index Length - 1.
        If GridView.firstselected <> 0 Or GridView.lastselected <> 0 Then
            firstSeg = GridView.firstselected
            lastSeg = GridView.lastselected
        Else
            firstSeg = 0
            lastSeg = Main.MKGPX.trk.trkseg.trkpt.Length - 1
        End If

        ' With a bad file or no channel chosen, the images are cleared so stale graphs vanish;
        ' scale fields are left as they are.
        If Main.BadGPXFile Or Main._graphValues(Index).lwSel.Items.Count = 0 Then
            pbGraph.Image = Nothing
            pbV.Image = Nothing
            pbT.Image = Nothing
            Exit Sub
        End If

        ' Reset runs before the scan, so when getNewLowHigh is also set the scan overwrites
        ' highvalue and lowvalue, and only xOffset and Tx are effectively reset.
        If reset Then
            highvalue = orighighvalue
            lowvalue = origlowvalue
            xOffset = 0
            Tx = 10
        End If

        ' A fit request only shrinks the scale when there are more points than pixels, while a
        ' checked Fit button also stretches short ranges. Width 805 with 1600 points gives Tx = 10
        ' * 800 / 1600 = 5, half a pixel per point. With 400 points only the checked button
        ' applies, giving Tx = 20.
        If fit Or tsbFitX.Checked = True Then
            If (lastSeg - firstSeg + 1) > pbGraph.Width Or tsbFitX.Checked Then
                Tx = 10 * ((pbGraph.Width - 5) / (lastSeg - firstSeg + 1))
            End If
        End If

        ' h is the pixel span that values map onto; w is used only for the length of the stick
        ' zero line.
        Dim h = pbGraph.Height - 2
        Dim w = pbGraph.Width - 2
        Dim uv As Double
        Dim x As Integer
        Dim y As Integer
        Dim xa As Integer

        ' Scan of every selected channel over every point in range, keeping one minimum and
        ' maximum for all channels together, so all traces share one value scale.
        If getNewLowHigh Then
            highvalue = 0
            lowvalue = 1000000000000000000
            'get lowvalue, highvalue from displayed graphs
            For Each li As ListViewItem In Main._graphValues(Index).lwSel.Items
                For ti As Long = firstSeg To lastSeg
                    ' li.Name holds the numeric channel id as text and is compared with numbers by
                    ' Visual Basic conversion. Unit conversions here match the plot loop below, so
                    ' the range fits the drawn values.
                    Select Case li.Name
                        Case 0
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).lat
                        Case 1
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).lon
                        Case 2
                            Select Case Main.UNIT
                                ' CInt rounds elevation to whole units before the feet factor, in
                                ' both the scan and the plot.
                                Case 0, 1
                                    uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ele)
                                Case 2
                                    uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ele) * 3.28083
                            End Select
                        Case 3
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).sat
                        Case 4
                            Select Case Main.UNIT
                                ' Unit 0 keeps raw altimeter counts, labelled "(1=5cm)"; unit 1
                                ' multiplies by 5 and divides by 100 to get metres, so raw 200
                                ' becomes 10.
                                Case 0
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0)
                                Case 1
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0) * 5 / 100
                                Case 2
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0) * 5 * 0.0328083
                            End Select
                        Case 5
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Variometer
                        Case 6
                            ' Angle channels (6, 15 to 18 and 57) read no samples here: the first
                            ' point contributes 0 and every later one 360. Any range including
                            ' them spans at least 0 to 360 whatever the data holds; with a
                            ' one-point range only 0 is added.
                            If ti = firstSeg Then
                                uv = 0
                            Else
                                uv = 360 ' reference value (maximum)
                            End If
                        Case 7
                            Select Case Main.UNIT
                                Case 0
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed
                                Case 1
                                    If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use m/s
                                        ' Without the alternate option, cm/s times 3.6 / 100 gives
                                        ' km/h, matching the "(km/h)" label; 1000 becomes 36.
                                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed * 3.6 / 100
                                    Else
                                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed / 100
                                    End If
                                Case 2
                                    If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use mph
                                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed * 2.236936 / 100
                                    Else
                                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed / 30.47999902464003 ' fs / s
                                    End If
                            End Select
                        Case 8
                            Select Case Main.UNIT
                                Case 0
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed
                                Case 1
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed / 100 'm /s
                                Case 2
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed * 0.0328084 'ft / s
                            End Select
                        Case 9
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Voltage
                        Case 10
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Current
                        Case 11
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Capacity
                        Case 12
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Voltage * Main.MKGPX.trk.trkseg.trkpt(ti).ext.Current
                        Case 13
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCQuality
                        Case 14
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCRSSI
                        Case 15 To 18
                            If ti = firstSeg Then
                                uv = 0
                            Else
                                uv = 360 ' reference
                            End If
                        Case 19
                            uv = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(ti).ext.NickAngle)
                        Case 20
                            uv = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(ti).ext.RollAngle)
                        Case 21
                            If Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetField <> "" Then
                                uv = CDbl(Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetField)
                            Else
                                uv = 0
                            End If
                        Case 22
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetInclination(0)
                        Case 23
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetInclination(1)
                        Case 24 To 35
                            ' Motor channels 24 to 35 read element Name - 24 only while it is
                            ' below motorcount; with motorcount 4, channels 24 to 27 read data and
                            ' 28 on give 0. Current is divided by 10.
                            If CDbl(li.Name) - 24 <= Main.motorcount - 1 Then
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MotorCurrent(li.Name - 24) / 10
                            Else
                                uv = 0
                            End If
                        Case 36 To 47
                            If CDbl(li.Name) - 36 <= Main.motorcount - 1 Then
                                Select Case Main.UNIT
                                    Case 0, 1
                                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.BL_Temperature(li.Name - 36)
                                    Case 2
                                        uv = 1.8 * Main.MKGPX.trk.trkseg.trkpt(ti).ext.BL_Temperature(li.Name - 36) + 32 '°F
                                End Select
                            Else
                                uv = 0
                            End If
                        Case 48
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AvailableMotorPower
                        Case 49
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_I2C_ErrorCounter
                        Case 50 To 53
                            ' Channel 50 is the first analog input: "0x" is replaced with "&h" so
                            ' Visual Basic's string-to-number conversion reads it as hexadecimal.
                            ' The other inputs convert as stored.
                            If CDbl(li.Name) = 50 Then
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AnalogInputs(li.Name - 50).Replace("0x", "&h")
                            Else
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AnalogInputs(li.Name - 50)
                            End If
                        Case 54 To 56
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Servo(li.Name - 54)
                        Case 57
                            If ti = firstSeg Then
                                uv = 0
                            Else
                                uv = 360
                            End If
                        Case 58
                            Select Case Main.UNIT
                                Case 0
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance
                                Case 1
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance / 100  'm
                                Case 2
                                    uv = Math.Round(Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance * 0.0328083, 2) 'ft
                            End Select
                        Case 59 To 70
                            ' Stick arrays longer than three entries are indexed directly. Shorter
                            ' arrays give data only for channels 59 to 61, and the remaining
                            ' channels contribute 0.
                            If Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks.Length > 3 Then
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks(li.Name - 59)
                            Else
                                If CDbl(li.Name) < 62 Then
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks(li.Name - 59)
                                Else
                                    uv = 0
                                End If
                            End If
                        Case 71 To 73
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GPSSticks(li.Name - 71)
                        Case 74
                            ' A missing SPI counter contributes 0 instead of going through CDbl.
                            If Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_SPI_ErrorCounter = Nothing Then
                                uv = 0
                            Else
                                uv = CDbl(Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_SPI_ErrorCounter)
                            End If
                        Case 75 'ELE_RAW
                            ' A raw elevation of 0 stays 0 in every unit, and the unit conversion
                            ' is skipped.
                            If Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw = 0 Then
                                uv = 0
                                Exit Select
                            End If
                            Select Case Main.UNIT
                                Case 0, 1
                                    uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw)
                                Case 2
                                    uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw) * 3.28083
                            End Select
                        Case 76 'Shutter
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.ShutterCnt
                        Case 77 'Laser
                            Select Case Main.UNIT
                                Case 0, 1
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Laser
                                Case 2
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Laser * 3.28083
                            End Select
                    End Select
                    ' Because highvalue starts at 0, data that is all negative still gets a top of
                    ' 0.
                    If uv > highvalue Then highvalue = uv
                    If uv < lowvalue Then lowvalue = uv
                    ' Pending window messages are processed once per sample, so the window stays
                    ' responsive during long scans.
                    Application.DoEvents()
                Next
            Next
            ' The rounded values are what reset and right-click restore, so a restored range can
            ' differ slightly from the scanned one.
            orighighvalue = Math.Round(highvalue, 2)
            origlowvalue = Math.Round(lowvalue, 2)
        End If

        'Vy
        If highvalue - lowvalue > h Then
            ' Values per pixel: range 100 over h 98 gives about 1.02; range 49 takes the
            ' reciprocal form, 1 / (98 / 49) = 0.5, which equals range / h. When the range exactly
            ' equals h, neither branch runs and Vy keeps its previous value.
            Vy = (highvalue - lowvalue) / h
        Else
            If highvalue - lowvalue < h Then
                Vy = 1 / (h / (highvalue - lowvalue))
            End If
        End If

        'update V axis
        pbV.Image = New Bitmap(pbV.Width, pbV.Height)
        ' Three value labels rounded to whole numbers, right-aligned at the box edge through
        ' StringAlignment.Far: high at the top, low 10 pixels above the bottom, and the middle as
        ' the rounded sum integer-divided by 2, so high 201 and low 100 give 301 \ 2 = 150.
        Dim gfxV As Graphics = Graphics.FromImage(pbV.Image)
        Dim stfm As New StringFormat
        Dim axisFont As New Font("Tahoma", 7)
        stfm.Alignment = StringAlignment.Far
        gfxV.DrawString(CStr(Math.Round(highvalue, 0)), axisFont, Brushes.Magenta, pbV.Width, 0, stfm)
        gfxV.DrawString(CStr(Math.Round(lowvalue, 0)), axisFont, Brushes.Magenta, pbV.Width, pbV.Height - 10, stfm)
        gfxV.DrawString(CStr(CLng(Math.Round(highvalue + lowvalue)) \ 2), axisFont, Brushes.Magenta, pbV.Width, (pbV.Height - 13) / 2, stfm)

        'update T axis
        pbT.Image = New Bitmap(pbT.Width, pbT.Height)
        Dim gfxT As Graphics = Graphics.FromImage(pbT.Image)

        ' Tick spacing in points: 300 / Tx, at least 30, then snapped to a multiple of 30 because
        ' y is an Integer. Tx 10 gives 30. Tx 4 gives 75, and 75 / 30 = 2.5 rounds to even 2, so
        ' 60. Tx 2 gives 150.
        y = 300 / Tx
        If y < 30 Then y = 30
        y = y / 30
        y = y * 30
        Dim i As Long
        Dim j As Integer

        ' Ticks start at a multiple of 30 past firstSeg (firstSeg 100: CInt(3.33) = 3, so 120) and
        ' stop 30 points before lastSeg, leaving room for the end label. Tick text is the 0-based
        ' index, while the end labels show index + 1.
        For i = CInt((firstSeg) / 30) * 30 + 30 To lastSeg - 30 Step y
            ' Centers the text on the point, allowing 5 pixels per digit halved, then moves 3 more
            ' pixels left.
            x = (xOffset + i - firstSeg) * (Tx / 10) - i.ToString.Length * 5 / 2 - 3
            ' A tick label is drawn only if it ends before the trace's right end and starts after
            ' pixel 5, so it does not collide with the end labels.
            If x + 32 + i.ToString.Length * 5 / 2 < ((lastSeg - firstSeg + 1 + xOffset) * (Tx / 10)) And x > 5 Then
                gfxT.DrawString(CStr(i), axisFont, Brushes.Magenta, x, 0)
            End If
        Next
        ' The first and last labels sit at the trace's pixel start and end; the last one is
        ' right-aligned through stfm, so it ends 3 pixels past the end.
        x = (xOffset * (Tx / 10))
        gfxT.DrawString(CStr(firstSeg + 1), axisFont, Brushes.Magenta, x - 3, 0)
        xa = (lastSeg - firstSeg + 1 + xOffset) * (Tx / 10)
        gfxT.DrawString(CStr(lastSeg + 1), axisFont, Brushes.Magenta, xa + 3, 0, stfm)

        'labels
        Dim labelBrush As Brush = Nothing
        ' Channel labels go in a row at y 10 and move to y 20 when the next one would pass
        ' pbT.Width - 8.
        Dim lastlabelpos As Integer = 0
        Dim labelypos As Integer = 10
        Dim unittxt As String
        Dim labelFont As New Font("Courier New", 8)
        For j = 0 To Main._graphValues(Index).lwSel.Items.Count - 1
            unittxt = ""
            If labelBrush IsNot Nothing Then labelBrush.Dispose()
            labelBrush = New SolidBrush(GetColor(j))

            ' The unit suffix is chosen by the item's display text, not its channel id, so a label
            ' with different text gets no unit.
            Select Case Main._graphValues(Index).lwSel.Items(j).Text

                Case "Elevation", "GPS RAW altitude", "Laser"
                    Select Case Main.UNIT
                        Case 0, 1
                            unittxt = "(m)"
                        Case 2
                            unittxt = "(ft)"
                    End Select

                Case "Altitude"
                    Select Case Main.UNIT
                        Case 0
                            unittxt = "(1=5cm)"
                        Case 1
                            unittxt = "(m)"
                        Case 2
                            unittxt = "(ft)"
                    End Select

                Case "GroundSpeed"
                    Select Case Main.UNIT
                        Case 0
                            unittxt = "(cm/s)"
                        Case 1
                            If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   'Use m/s
                                unittxt = "(km/h)"
                            Else
                                unittxt = "(m/s)"
                            End If
                        Case 2
                            If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   'Use mph
                                unittxt = "(mph)"
                            Else
                                unittxt = "(fs/s)"
                            End If
                    End Select

                Case "VerticalSpeed"
                    Select Case Main.UNIT
                        Case 0
                            unittxt = "(cm/s)"
                        Case 1
                            unittxt = "(m/s)"
                        Case 2
                            unittxt = "(ft/s)"
                    End Select

                Case "TargetDistance"
                    Select Case Main.UNIT
                        Case 0
                            unittxt = "(cm)"
                        Case 1
                            unittxt = "(m)"
                        Case 2
                            unittxt = "(ft)"
                    End Select
                Case Else
                    If Main._graphValues(Index).lwSel.Items(j).Text.StartsWith("BL_Temp") Then
                        Select Case Main.UNIT
                            Case 0, 1
                                unittxt = "(°C)"
                            Case 2
                                unittxt = "(°F)"
                        End Select
                    End If

            End Select

            gfxT.DrawString("[" & Main._graphValues(Index).lwSel.Items(j).Text & unittxt & "]", labelFont, labelBrush, lastlabelpos, labelypos)
            ' Courier New 8 is advanced at 7 pixels per character of text, unit and one extra;
            ' "Voltage" with no unit advances 8 * 7 = 56.
            lastlabelpos += (Main._graphValues(Index).lwSel.Items(j).Text.Length + unittxt.Length + 1) * 7 ' 'Courier new' is a monospaced font
            If j < Main._graphValues(Index).lwSel.Items.Count - 1 Then
                ' The fit test measures the next item's text with the current item's unit length.
                If lastlabelpos + (Main._graphValues(Index).lwSel.Items(j + 1).Text.Length + unittxt.Length) * 7 > pbT.Width - 8 Then
                    lastlabelpos = 0
                    labelypos = 20
                End If
            End If

        Next

        pbGraph.Image = New Bitmap(pbGraph.Width, pbGraph.Height)
        Dim gfxpb As Graphics = Graphics.FromImage(pbGraph.Image)
        Dim mPen As New Pen(Color.FromArgb(200, 150, 255, 150), 1)
        ' Anti-aliasing follows cbSmoothing on this view's values form.
        If Main._graphValues(Index).cbSmoothing.Checked Then gfxpb.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim sticksPlotted As Boolean = False

        'draw background lines
        mPen.Dispose()
        mPen = New Pen(Color.FromArgb(25, 25, 45))
        Dim gridX As Double
        ' Vertical grid lines every Tx * 3 pixels, which is every 30 points, aligned with the pan.
        ' The start is walked back until it is 0 or less, then lines are drawn rightwards; Tx 10
        ' and xOffset 45 start at 45, step back to 15 and then -15, and draw at 15, 45, 75 and so
        ' on.
        gridX = (xOffset * (Tx / 10))
        Do Until gridX <= 0
            gridX = gridX - (Tx * 3)
        Loop
        Do
            If gridX > 0 Then gfxpb.DrawLine(mPen, CInt(gridX), 0, CInt(gridX), pbGraph.Height)
            gridX += (Tx * 3)
        Loop Until gridX > pbGraph.Width

        ' Nine horizontal lines at tenths of the height; the fifth, in the middle, is lighter.
        For j = 1 To 9
            mPen.Dispose()
            If j = 5 Then
                mPen = New Pen(Color.FromArgb(40, 40, 60))
            Else
                mPen = New Pen(Color.FromArgb(25, 25, 45))
            End If
            y = CInt(pbGraph.Height / 10 * j - 1)
            gfxpb.DrawLine(mPen, 0, y, pbGraph.Width, y)
        Next

        ' Plot loop: same conversions as the scan, but here the angle channels read their real
        ' samples.
        For Each li As ListViewItem In Main._graphValues(Index).lwSel.Items  'for each graphed item

            ' Marks that no previous point exists yet for this channel.
            Dim lastY = -999999999


            For ti As Long = firstSeg To lastSeg   'for each point
                uv = 0
                Select Case li.Name
                    Case 0
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).lat
                    Case 1
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).lon
                    Case 2
                        Select Case Main.UNIT
                            Case 0, 1
                                uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ele)
                            Case 2
                                uv = CInt(Main.MKGPX.trk.trkseg.trkpt(ti).ele) * 3.28083
                        End Select
                    Case 3
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).sat
                    Case 4
                        Select Case Main.UNIT
                            Case 0
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0)
                            Case 1
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0) * 5 / 100
                            Case 2
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Altimeter(0) * 5 * 0.0328083
                        End Select
                    Case 5
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Variometer
                    Case 6
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Course
                    Case 7
                        Select Case Main.UNIT
                            Case 0
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed
                            Case 1
                                If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use m/s
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed * 3.6 / 100
                                Else
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed / 100
                                End If
                            Case 2
                                If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use mph
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed * 2.236936 / 100
                                Else
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GroundSpeed / 30.47999902464003 ' fs / s
                                End If
                        End Select
                    Case 8
                        Select Case Main.UNIT
                            Case 0
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed
                            Case 1
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed / 100 'm /s
                            Case 2
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.VerticalSpeed * 0.0328084 'ft / s
                        End Select
                    Case 9
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Voltage
                    Case 10
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Current
                    Case 11
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Capacity
                    Case 12
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Voltage * Main.MKGPX.trk.trkseg.trkpt(ti).ext.Current
                    Case 13
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCQuality
                    Case 14
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCRSSI
                    Case 15
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass(0)
                    Case 16
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass(1)
                    Case 17
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass.Length > 2 Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass(2)
                        Else
                            uv = 0
                        End If
                    Case 18
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass.Length > 2 Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Compass(3)
                        Else
                            uv = 0
                        End If
                    Case 19
                        uv = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(ti).ext.NickAngle)
                    Case 20
                        uv = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(ti).ext.RollAngle)
                    Case 21
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetField <> "" Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetField
                        Else
                            uv = 0
                        End If
                    Case 22
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetInclination(0)
                    Case 23
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MagnetInclination(1)
                    Case 24 To 35
                        If CDbl(li.Name) - 24 <= Main.motorcount - 1 Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.MotorCurrent(li.Name - 24) / 10
                        Else
                            uv = 0
                        End If
                    Case 36 To 47
                        If CDbl(li.Name) - 36 <= Main.motorcount - 1 Then
                            Select Case Main.UNIT
                                Case 0, 1
                                    uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.BL_Temperature(li.Name - 36)
                                Case 2
                                    uv = 1.8 * Main.MKGPX.trk.trkseg.trkpt(ti).ext.BL_Temperature(li.Name - 36) + 32 '°F
                            End Select
                        Else
                            uv = 0
                        End If
                    Case 48
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AvailableMotorPower
                    Case 49
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_I2C_ErrorCounter
                    Case 50 To 53
                        If CDbl(li.Name) = 50 Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AnalogInputs(li.Name - 50).Replace("0x", "&h")
                        Else
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.AnalogInputs(li.Name - 50)
                        End If
                    Case 54 To 56
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Servo(li.Name - 54)
                    Case 57
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetBearing
                    Case 58
                        Select Case Main.UNIT
                            Case 0
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance
                            Case 1
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance / 100  'm
                            Case 2
                                uv = Math.Round(Main.MKGPX.trk.trkseg.trkpt(ti).ext.TargetDistance * 0.0328083, 2) 'ft
                        End Select
                    Case 59 To 70
                        sticksPlotted = True
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks.Length > 3 Then
                            uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks(li.Name - 59)
                        Else
                            ' With three or fewer stick entries only channels 59 to 61 are drawn
                            ' from the array; the others stay 0.
                            If CDbl(li.Name) < 62 Then uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.RCSticks(li.Name - 59)
                        End If
                    Case 71 To 73
                        sticksPlotted = True
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.GPSSticks(li.Name - 71)
                    Case 74
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_SPI_ErrorCounter = Nothing Then
                            uv = 0
                        Else
                            uv = CDbl(Main.MKGPX.trk.trkseg.trkpt(ti).ext.FC_SPI_ErrorCounter)
                        End If
                    Case 75 'ELE_RAW
                        If Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw = 0 Then
                            uv = 0
                            Exit Select
                        End If
                        Select Case Main.UNIT
                            Case 0, 1
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw
                            Case 2
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.ele_raw * 3.28083
                        End Select
                    Case 76 'Shutter
                        uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.ShutterCnt
                    Case 77 'Laser
                        Select Case Main.UNIT
                            Case 0, 1
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Laser
                            Case 2
                                uv = Main.MKGPX.trk.trkseg.trkpt(ti).ext.Laser * 3.28083
                        End Select

                End Select
                ' Trace color depends on the item's position in lwSel, the same index the label
                ' loop passes to GetColor.
                mPen.Color = GetColor(li.Index)

                ' Value to pixel: subtract lowvalue, divide by Vy, then flip, because pixel y
                ' grows downward. With high 200, low 100 and h 98 (Vy about 1.02), 150 maps to
                ' about 49 and 200 maps to 0 at the top.
                uv -= lowvalue
                If Not uv = 0 And Not Vy = 0 Then uv = uv / Vy
                uv = h - uv
                ' The first sample reuses its own y, so the trace starts with a flat segment.
                If lastY = -999999999 Then lastY = uv

                ' Each sample draws one Tx / 10-wide segment from the previous y to its own y.
                ' With Tx 20, xOffset 0, firstSeg 10 and ti 12, the segment runs from x 4 to xa 6.
                x = ti + xOffset - firstSeg
                xa = ti + 1 + xOffset - firstSeg
                x = x * (Tx / 10)
                xa = xa * (Tx / 10)


                gfxpb.DrawLine(mPen, x, lastY, xa, CInt(uv))
                lastY = uv
            Next

        Next
        ' When any stick channel is drawn, a dashed reference line (5 on, 2 off, 1 on, 2 off)
        ' marks value 0, mapped like a sample; it falls outside the plot when 0 is outside the
        ' range.
        If sticksPlotted Then
            Dim d(3) As Single
            d(0) = 5
            d(1) = 2
            d(2) = 1
            d(3) = 2
            Dim pe As New Pen(Color.DimGray, 1)
            pe.DashPattern = d
            uv = 0 - lowvalue
            If Not uv = 0 And Not Vy = 0 Then uv = uv / Vy
            uv = h - uv
            gfxpb.DrawLine(pe, New Point(0, uv), New Point(w, uv))
            pe.Dispose()

        End If


        ' Graphics, fonts, pens and the label brush are created on each redraw and released here.
        gfxpb.Dispose()
        gfxV.Dispose()
        gfxT.Dispose()
        stfm.Dispose()
        axisFont.Dispose()
        labelFont.Dispose()

        mPen.Dispose()
        labelBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Drops all three images without touching the scale fields, so a later UpdateGraph restores
    ''' the same view.
    ''' </summary>
    Public Sub Clear()
        pbV.Image = Nothing
        pbT.Image = Nothing
        pbGraph.Image = Nothing
    End Sub

    ''' <summary>
    ''' Twelve colors, each with alpha 200 so overlapping traces stay visible, chosen by item
    ''' position; index 0 matches the first pen created in UpdateGraph.
    ''' </summary>
    Private Function GetColor(index As Integer) As Color
        Select Case index
            Case 0
                Return Color.FromArgb(200, 150, 255, 150)
            Case 1
                Return Color.FromArgb(200, 150, 150, 255)
            Case 2
                Return Color.FromArgb(200, 255, 90, 90)
            Case 3
                Return Color.FromArgb(200, 255, 255, 150)
            Case 4
                Return Color.FromArgb(200, 150, 255, 255)
            Case 5
                Return Color.FromArgb(200, 255, 150, 255)
            Case 6
                Return Color.FromArgb(200, 200, 100, 100)
            Case 7
                Return Color.FromArgb(200, 150, 0, 200)
            Case 8
                Return Color.FromArgb(200, 150, 150, 50)
            Case 9
                Return Color.FromArgb(200, 250, 250, 250)
            Case 10
                Return Color.FromArgb(200, 100, 200, 100)
            Case 11
                Return Color.FromArgb(200, 150, 100, 100)
        End Select
    End Function

    ''' <summary>
    ''' Left press starts a value zoom drag; right press hides the tool strip and restores only the
    ''' value range.
    ''' </summary>
    Private Sub pbV_MouseDown(sender As Object, e As MouseEventArgs) Handles pbV.MouseDown

        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left Then
                vZoomLast = e.Location.Y
                pbV.Cursor = Cursors.NoMoveVert
                Exit Sub
            End If

            If e.Button = MouseButtons.Right Then
                ToolStrip1.Visible = False
                ResetGraph(False, True, False)
                Exit Sub
            End If
        End If
    End Sub

    Private Sub pbV_MouseUp(sender As Object, e As MouseEventArgs) Handles pbV.MouseUp
        If e.Button = MouseButtons.Left Then
            pbV.Cursor = Cursors.Default
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Dragging up narrows the range and dragging down widens it; each pixel moves each bound by
    ''' 1/80 of the range. lowvalue uses the already changed high: high 100 and low 0 with one pixel
    ''' up give high 98.75 and low 98.75 / 80, about 1.23. Narrowing stops once high is no longer
    ''' above low.
    ''' </summary>
    Private Sub pbV_MouseMove(sender As Object, e As MouseEventArgs) Handles pbV.MouseMove
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left Then
                Dim d As Integer
                If vZoomLast > e.Location.Y Then
                    If highvalue > lowvalue Then
                        d = vZoomLast - e.Location.Y
                        highvalue -= d * ((highvalue - lowvalue) / 80)
                        lowvalue += d * ((highvalue - lowvalue) / 80)
                    End If
                Else
                    d = e.Location.Y - vZoomLast
                    highvalue += d * ((highvalue - lowvalue) / 80)
                    lowvalue -= d * ((highvalue - lowvalue) / 80)
                End If
                vZoomLast = e.Location.Y
                TimerUpdate.Enabled = True


            End If
        End If
    End Sub

    ''' <summary>
    ''' Shift+left click selects the span between the current sync point and the clicked point, in
    ''' either order.
    ''' </summary>
    Private Sub pbGraph_MouseDown(sender As Object, e As MouseEventArgs) Handles pbGraph.MouseDown
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left And My.Computer.Keyboard.ShiftKeyDown Then
                ' Inverse of the plot mapping, minus one: Tx 10, xOffset 0 and firstSeg 0 with X
                ' 50 give point 49.
                Dim ts As Integer = CInt(e.Location.X / (Tx / 10) - xOffset + firstSeg - 1)
                ' Like a plain click, the point is clamped into the drawn range.
                ts = Math.Max(firstSeg, Math.Min(lastSeg, ts))
                If Main.SyncTime(Me) > ts Then
                    GridView.lastselected = Main.SyncTime(Me)
                    GridView.firstselected = ts
                Else
                    GridView.firstselected = Main.SyncTime(Me)
                    GridView.lastselected = ts
                End If
                ' Disabling and re-enabling a timer restarts its interval; this happens only when
                ' no multi-selection was active yet.
                If Not GridView.multiSelected Then
                    GridView.TimerRedrawViews.Enabled = False
                    GridView.TimerRedrawViews.Enabled = True
                    Main.TimerRedrawFlightSummary.Enabled = False
                    Main.TimerRedrawFlightSummary.Enabled = True
                End If
                GridView.multiSelected = True
                ' The sync point moves to the click after the range is stored, so the next shift
                ' click extends from here.
                Main.SyncTime(Me) = ts
                Exit Sub
            End If

            ' A plain left click starts a pan drag and selects the clicked point, clamped to the
            ' drawn range.
            If e.Button = MouseButtons.Left Then
                xyMoveLast = e.Location
                pbGraph.Cursor = Cursors.NoMove2D
                Dim ts As Integer = CInt(e.Location.X / (Tx / 10) - xOffset + firstSeg - 1)
                If ts > lastSeg Then
                    ts = lastSeg
                Else
                    If ts < firstSeg Then ts = firstSeg
                End If

                Main.SyncTime(Me) = ts
                Exit Sub
            End If

            ' Right click restores the value range and clears the pan, but keeps Tx.
            If e.Button = MouseButtons.Right Then
                ToolStrip1.Visible = False
                ResetGraph(True, False, False)
                Exit Sub
            End If
        End If
    End Sub

    Private Sub pbGraph_MouseUp(sender As Object, e As MouseEventArgs) Handles pbGraph.MouseUp
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left Then
                pbGraph.Cursor = Cursors.Cross
                ' The marker is repositioned only on release, after the drag redraws.
                SyncTime()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub pbGraph_MouseMove(sender As Object, e As MouseEventArgs) Handles pbGraph.MouseMove

        ' Shows the tool strip only on the first move after entering, and only if that move is
        ' inside the strip's height.
        If MouseEntered And e.Y < ToolStrip1.Height Then ToolStrip1.Visible = True
        MouseEntered = False

        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            If e.Button = MouseButtons.Left Then
                ToolStrip1.Visible = False
                Dim v As Double
                ' Vertical pan converts pixels to value units and shifts both bounds equally,
                ' keeping the zoom. Dragging down raises both bounds, so the trace moves down;
                ' with range 98 and height 100, a 10-pixel drag shifts by 10.
                If xyMoveLast.Y > e.Location.Y Then
                    If highvalue > lowvalue Then
                        v = xyMoveLast.Y - e.Location.Y
                        v *= ((highvalue - lowvalue) / (pbGraph.Height - 2))
                        highvalue -= v
                        lowvalue -= v
                    End If
                Else
                    If xyMoveLast.Y < e.Location.Y Then
                        If highvalue > lowvalue Then
                            v = e.Location.Y - xyMoveLast.Y
                            v *= ((highvalue - lowvalue) / (pbGraph.Height - 2))
                            highvalue += v
                            lowvalue += v
                        End If
                    End If
                End If

                ' Horizontal pan converts pixels to points; at Tx 20, a 10-pixel drag changes
                ' xOffset by 5.
                If xyMoveLast.X > e.Location.X Then
                    xOffset -= (xyMoveLast.X - e.Location.X) / (Tx / 10)
                Else
                    If xyMoveLast.X < e.Location.X Then
                        xOffset += (e.Location.X - xyMoveLast.X) / (Tx / 10)
                    End If
                End If

                xyMoveLast = e.Location
                TimerUpdate.Enabled = True
            End If
            ' Tooltip: 1-based point under the cursor, then the value at that height, (high - low)
            ' / h * (h - Y) + low, the inverse of the plot mapping. High 200, low 100, h 98 and Y
            ' 49 give 150. The per-channel readings from GetValues follow.
            lblInfo.Text = "Track: " & CInt(e.Location.X / (Tx / 10) - xOffset + firstSeg - 1) + 1 & vbCrLf & _
                        "Value: " & Math.Round((highvalue - lowvalue) / 100 / ((pbGraph.Height - 2) / 100) * ((pbGraph.Height - 2) - e.Location.Y) + lowvalue, 3) & _
                        GetValues(CLng(e.Location.X / (Tx / 10) - xOffset + firstSeg - 1))
            ' Places the label right of and below the cursor, flipping to the other side near the
            ' right or bottom edge.
            If e.Location.X < pbGraph.Width - lblInfo.Width Then
                lblInfo.Left = e.Location.X + 1
            Else
                lblInfo.Left = e.Location.X - 1 - lblInfo.Width
            End If
            If e.Location.Y + lblInfo.Height + 10 < pbGraph.Height Then
                lblInfo.Top = e.Location.Y + 10
            Else
                lblInfo.Top = e.Location.Y - 10 - lblInfo.Height
            End If
            lblInfo.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Builds one "name: value" line per selected channel at point tim, rounded for display and
    ''' using the same channel ids and units as the plot. Unlike the scan, angle channels show their
    ''' real samples.
    ''' </summary>
    Private Function GetValues(tim As Long) As String
        Dim in_value As String = ""
        Dim out_values As String = ""
        ' Positions left of the start or past the end of the track give an empty string, so the
        ' tooltip shows only the track and value lines.
        If tim > Main.MKGPX.trk.trkseg.trkpt.Length - 1 Or tim < 0 Then Return ""
        For Each li As ListViewItem In Main._graphValues(Index).lwSel.Items
            Select Case li.Name
                Case 0
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).lat
                Case 1
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).lon
                Case 2
                    Select Case Main.UNIT
                        Case 0, 1
                            ' Elevation is rounded to three decimals here, while the scan and plot
                            ' round it to whole units.
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ele, 3)
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ele * 3.28083, 3)
                    End Select
                Case 3
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).sat
                Case 4
                    Select Case Main.UNIT
                        Case 0
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Altimeter(0)
                        Case 1
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.Altimeter(0) * 5 / 100, 3)
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.Altimeter(0) * 5 * 0.0328083, 3)
                    End Select
                Case 5
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Variometer
                Case 6
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Course
                Case 7
                    Select Case Main.UNIT
                        Case 0
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.GroundSpeed
                        Case 1
                            If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use m/s
                                in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.GroundSpeed * 3.6 / 100, 2)
                            Else
                                in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.GroundSpeed / 100, 2)
                            End If
                        Case 2
                            If Not Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked Then   ' Use mph
                                in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.GroundSpeed * 2.236936 / 100, 2)
                            Else
                                in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.GroundSpeed / 30.47999902464003, 2) ' fs / s
                            End If
                    End Select
                Case 8
                    Select Case Main.UNIT
                        Case 0
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.VerticalSpeed
                        Case 1
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.VerticalSpeed / 100, 3)    'm / s
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.VerticalSpeed * 0.0328084, 3)  ' ft / s
                    End Select
                Case 9
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Voltage
                Case 10
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Current
                Case 11
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Capacity
                Case 12
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Voltage * Main.MKGPX.trk.trkseg.trkpt(tim).ext.Current
                Case 13
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.RCQuality
                Case 14
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.RCRSSI
                Case 15
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass(0)
                Case 16
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass(1)
                Case 17
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass.Length > 2 Then
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass(2)
                    Else
                        in_value = 0
                    End If
                Case 18
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass.Length > 2 Then
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Compass(3)
                    Else
                        in_value = 0
                    End If
                Case 19
                    in_value = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(tim).ext.NickAngle)
                Case 20
                    in_value = Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(tim).ext.RollAngle)
                Case 21
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.MagnetField <> "" Then
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.MagnetField
                    Else
                        in_value = 0
                    End If
                Case 22
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.MagnetInclination(0)
                Case 23
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.MagnetInclination(1)
                Case 24 To 35
                    ' Same motor-count rule as the plot, written as below motorcount.
                    If CDbl(li.Name) - 24 < Main.motorcount Then
                        in_value = (Main.MKGPX.trk.trkseg.trkpt(tim).ext.MotorCurrent(li.Name - 24) / 10)
                    Else
                        in_value = 0
                    End If
                Case 36 To 47
                    If CDbl(li.Name) - 36 < Main.motorcount Then
                        Select Case Main.UNIT
                            Case 0, 1
                                in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.BL_Temperature(li.Name - 36)
                            Case 2
                                in_value = Math.Round(1.8 * Main.MKGPX.trk.trkseg.trkpt(tim).ext.BL_Temperature(li.Name - 36) + 32, 2) '°F
                        End Select

                    Else
                        in_value = 0
                    End If
                Case 48
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.AvailableMotorPower
                Case 49
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.FC_I2C_ErrorCounter
                Case 50 To 53
                    If CDbl(li.Name) = 50 Then
                        ' Same "0x" to "&h" replacement as the scan, so the first analog input
                        ' shows its converted value.
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.AnalogInputs(li.Name - 50).Replace("0x", "&h")
                    Else
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.AnalogInputs(li.Name - 50)
                    End If
                Case 54 To 56
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.Servo(li.Name - 54)
                Case 57
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.TargetBearing
                Case 58
                    Select Case Main.UNIT
                        Case 0
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.TargetDistance
                        Case 1
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.TargetDistance / 100, 2)  'm
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.TargetDistance * 0.0328083, 2) 'ft
                    End Select
                Case 59 To 70
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.RCSticks.Length > 3 Then
                        in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.RCSticks(li.Name - 59)
                    Else
                        If CDbl(li.Name) < 62 Then
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.RCSticks(li.Name - 59)
                        Else
                            in_value = 0
                        End If
                    End If
                Case 71 To 73
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.GPSSticks(li.Name - 71)
                Case 74
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.FC_SPI_ErrorCounter = Nothing Then
                        in_value = 0
                        Exit Select
                    End If
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.FC_SPI_ErrorCounter
                Case 75 'ELE_RAW
                    If Main.MKGPX.trk.trkseg.trkpt(tim).ext.ele_raw = 0 Then
                        in_value = 0
                    End If
                    Select Case Main.UNIT
                        Case 0, 1
                            in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.ele_raw
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.ele_raw * 3.28083, 3)
                    End Select
                Case 76 'Shutter
                    in_value = Main.MKGPX.trk.trkseg.trkpt(tim).ext.ShutterCnt
                Case 77 'Laser
                    Select Case Main.UNIT
                        Case 0, 1
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.Laser, 3)
                        Case 2
                            in_value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(tim).ext.Laser * 3.28083, 3)
                    End Select
            End Select

            ' Each line begins with a line break, so the result appends cleanly after the "Value"
            ' line.
            out_values &= vbCrLf & li.Text & ": " & in_value
        Next
        Return out_values
    End Function

    Private Sub pbT_MouseDown(sender As Object, e As MouseEventArgs) Handles pbT.MouseDown
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            ' Left press starts a time-scale drag; right press resets only Tx to 10, keeping pan
            ' and range.
            If e.Button = MouseButtons.Left Then
                tZoomLast = e.Location.X
                pbT.Cursor = Cursors.NoMoveHoriz
                Exit Sub
            End If

            If e.Button = MouseButtons.Right Then
                ToolStrip1.Visible = False
                ResetGraph(False, False, True)
            End If
        End If
    End Sub

    Private Sub pbT_MouseUp(sender As Object, e As MouseEventArgs) Handles pbT.MouseUp
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left Then
                pbT.Cursor = Cursors.Default
                SyncTime()
            End If
        End If
    End Sub

    Private Sub pbT_MouseMove(sender As Object, e As MouseEventArgs) Handles pbT.MouseMove
        MovedOut = True
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If e.Button = MouseButtons.Left Then

                Dim d As Double
                If tZoomLast > e.Location.X Then
                    d = tZoomLast - e.Location.X
                    ' xOffset * Tx is held constant across the change, so the pan's pixel offset
                    ' stays fixed. Dragging 20 pixels left from Tx 10 gives Tx 8, and xOffset 5
                    ' becomes 6.25, still 5 pixels. Dividing by Tx makes each step smaller as the
                    ' scale grows.
                    xOffset *= Tx
                    Tx -= (d / Tx)
                    ' The floor of 1 also keeps the following division from reaching zero.
                    If Tx < 1 Then Tx = 1
                    xOffset /= Tx
                Else
                    d = e.Location.X - tZoomLast
                    xOffset *= Tx
                    Tx += (d / Tx)
                    xOffset /= Tx

                End If
                tZoomLast = e.Location.X
                TimerUpdate.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the chosen parts of the view and redraws without rescanning; xy and values both
    ''' restore the range, xy also clears the pan, and time resets Tx. The marker is not moved here.
    ''' </summary>
    Private Sub ResetGraph(xy As Boolean, values As Boolean, time As Boolean)
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then

            If xy Then
                highvalue = orighighvalue
                lowvalue = origlowvalue
                xOffset = 0
            End If

            If values Then
                highvalue = orighighvalue
                lowvalue = origlowvalue
            End If

            If time Then Tx = 10
            UpdateGraph(False, False, False)

        End If
    End Sub

    Private Sub tsbReset_Click(sender As Object, e As EventArgs) Handles tsbReset.Click

        ' Same as the fit button: restores range, pan and Tx, then fits Tx and moves the marker.
        UpdateGraph(False, True, True)
        SyncTime()
    End Sub

    Private Sub TimerWinSizeChanged_Tick(sender As Object, e As EventArgs) Handles TimerWinSizeChanged.Tick
        ' Disabled first so the resize burst ends in a single redraw and marker update.
        TimerWinSizeChanged.Enabled = False
        UpdateGraph(False, False, False)
        SyncTime()
    End Sub

    Public Sub SyncTime()
        ' Clamps the shared sync point into the drawn range, then places the marker 35 pixels plus
        ' the point's plot position: vTime 120, firstSeg 100, xOffset 0 and Tx 10 give 55.
        Dim vTime As Long = Main.SyncTime(Me)
        If vTime < firstSeg Then vTime = firstSeg
        If vTime > lastSeg Then vTime = lastSeg
        pTime.Left = 35 + (vTime + xOffset - firstSeg) * (Tx / 10)
        Me.Refresh()
    End Sub

    Private Sub TimerUpdate_Tick(sender As Object, e As EventArgs) Handles TimerUpdate.Tick
        ' One redraw for all the drag moves since the timer was enabled; the marker is updated
        ' later, on mouse up.
        TimerUpdate.Enabled = False
        UpdateGraph(False, False, False)

    End Sub

    Private Sub GraphView_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter, ToolStrip1.MouseEnter, pbGraph.MouseEnter, pbV.MouseEnter
        ' A MouseEnter right after a move flagged by MovedOut only clears the flag; otherwise,
        ' with borderless views on, the border-restore timer is restarted.
        If Not Me.Focused Then Exit Sub ' Event fires even if the form is inactive and receives a MouseMove event.
        MouseEntered = True
        If MovedOut Then
            MovedOut = False
        Else
            If Main.BorderlessGraphViewsToolStripMenuItem.Checked Then
                TimerWindowBoarderIn.Enabled = False
                TimerWindowBoarderIn.Enabled = True
            End If
        End If
    End Sub

    Private Sub GraphView_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave, ToolStrip1.MouseLeave, pbGraph.MouseLeave, pbV.MouseLeave
        ' Leaving hides the tooltip, restarts the hide timer and cancels any pending border
        ' restore.
        lblInfo.Visible = False
        TimerWindowBoarderOut.Enabled = False
        TimerWindowBoarderOut.Enabled = True
        TimerWindowBoarderIn.Enabled = False
    End Sub

    Private Sub TimerWindowBoarderOut_Tick(sender As Object, e As EventArgs) Handles TimerWindowBoarderOut.Tick
        ' Hides the tool strip; with borderless views on, drops the border and adds Main's border
        ' sizes to the form size. The In timer undoes this with the same amounts.
        ToolStrip1.Visible = False
        TimerWindowBoarderOut.Enabled = False
        If Main.BorderlessGraphViewsToolStripMenuItem.Checked Then
            If Not FormBorderStyle = Windows.Forms.FormBorderStyle.None Then
                SuspendLayout()
                Height += Main.WindowBoarderHeight
                Width += Main.WindowBoarderWidth
                FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ResumeLayout()
            End If
        End If
    End Sub

    Private Sub TimerWindowBoarderIn_Tick(sender As Object, e As EventArgs) Handles TimerWindowBoarderIn.Tick
        ' Both timers are stopped, so a pending hide cannot undo the restore just made; the size
        ' change is the reverse of the Out tick's.
        TimerWindowBoarderIn.Enabled = False
        TimerWindowBoarderOut.Enabled = False
        If Not FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Then
            SuspendLayout()
            Height -= Main.WindowBoarderHeight
            Width -= Main.WindowBoarderWidth
            FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            ResumeLayout()
        End If
    End Sub

    Private Sub pTime_MouseMove(sender As Object, e As MouseEventArgs) Handles pTime.MouseMove
        ' Moving over the marker hides the tool strip and sets MovedOut, so the next enter does
        ' not restore the border.
        ToolStrip1.Visible = False
        MovedOut = True
    End Sub

End Class
