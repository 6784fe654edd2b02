' Shows the loaded track in a grid, with one row per track point and one column per value listed
' in GridViewValues.lwSel; values are converted according to Main.UNIT. UpdateGrid builds the grid
' when the form is shown, unless Main is still loading. Selecting rows sets firstselected and
' lastselected. Those fields restart TimerRedrawViews and Main.TimerRedrawFlightSummary, so
' graphs, map and summary are redrawn once the selection settles, and they also limit the CSV
' export. A throttled selection handler sends the first selected row to Main.SyncTime. A
' right-click menu copies rows, a cell or a one-point waypoint text to the clipboard, and closing
' the form only hides it.
Imports System.IO
Imports System.Globalization

Public Class GridView
    ''' <summary>
    ''' Windows message that turns a window's repainting off (wParam 0) or back on (wParam 1);
    ''' SuspendControl and RedrawControl send it around the grid rebuild.
    ''' </summary>
    Private Const WM_SETREDRAW As Int32 = &HB
    ''' <summary>
    ''' ANSI user32 SendMessage, declared with Integer arguments; used here only for WM_SETREDRAW.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
    ByVal hWnd As Integer, ByVal wMsg As Integer, _
    ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    'If we display more than one row we want to mark that in Main
    Public multiSelected As Boolean = False
    ''' <summary>
    ''' Set True for the whole run of UpdateGrid and back to False when it ends.
    ''' </summary>
    Public suspend As Boolean
    ''' <summary>
    ''' Toggled by gView_ColumnDisplayIndexChanged so that only every second display-index event
    ''' rebuilds the selection list; the first event of a pair only arms it.
    ''' </summary>
    Dim dgfired As Boolean
    ''' <summary>
    ''' Ticks of the last SyncTime push, used to throttle gView_SelectionChanged; starting at
    ''' creation time means a selection within 0.2 s of creating the form is not pushed.
    ''' </summary>
    Dim lastsync As Long = Now.Ticks
    ''' <summary>
    ''' Column and row of the last clicked cell (from gView_CellClick); gView_MouseClick builds its
    ''' cell items from them, and a row of -1 (header click) suppresses the menu.
    ''' </summary>
    Dim cellColumn As Integer
    Dim cellRow As Integer


    ''' <summary>
    ''' Rebuilds all rows from Main.MKGPX and fills one column per entry of GridViewValues.lwSel.
    ''' Cell (i + 1, pnt) holds value i of point pnt, because column 0 is the "#" column. Painting
    ''' is suspended and column autosizing is turned off while filling. Both are restored at the
    ''' end, where columns are autosized once.
    ''' </summary>
    Public Sub UpdateGrid()

        ' Without a usable track, only the rows are cleared; the columns stay for the next load.
        If Main.BadGPXFile Or (Main.MKGPX.trk.trkseg.trkpt Is Nothing) Then
            gView.Rows.Clear()
            Exit Sub
        End If

        ' Export needs rows, so the button is only enabled once the grid is being filled.
        tsbExportCSV.Enabled = True
        ' The status-reset timer is held off so "Updating GridView" stays visible, and it is
        ' re-enabled after the grid is done.
        Main.TimerResetStatusText.Enabled = False
        Main.tsPb.Maximum = 100
        Main.tsPb.Value = 0
        Main.tsPb.Visible = True
        Main.tslblStatus.Text = "Updating GridView"
        ' Cleared again only at the end of this method; an exception part way leaves it True.
        suspend = True
        ' Used only for the fractional-second part of the time column, so the decimal point is
        ' always a dot.
        Dim oCultureInfo As CultureInfo = CultureInfo.InvariantCulture
        Dim RowNumberFormat As String
        ' WM_SETREDRAW off plus SuspendLayout and Visible = False keep the grid from repainting or
        ' laying out for each added cell; RedrawControl at the end turns painting back on.
        SuspendControl(Me.gView)
        With gView
            .SuspendLayout()
            .Visible = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            .Rows.Clear()
            'If you want to add any new colums, also take a look at SyncColSel() and ...

            Dim update As Boolean = True
            Dim val As Integer
            Dim mkList As String = ""

            If .Columns.Count = 0 Then
                .Columns.Add("-1", "#")
                .Columns(0).ToolTipText = "Log entry Number"
                update = False
            Else
                ' Resets any user sort to "#" ascending before the rows are rebuilt.
                gView.Sort(gView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

            End If

            ' Pads row numbers to one digit more than Length - 1 has, so the text in "#" sorts in
            ' numeric order. For example, 250 points gives Length - 1 = 249, so the format is
            ' "0000" and row 1 reads "0001". With 10 points or fewer no format is set, so ToString
            ' gets Nothing and prints plain numbers.
            If Main.MKGPX.trk.trkseg.trkpt.Length - 1 >= 10000 Then
                RowNumberFormat = "000000"
            ElseIf Main.MKGPX.trk.trkseg.trkpt.Length - 1 >= 1000 Then
                RowNumberFormat = "00000"
            ElseIf Main.MKGPX.trk.trkseg.trkpt.Length - 1 >= 100 Then
                RowNumberFormat = "0000"
            ElseIf Main.MKGPX.trk.trkseg.trkpt.Length - 1 >= 10 Then
                RowNumberFormat = "000"
            End If

            ' Creates every row first with only its number; the value columns are then filled
            ' column by column over all rows.
            For val = 0 To Main.MKGPX.trk.trkseg.trkpt.Length - 1
                .Rows.Add(New String() {(val + 1).ToString(RowNumberFormat)})
            Next


            ' One pass per selected value. The progress bar shows the fraction of columns done,
            ' e.g. with 4 columns it reads 0, 25, 50, 75.
            For i = 0 To GridViewValues.lwSel.Items.Count - 1
                Main.tsPb.Value = (100 / GridViewValues.lwSel.Items.Count) * i
                ' Lets the progress bar repaint and the UI respond during a long fill.
                Application.DoEvents()
                ' The item's Name is the value index. Columns are named the same way below, and
                ' gView_ColumnDisplayIndexChanged rebuilds the items with column names as keys, so
                ' the two stay interchangeable.
                val = CInt(GridViewValues.lwSel.Items.Item(i).Name)
                If update = False Then
                    Dim clm As String = Main.DataValueNames(val)
                    ' Adds a unit suffix to the header. UNIT 0 keeps the log's own units (e.g.
                    ' cm/s, "1=5cm"), 1 converts to metric and 2 to imperial; other names and
                    ' other UNIT values get no suffix.
                    Select Case clm
                        Case "Elevation", "GPS RAW", "Laser"
                            Select Case Main.UNIT
                                Case 0, 1
                                    clm = clm + "(m)"
                                Case 2
                                    clm = clm + "(ft)"
                            End Select
                        Case "Altitude"
                            Select Case Main.UNIT
                                Case 0
                                    clm = clm + "(1=5cm)"
                                Case 1
                                    clm = clm + "(m)"
                                Case 2
                                    clm = clm + "(ft)"
                            End Select

                        Case "GroundSpeed"
                            Select Case Main.UNIT
                                Case 0
                                    clm = clm + "(cm/s)"
                                Case 1
                                    If Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked = False Then
                                        clm = clm + "(km/h)"
                                    Else
                                        clm = clm + "(m/s)"
                                    End If
                                Case 2
                                    If Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked = False Then
                                        clm = clm + "(mph)"
                                    Else
                                        clm = clm + "(ft/s)"
                                    End If
                            End Select
                        Case "VerticalSpeed"
                            Select Case Main.UNIT
                                Case 0
                                    clm = clm + "(cm/s)"
                                Case 1
                                    clm = clm + "(m/s)"
                                Case 2
                                    clm = clm + "(ft/s)"
                            End Select
                        Case "BL_Temperature"
                            Select Case Main.UNIT
                                Case 0, 1
                                    clm = clm + "(°C)"
                                Case 2
                                    clm = clm + "(°F)"
                            End Select
                        Case "TargetDistance"
                            Select Case Main.UNIT
                                Case 0
                                    clm = clm + "(cm)"
                                Case 1
                                    clm = clm + "(m)"
                                Case 2
                                    clm = clm + "(ft)"
                            End Select
                    End Select
                    .Columns.Add(val.ToString, clm)
                    .Columns(.Columns.Count - 1).ToolTipText = Main.DataValueDesc(val)
                End If

                ' Fills this value for every point; the row index equals the point index here,
                ' because the rows were just added in point order.
                For pnt = 0 To Main.MKGPX.trk.trkseg.trkpt.Length - 1
                    ' Even rows are shaded first, so the red or orange colouring set by some cases
                    ' below replaces the shading on that cell.
                    If pnt Mod 2 = 0 Then
                        .Item(i + 1, pnt).Style.BackColor = Color.Lavender
                    End If

                    Select Case val
                        Case 0
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).lat
                        Case 1
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).lon
                        Case 2
                            Select Case Main.UNIT
                                Case 0, 1
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ele
                                Case 2
                                    ' Metres to feet at 3.28083 ft/m, rounded to 3 places; e.g.
                                    ' 100 m gives 328.083.
                                    .Item(i + 1, pnt).Value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(pnt).ele * 3.28083, 3)
                            End Select

                        Case 3
                            ' Appends a dot and one fractional digit to the time's default text,
                            ' formatted with the invariant culture.
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).time & Main.MKGPX.trk.trkseg.trkpt(pnt).time.ToString(".f", oCultureInfo)
                        Case 4
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).sat
                        Case 5
                            Dim alt As String = ""

                            Select Case Main.UNIT
                                Case 0
                                    ' Altimeter(0) is counted in 5 cm steps (see the "1=5cm"
                                    ' header). For example, 200 stays 200 for UNIT 0, gives 200 *
                                    ' 5 / 100 = 10 m for UNIT 1, and gives 200 * 5 * 0.0328083 =
                                    ' 32.808 ft for UNIT 2.
                                    alt = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter(0)
                                Case 1
                                    alt = CDbl(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter(0)) * 5 / 100.0
                                Case 2
                                    alt = Math.Round(CDbl(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter(0)) * 5 * 0.0328083, 3)
                            End Select

                            ' A second altimeter entry is appended unconverted after a comma.
                            If Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter.Length > 1 Then
                                .Item(i + 1, pnt).Value = alt & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter(1)
                            Else
                                .Item(i + 1, pnt).Value = alt
                            End If
                        Case 6
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Variometer
                        Case 7
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Course
                        Case 8
                            ' GroundSpeed is in cm/s. For 1000 it shows 1000 (UNIT 0), 36 km/h or
                            ' 10 m/s (UNIT 1), and 22.36936 mph or about 32.81 ft/s (UNIT 2,
                            ' dividing by about 30.48 cm per foot); the alternate-unit menu item
                            ' picks between each pair.
                            Select Case Main.UNIT
                                Case 0
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GroundSpeed
                                Case 1
                                    If Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked = False Then
                                        .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GroundSpeed * 3.6 / 100.0
                                    Else
                                        .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GroundSpeed / 100.0
                                    End If
                                Case 2
                                    If Main.UseAlternateGroundSpeedUnitToolStripMenuItem.Checked = False Then
                                        .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GroundSpeed * 2.236936 / 100.0
                                    Else
                                        .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GroundSpeed / 30.47999902464003
                                    End If
                            End Select

                        Case 9
                            ' VerticalSpeed is in cm/s; e.g. 150 gives 1.5 m/s for UNIT 1 and
                            ' 4.92126 ft/s for UNIT 2.
                            Select Case Main.UNIT
                                Case 0
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.VerticalSpeed
                                Case 1
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.VerticalSpeed / 100
                                Case 2
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.VerticalSpeed * 0.0328084
                            End Select

                        Case 10
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FlightTime
                        Case 11
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Voltage
                        Case 12
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Current
                        Case 13
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Capacity
                        Case 14
                            ' Computed rather than read: the product of the point's Voltage and
                            ' Current.
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Voltage * Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Current
                        Case 15
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RCQuality
                        Case 16
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RCRSSI
                        Case 17
                            ' Logs with more than two compass entries show four of them, others
                            ' show the first two.
                            If (Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass.Length > 2) Then
                                .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(1) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(2) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(3)
                            Else
                                .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(1)
                            End If
                        Case 18
                            .Item(i + 1, pnt).Value = Convert.ToDouble(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NickAngle)
                        Case 19
                            .Item(i + 1, pnt).Value = Convert.ToDouble(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RollAngle)
                        Case 20
                            ' An empty MagnetField is shown as "N/A" instead of a blank cell.
                            If Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MagnetField = "" Then
                                .Item(i + 1, pnt).Value = "N/A"
                            Else
                                .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MagnetField
                            End If


                        Case 21
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MagnetInclination(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MagnetInclination(1)
                        Case 22
                            ' Joins the first motorcount motor currents with commas, e.g.
                            ' "a,b,c,d" for 4 motors. mkList starts empty because it is reset
                            ' after every point at the end of this loop; a motorcount of 0 shows
                            ' "N/A".
                            For ma = 0 To Main.motorcount - 1
                                mkList = mkList & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MotorCurrent(ma)
                                If ma < Main.motorcount - 1 Then
                                    mkList = mkList & ","
                                End If
                            Next
                            If Main.motorcount = 0 Then
                                .Item(i + 1, pnt).Value = "N/A"
                            Else
                                .Item(i + 1, pnt).Value = mkList
                            End If
                        Case 23
                            For ma = 0 To Main.motorcount - 1
                                Select Case Main.UNIT
                                    Case 0, 1
                                        mkList = mkList & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.BL_Temperature(ma)
                                    Case 2
                                        ' Celsius to Fahrenheit as 1.8 * C + 32, e.g. 25 gives 77.
                                        ' The arithmetic is done before the & concatenation.
                                        mkList = mkList & (1.8 * Main.MKGPX.trk.trkseg.trkpt(pnt).ext.BL_Temperature(ma)) + 32
                                End Select

                                If ma < Main.motorcount - 1 Then
                                    mkList = mkList & ","

                                End If
                            Next
                            If Main.motorcount = 0 Then
                                .Item(i + 1, pnt).Value = "N/A"
                            Else
                                .Item(i + 1, pnt).Value = mkList
                            End If
                        Case 24
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.AvailableMotorPower
                        Case 25
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FC_I2C_ErrorCounter
                        Case 26
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.AnalogInputs(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.AnalogInputs(1) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.AnalogInputs(2) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.AnalogInputs(3)
                        Case 27
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag
                        Case 28
                            Dim lineData As String = ""
                            ' NCFlag is hex text such as "0x.."; replacing "0x" with "&H" lets
                            ' CInt parse it. Each ErrorCodesBits mask found in it adds the
                            ' matching NCFlagsStrings text, and bit 3 turns the cell orange.
                            For bit As Integer = 0 To Main.ErrorCodesBits.Length - 1
                                If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(bit)) = Main.ErrorCodesBits(bit) Then
                                    lineData = lineData & Main.NCFlagsStrings(bit) & ", "
                                    If bit = 3 Then .Item(i + 1, pnt).Style.BackColor = Color.Orange
                                End If
                            Next

                            ' Cuts the trailing ", " from the list. When no flag matches, the cell
                            ' stays empty.
                            If Not lineData = "" Then
                                .Item(i + 1, pnt).Value = lineData.Substring(0, lineData.Length - 2)
                            End If
                        Case 29
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Servo(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Servo(1) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Servo(2)
                        Case 30
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.WP(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.WP(1) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.WP(2) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.WP(3)
                        Case 31
                            ' Shows both raw FCFlags2 words. The cell turns red if the first word
                            ' has bit 4 or 5 of ErrorCodesBits set, or the second word has bit 2
                            ' set.
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0) & "," & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1)
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(4)) = Main.ErrorCodesBits(4) Then
                                .Item(i + 1, pnt).Style.BackColor = Color.Red
                            End If
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(5)) = Main.ErrorCodesBits(5) Then
                                .Item(i + 1, pnt).Style.BackColor = Color.Red
                            End If
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then
                                .Item(i + 1, pnt).Style.BackColor = Color.Red
                            End If
                        Case 32
                            Dim lineData As String = ""
                            ' Names set bits of the first word from FCFlagsStrings and of the
                            ' second from FCFlagsStrings2, with the same red bits as the raw
                            ' column; both lists go into one string.
                            For bit As Integer = 0 To Main.ErrorCodesBits.Length - 1
                                If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(bit)) = Main.ErrorCodesBits(bit) Then
                                    lineData = lineData & Main.FCFlagsStrings(bit) & ", "
                                    If bit = 4 Or bit = 5 Then .Item(i + 1, pnt).Style.BackColor = Color.Red
                                End If
                            Next

                            For bit As Integer = 0 To Main.ErrorCodesBits.Length - 1
                                If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(bit)) = Main.ErrorCodesBits(bit) Then
                                    lineData = lineData & Main.FCFlagsStrings2(bit) & ", "
                                    If bit = 2 Then .Item(i + 1, pnt).Style.BackColor = Color.Red
                                End If
                            Next

                            If Not lineData = "" Then
                                .Item(i + 1, pnt).Value = lineData.Substring(0, lineData.Length - 2)
                            End If
                        Case 33
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode
                            ' Any code other than the text "000" marks the cell red.
                            If Not Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode = "000" Then .Item(i + 1, pnt).Style.BackColor = Color.Red
                        Case 34
                            If Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode = "000" Then
                                ' "000" shows the first navi error text.
                                .Item(i + 1, pnt).Value = Main.ErrorCodesNaviStrings(0)
                            Else
                                ' A non-zero code indexes the navi error text directly, e.g. "005"
                                ' shows ErrorCodesNaviStrings(5); a code without a text leaves the cell empty.
                                If CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode) < Main.ErrorCodesNaviStrings.Length Then .Item(i + 1, pnt).Value = Main.ErrorCodesNaviStrings(CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode))
                                .Item(i + 1, pnt).Style.BackColor = Color.Red
                            End If
                        Case 35
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.TargetBearing
                        Case 36
                            ' TargetDistance is in cm; e.g. 2500 gives 25 m for UNIT 1 and 82.02
                            ' ft for UNIT 2 (rounded to 2 places).
                            Select Case Main.UNIT
                                Case 0
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.TargetDistance
                                Case 1
                                    .Item(i + 1, pnt).Value = CDbl(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.TargetDistance) / 100.0
                                Case 2
                                    .Item(i + 1, pnt).Value = Math.Round(CDbl(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.TargetDistance) * 0.0328083, 2)
                            End Select

                        Case 37
                            ' Reset here because this case does not rely on the per-point reset;
                            ' every stick value of the point is joined with commas.
                            mkList = ""
                            For ma = 0 To Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RCSticks.Length - 1
                                mkList = mkList & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RCSticks(ma)
                                If ma < Main.MKGPX.trk.trkseg.trkpt(pnt).ext.RCSticks.Length - 1 Then
                                    mkList = mkList & ","
                                End If
                            Next
                            .Item(i + 1, pnt).Value = mkList
                        Case 38
                            mkList = ""
                            For ma = 0 To Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSSticks.Length - 1
                                mkList = mkList & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSSticks(ma)
                                If ma < Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSSticks.Length - 1 Then
                                    mkList = mkList & ","
                                End If
                            Next
                            .Item(i + 1, pnt).Value = mkList
                        Case 39
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Speak
                        Case 40
                            ' The Speak code is used directly as an index into SpeakStrings.
                            .Item(i + 1, pnt).Value = Main.SpeakStrings(CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Speak))
                        Case 41
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FC_SPI_ErrorCounter
                        Case 42
                            mkList = ""
                            ' MotorNOK may hold fewer entries than motorcount; the loop stops at
                            ' the first missing one, and if none exist the cell shows "N/A".
                            For ma = 0 To Main.motorcount - 1
                                'Check, if we have these functions in our logfile
                                If Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MotorNOK.Length - 1 >= ma Then
                                    mkList = mkList & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.MotorNOK(ma)
                                    If ma < Main.motorcount - 1 Then
                                        mkList = mkList & ","
                                    End If
                                Else
                                    Exit For

                                End If
                            Next

                            If mkList = "" Then mkList = "N/A"
                            .Item(i + 1, pnt).Value = mkList
                        Case 43
                            Select Case Main.UNIT
                                Case 0, 1
                                    .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ele_raw
                                Case 2
                                    ' Same metres-to-feet conversion as the elevation column.
                                    .Item(i + 1, pnt).Value = Math.Round(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ele_raw * 3.28083, 3)
                            End Select
                        Case 44
                            .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ShutterCnt
                        Case 45
                            ' Shown as raw text; an empty GPSInfo shows "N/A".
                            If Not Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSInfo = "" Then
                                .Item(i + 1, pnt).Value = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSInfo
                            Else
                                .Item(i + 1, pnt).Value = "N/A"
                            End If
                        Case 46
                            If Not Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSInfo = "" Then
                                ' GPSInfo is expected as three comma fields. Field 2 is a number
                                ' whose ErrorCodesBits 0 to 4 name GPSData_Flags, joined with "/".
                                ' Field 3 indexes GPSData_SatFix. Any other field count leaves the
                                ' cell empty.
                                Dim gpsdata As String() = Main.MKGPX.trk.trkseg.trkpt(pnt).ext.GPSInfo.Split(","c)
                                If gpsdata.Length = 3 Then
                                    Dim gpsflags As String = ""
                                    Dim flagSeparator As String = ""
                                    If (CLng(gpsdata(1)) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then
                                        gpsflags = Main.GPSData_Flags(0)
                                        flagSeparator = "/"
                                    End If
                                    If (CLng(gpsdata(1)) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then
                                        gpsflags = gpsflags & flagSeparator & Main.GPSData_Flags(1)
                                        flagSeparator = "/"
                                    End If
                                    If (CLng(gpsdata(1)) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then
                                        gpsflags = gpsflags & flagSeparator & Main.GPSData_Flags(2)
                                        flagSeparator = "/"
                                    End If
                                    If (CLng(gpsdata(1)) And Main.ErrorCodesBits(3)) = Main.ErrorCodesBits(3) Then
                                        gpsflags = gpsflags & flagSeparator & Main.GPSData_Flags(3)
                                        flagSeparator = "/"
                                    End If
                                    If (CLng(gpsdata(1)) And Main.ErrorCodesBits(4)) = Main.ErrorCodesBits(4) Then
                                        gpsflags = gpsflags & flagSeparator & Main.GPSData_Flags(4)
                                    End If
                                    .Item(i + 1, pnt).Value = gpsdata(0) & ", " & gpsflags & ", " & Main.GPSData_SatFix(CInt(gpsdata(2)))
                                End If
                            Else
                                .Item(i + 1, pnt).Value = "N/A"
                            End If
                        Case 47
                            Dim laser As String = ""
                            ' UNIT 0 and 1 show the raw laser value; UNIT 2 converts metres to
                            ' feet, rounded to 3 places.
                            Select Case Main.UNIT
                                Case 0
                                    laser = CStr(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Laser)
                                Case 1
                                    laser = CStr(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Laser)
                                Case 2
                                    laser = CStr(Math.Round(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Laser * 3.28083, 3))

                            End Select
                            .Item(i + 1, pnt).Value = laser

                    End Select
                    ' Clears the list shared by the motor columns, so each point starts with an
                    ' empty string.
                    mkList = ""

                Next

            Next i
            ' Keeps the row numbers in view when scrolling sideways.
            .Columns(0).Frozen = True
            ' Columns are sized to their content once, now that all cells are filled.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .Visible = True
            .ResumeLayout()

        End With
        ' Turns WM_SETREDRAW back on and forces a full repaint, since re-enabling redraw alone
        ' does not repaint.
        RedrawControl(Me.gView, True)
        Main.TimerResetStatusText.Enabled = True
        suspend = False
    End Sub
    ''' <summary>
    ''' Opens the value picker whose lwSel list drives the columns built by UpdateGrid.
    ''' </summary>
    Private Sub tsbGridViewProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbGridViewProperties.Click
        GridViewValues.Show()
    End Sub

    Private Sub GridView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The close is cancelled and the form hidden so the instance and its grid survive and can
        ' be shown again; application exit and Windows shutdown close it.
        If e.CloseReason = CloseReason.ApplicationExitCall Or e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        e.Cancel = True
        Me.Visible = False
    End Sub

    Private Sub GridView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' Stores the form's position and size in Main on every move or resize; a minimized window's
    ''' position and size are not stored.
    ''' </summary>
    Private Sub GridView_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        If Me.WindowState <> FormWindowState.Minimized Then
            Main.MKGridPos = Me.Location
            Main.MKGridSiz = Me.Size
        End If
    End Sub

    ''' <summary>
    ''' Remembers the clicked cell for the context menu built in gView_MouseClick.
    ''' </summary>
    Private Sub gView_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gView.CellClick
        cellColumn = e.ColumnIndex
        cellRow = e.RowIndex

    End Sub

    ''' <summary>
    ''' After the user drags a column, lwSel is rebuilt in on-screen column order, skipping display
    ''' index 0. Each item gets the column's Name as key and image key and its HeaderText as text,
    ''' so the next UpdateGrid lists the values in the new order.
    ''' </summary>
    Private Sub gView_ColumnDisplayIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles gView.ColumnDisplayIndexChanged

        If dgfired = True Then
            dgfired = False
            With gView
                GridViewValues.lwSel.Items.Clear()
                For i = 1 To .Columns.Count - 1
                    For Each dgc As DataGridViewColumn In .Columns
                        If dgc.DisplayIndex = i Then
                            GridViewValues.lwSel.Items.Add(dgc.Name, dgc.HeaderText, dgc.Name)
                        End If
                    Next
                Next
            End With
        Else
            dgfired = True
        End If

    End Sub


    Private Sub gView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gView.KeyDown

    End Sub
    ''' <summary>
    ''' Shift-selection by keyboard is handled like a mouse selection; gView_MouseUp does not read
    ''' its event arguments, so Nothing is passed.
    ''' </summary>
    Private Sub gView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gView.KeyUp
        If e.Shift = True Then
            e.Handled = True
            gView_MouseUp(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens a copy menu on right-click over a selected row. Row items are tagged "R" (no header),
    ''' "RT" (with header) and, for a single row, "RSP" (waypoint text);
    ''' ContextMenuStrip1_ItemClicked acts on these tags.
    ''' </summary>
    Private Sub gView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gView.MouseClick
        If gView.SelectedRows.Count = 0 Then Exit Sub

        If (cellRow) < 0 Then Exit Sub
        If e.Button <> MouseButtons.Right Then Exit Sub
        ContextMenuStrip1.Items.Clear()

        ContextMenuStrip1.Items.Add("Copy to Clipboard...").Enabled = False
        If gView.SelectedRows.Count > 1 Then
            ' SelectedRows lists rows in selection order, so the first and last entries are
            ' compared to print the range lowest first, as 1-based row numbers.
            If gView.SelectedRows.Item(0).Index > gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index Then
                ContextMenuStrip1.Items.Add(">Rows " & gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index + 1 & " - " & gView.SelectedRows.Item(0).Index + 1).Tag = "R"
                ContextMenuStrip1.Items.Add(">Rows " & gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index + 1 & " - " & gView.SelectedRows.Item(0).Index + 1 & " with Title").Tag = "RT"
            Else
                ContextMenuStrip1.Items.Add(">Rows " & gView.SelectedRows.Item(0).Index + 1 & " - " & gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index + 1).Tag = "R"
                ContextMenuStrip1.Items.Add(">Rows " & gView.SelectedRows.Item(0).Index + 1 & " - " & gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index + 1 & " with Title").Tag = "RT"
            End If
        Else
            ContextMenuStrip1.Items.Add(">Row " & cellRow + 1).Tag = "R"
            ContextMenuStrip1.Items.Add(">Row " & cellRow + 1 & " with Title").Tag = "RT"
            ContextMenuStrip1.Items.Add(">Row " & cellRow + 1 & " as single point").Tag = "RSP"
        End If
        ' These two items have no Tag, so clicking them copies their own text; an empty cell gives
        ' an empty item.
        ContextMenuStrip1.Items.Add(CStr(gView.Item(cellColumn, cellRow).Value))
        ContextMenuStrip1.Items.Add(gView.Columns.Item(cellColumn).HeaderText & ": " & gView.Item(cellColumn, cellRow).Value)
        ContextMenuStrip1.Show(MousePosition.X, MousePosition.Y)
    End Sub


    ''' <summary>
    ''' Row-index range of the current multi-row selection, lowest first; both are 0 when one row or
    ''' none is selected. tsbExportCSV_Click reads 0/0 as "export everything".
    ''' </summary>
    Public firstselected As Long
    Public lastselected As Long
    ''' <summary>
    ''' Restarting a timer (Enabled False then True) restarts its interval, so rapid selection
    ''' changes lead to a single redraw. A new multi-row range clears multiSelected, which triggers
    ''' one restart. Returning to a single row restarts the timers once more and clears the flag.
    ''' The player is updated on every call.
    ''' </summary>
    Private Sub gView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gView.MouseUp
        If gView.SelectedRows.Count > 1 Then
            If firstselected <> gView.SelectedRows.Item(0).Index Or lastselected <> gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index Then
                multiSelected = False
            End If

            firstselected = gView.SelectedRows.Item(0).Index
            lastselected = gView.SelectedRows.Item(gView.SelectedRows.Count - 1).Index
            ' Swaps the ends when the selection was made upward, so firstselected is always the
            ' lower row index.
            If firstselected > lastselected Then
                firstselected = lastselected
                lastselected = gView.SelectedRows.Item(0).Index
            End If

            If multiSelected = False Then
                TimerRedrawViews.Enabled = False
                TimerRedrawViews.Enabled = True

                Main.TimerRedrawFlightSummary.Enabled = False
                Main.TimerRedrawFlightSummary.Enabled = True
            End If

            multiSelected = True
        Else

            firstselected = 0
            lastselected = 0

            If multiSelected Then
                TimerRedrawViews.Enabled = False
                TimerRedrawViews.Enabled = True

                Main.TimerRedrawFlightSummary.Enabled = False
                Main.TimerRedrawFlightSummary.Enabled = True
                multiSelected = False
            End If

        End If

        Player.UpdatePlayer()
    End Sub

    ''' <summary>
    ''' Pushes the first selected row to Main.SyncTime at most once per 0.2 s (2,000,000 ticks of
    ''' 100 ns). Selection changes made while the grid is not focused, such as ones set by code, are
    ''' not pushed.
    ''' </summary>
    Private Sub gView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gView.SelectionChanged
        If gView.SelectedRows.Count = 0 Then Exit Sub
        If gView.Focused = False Then Exit Sub
        If (Now.Ticks - lastsync) < 2000000 Then Exit Sub
        lastsync = Now.Ticks

        Main.SyncTime(Me) = gView.SelectedRows.Item(0).Index
    End Sub

    ''' <summary>
    ''' During Main's loading the grid is not built on show.
    ''' </summary>
    Private Sub GridView_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Main.isLoading = True Then Exit Sub

        Me.UpdateGrid()
    End Sub

    ''' <summary>
    ''' Writes the grid as text in grid row order (including any user sort), either the selected
    ''' range or all rows. Fields are separated by the current culture's list separator, and every
    ''' line, the header line included, ends with one. A value containing the separator is wrapped
    ''' in double quotes, e.g. with ";" the value 1;2 is written as "1;2";. Empty cells give empty
    ''' fields.
    ''' </summary>
    Private Sub tsbExportCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExportCSV.Click

        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            Dim fs As FileStream = Nothing
            Dim sw As StreamWriter = Nothing

            Try
                Dim start, ende As Integer
                ' A range counts when either end is non-zero; otherwise every point is exported.
                If (Not firstselected = 0) Or Not lastselected = 0 Then
                    start = firstselected
                    ende = lastselected
                Else
                    start = 0
                    ende = Main.MKGPX.trk.trkseg.trkpt.Length - 1
                End If
                ' The proposed name is the log's own with ".csv" for its extension, whatever the
                ' case of ".gpx".
                SaveFileDialog1.FileName = IO.Path.ChangeExtension(Main.CurrentGPXFile, ".csv")
                ' Cancelling the dialog leaves without creating a file.
                If SaveFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Dim delim As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
                fs = New FileStream(SaveFileDialog1.FileName, FileMode.Create, FileAccess.Write)
                sw = New StreamWriter(fs)
                Dim LineString As String = ""
                For i = 0 To gView.ColumnCount - 1
                    If gView.Columns.Item(i).HeaderText.Contains(delim) Then
                        LineString = LineString & Chr(34) & gView.Columns.Item(i).HeaderText & Chr(34) & delim
                    Else
                        LineString = LineString & gView.Columns.Item(i).HeaderText & delim
                    End If
                Next
                sw.WriteLine(LineString)
                LineString = ""

                For line = start To ende
                    For column = 0 To gView.ColumnCount - 1

                        If Not gView.Item(column, line).Value Is Nothing Then
                            If gView.Item(column, line).Value.ToString.Contains(delim) Then
                                LineString = LineString & Chr(34) & gView.Item(column, line).Value & Chr(34) & delim
                            Else
                                LineString = LineString & gView.Item(column, line).Value & delim

                            End If
                        Else
                            LineString = LineString & delim
                        End If
                    Next
                    sw.WriteLine(LineString)
                    LineString = ""
                Next

                sw.Close()
                fs.Close()

            Catch ex As Exception
                If sw IsNot Nothing Then sw.Close()
                If fs IsNot Nothing Then fs.Close()

                MsgBox("Error trying to write .csv file:" & vbCrLf & ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Untagged items copy their own text. The waypoint text uses the INI-like layout below, with a
    ''' Name of the 1-based row index padded to 9 digits (row index 41 gives "000000042"). Altitude
    ''' is Altimeter(0) converted to metres whatever UNIT is. Any exception, such as a clipboard
    ''' failure, is swallowed.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            If e.ClickedItem.Tag = "R" Then
                gView.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
                Clipboard.SetDataObject(gView.GetClipboardContent())
            ElseIf e.ClickedItem.Tag = "RT" Then
                gView.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                Clipboard.SetDataObject(gView.GetClipboardContent())
            ElseIf e.ClickedItem.Tag = "RSP" Then

                Dim waypointText As String = ""
                ' The point is the one in the row's "#" column, also when the grid is sorted.
                Dim pnt As Integer = CInt(gView.SelectedRows.Item(0).Cells(0).Value) - 1
                waypointText = "[General]" & vbCrLf
                waypointText = waypointText & "Name=" & StrDup(9 - (gView.SelectedRows.Item(0).Index + 1).ToString.Length, "0") & gView.SelectedRows.Item(0).Index + 1 & vbCrLf
                waypointText = waypointText & "FileVersion=3" & vbCrLf
                waypointText = waypointText & "NumberOfWaypoints=1" & vbCrLf
                waypointText = waypointText & "[Point1]" & vbCrLf
                waypointText = waypointText & "Latitude=" & Main.MKGPX.trk.trkseg.trkpt(pnt).lat & vbCrLf
                waypointText = waypointText & "Longitude=" & Main.MKGPX.trk.trkseg.trkpt(pnt).lon & vbCrLf
                waypointText = waypointText & "Radius=3" & vbCrLf
                waypointText = waypointText & "Altitude=" & CDbl(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Altimeter(0)) * 5 / 100.0 & vbCrLf
                waypointText = waypointText & "ClimbRate=255" & vbCrLf
                waypointText = waypointText & "DelayTime=2" & vbCrLf
                waypointText = waypointText & "WP_Event_Channel_Value=0" & vbCrLf
                ' Heading takes the fourth compass entry when there are more than two, otherwise
                ' the first, matching the compass column's layout.
                If Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass.Length > 2 Then
                    waypointText = waypointText & "Heading=" & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(3) & vbCrLf
                Else
                    waypointText = waypointText & "Heading=" & Main.MKGPX.trk.trkseg.trkpt(pnt).ext.Compass(0) & vbCrLf
                End If
                waypointText = waypointText & "Speed=50" & vbCrLf
                waypointText = waypointText & "CAM-Nick=0" & vbCrLf
                waypointText = waypointText & "Type=1" & vbCrLf
                waypointText = waypointText & "Prefix=SPT" & vbCrLf
                Clipboard.SetText(waypointText)
            Else
                Clipboard.SetText(e.ClickedItem.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One-shot: the timer disables itself, so each restart from gView_MouseUp leads to a single
    ''' redraw. Visible, non-minimized graph views and the map are redrawn and synced.
    ''' GraphViewFlags is always updated.
    ''' </summary>
    Private Sub TimerRedrawViews_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRedrawViews.Tick
        TimerRedrawViews.Enabled = False
        For i As Integer = 0 To Main._graphView.Length - 1
            If Main._graphView(i).Visible = True And Not Main._graphView(i).WindowState = FormWindowState.Minimized Then
                Main._graphView(i).UpdateGraph(True, True, False)
                Main._graphView(i).SyncTime()
            End If
        Next
        If Map.Visible = True And Not Map.WindowState = FormWindowState.Minimized Then
            Map.FullMapDrawn = False
            Map.UpdatePos()
        End If

        GraphViewFlags.UpdateGraph(False, False, False)
        GraphViewFlags.SyncTime()

    End Sub

    ''' <summary>
    ''' Stops the control from repainting until RedrawControl is called with the same control.
    ''' </summary>
    Public Sub SuspendControl(ByVal this As Control)

        ' Stop repainting
        SendMessage(this.Handle, WM_SETREDRAW, 0, 0)

    End Sub

    ''' <summary>
    ''' Re-enables repainting; with refresh True the control is also repainted at once, since the
    ''' changes made while suspended were not drawn.
    ''' </summary>
    Public Sub RedrawControl(ByVal this As Control, ByVal refresh As Boolean)

        ' Restart repainting from this point
        SendMessage(this.Handle, WM_SETREDRAW, 1, 0)

        If refresh Then

            this.Refresh()

        End If

    End Sub

End Class
