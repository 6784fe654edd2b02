''' <summary>Helpers of the view tests: the sample flight opened from the log folder, mouse input.</summary>
Module ViewHelpers
    ''' <summary>Starts the program on the sample log folder and opens flight.GPX from its tree.</summary>
    Public Sub OpenFlight()
        ' LogFolderIni gives the program the sample logs folder, and selecting the tree node opens
        ' the file as a user's click in the tree would.
        AppHost.Start(LogFolderIni())
        Ui(Sub() Forms.Main.TVLog.SelectedNode = Node("flight.GPX"))
    End Sub

    ''' <summary>Sends a mouse event (Down, Move, Up, Click) to a control as the pointer gives it.</summary>
    Public Sub Mouse(c As Control, what As String, x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left)
        ' Calls the control's OnMouse handler by name through Call_, so its event handlers run as
        ' they would for pointer input. The click count is 1 and the wheel delta 0.
        Call_(c, "OnMouse" & what, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    ''' <summary>Clicks item i of a menu strip as the pointer does: the strip tells its ItemClicked.</summary>
    Public Sub Click(strip As ToolStrip, i As Integer)
        ' Raising ItemClicked on the strip runs the item's handler the way a pointer click does,
        ' without the menu having to be shown.
        Call_(strip, "OnItemClicked", New ToolStripItemClickedEventArgs(strip.Items(i)))
    End Sub

    ''' <summary>
    ''' Selects the grid's rows first to last with the mouse (none for last -1) and lets the views
    ''' redraw for it.
    ''' </summary>
    Public Sub SelectRows(first As Integer, last As Integer)
        Ui(Sub()
               Dim g As DataGridView = Forms.GridView.gView
               ' Cleared first so rows left selected by an earlier call do not widen the range.
               g.ClearSelection()
               ' When last is -1 the loop never runs, leaving no row selected.
               For r = first To last
                   g.Rows(r).Selected = True
               Next
               ' Mouse up is what hands the selection to the other views. The point 50,50 only
               ' needs to fall inside the grid.
               Mouse(g, "Up", 50, 50)
           End Sub)
        Pause()
    End Sub

    ''' <summary>Lets the program's timers run out, e.g. the 200 ms redraw after a selection.</summary>
    Public Sub Pause(Optional ms As Integer = 700)
        ' Sleeps on the test thread so timers can expire, then runs DoEvents through Ui so the
        ' messages queued meanwhile are handled. The default 700 ms covers the 200 ms redraw.
        Threading.Thread.Sleep(ms)
        Ui(Sub() Application.DoEvents())
    End Sub

    ''' <summary>The grid's cell text of row and the column whose header starts with header.</summary>
    Public Function Cell(row As Integer, header As String) As String
        Return Ui(Function()
                      Dim g As DataGridView = Forms.GridView.gView
                      ' Matches headers by prefix, so callers can leave off a unit suffix, as with
                      ' Latitude. First throws when no header matches, which fails the test at
                      ' once.
                      Return CStr(g.Rows(row).Cells(g.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText.StartsWith(header)).Index).Value)
                  End Function)
    End Function
End Module

''' <summary>GridView: the rows, Select rows, Export .csv, the context menu and a multi-row selection.</summary>
Public Class GridViewTests
    Public Sub New()
        ' Every grid test starts with flight.GPX open and the grid shown in its default columns.
        OpenFlight()
        Ui(Sub() Forms.Main.tsbOpenGridView.PerformClick())
    End Sub

    <Fact>
    Public Sub GridShowsTheTrackPointsInTheColumnsChosenInSelectRows()
        ' One row per track point.
        Assert.Equal(40, Ui(Function() Forms.GridView.gView.Rows.Count))
        ' The # column is 1-based and zero-padded to three digits, so index 0 reads 001.
        Assert.Equal("001", Cell(0, "#"))
        ' Latitude carries an explicit sign and 7 decimals.
        Assert.Equal("+48.1379427", Cell(5, "Latitude"))
        ' By default the grid shows # plus one column per data value name.
        Assert.Equal(Ui(Function() Forms.Main.DataValueNames.Length) + 1, Ui(Function() Forms.GridView.gView.Columns.Count))

        Ui(Sub() Forms.GridView.tsbGridViewProperties.PerformClick())
        Ui(Sub()
               Dim v As GridViewValues = Forms.GridViewValues
               Assert.True(v.Visible)
               ' btnNone empties the chosen list, so only the three columns added next follow #.
               v.btnNone.PerformClick()
               For Each name In {"Voltage", "Time", "Latitude"}
                   v.lwAvail.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name).Selected = True
                   v.btnAdd.PerformClick()
               Next
               v.OK_Button.PerformClick()
               Assert.False(v.Visible)
           End Sub)
        ' The columns follow the order they were added in, not the order of the available list.
        Assert.Equal("#,Voltage,Time,Latitude", Ui(Function() String.Join(",", Forms.GridView.gView.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))))
        Assert.Equal("16.4", Cell(5, "Voltage"))
        Ui(Sub()
               Forms.GridView.tsbGridViewProperties.PerformClick()
               Forms.GridViewValues.btnAll.PerformClick()
               Forms.GridViewValues.OK_Button.PerformClick()
           End Sub)
        ' btnAll gives 49 columns, # included.
        Assert.Equal(49, Ui(Function() Forms.GridView.gView.Columns.Count))
    End Sub

    ''' <summary>Export .csv, accepting the file name the dialog proposes; returns the file's lines.</summary>
    Private Function Export() As String()
        ' The dialog proposes flight.csv in the log's own GPX folder. An old file is deleted so
        ' the lines read below can only come from this export.
        Dim csv As String = Path.Combine(AppHost.Dir, "logs", "20140619", "GPX", "flight.csv")
        If File.Exists(csv) Then File.Delete(csv)
        Dim dlg As SaveFileDialog = Ui(Function() Forms.GridView.SaveFileDialog1)
        ' The answer checks the name the dialog proposes and then presses its Open/Save button.
        WhenShown(dlg, Sub() Forms.GridView.tsbExportCSV.PerformClick(),
                  Function(f)
                      Assert.Equal("flight.csv", CType(Call_(dlg, "fileNameComboBox"), ComboBox).Text)
                      Call_(dlg, "OnClickOpenSaveButton", dlg, EventArgs.Empty)
                      Return False
                  End Function)
        Return File.ReadAllLines(csv)
    End Function

    <Fact>
    Public Sub ExportCsvWritesTheGridBesideTheLog()
        Dim lines As String() = Export()
        ' A header line plus 40 rows.
        Assert.Equal(41, lines.Length)
        Assert.StartsWith("#,Latitude,Longitude,Elevation(m),Time,Sat,Altitude(m),", lines(0))
        ' Row index 5 as the grid shows it. The time is written month/day/year with tenths of
        ' seconds.
        Assert.StartsWith("006,+48.1379427,+11.5759706,533.9,06/19/2014 13:47:07.3,11,14.25,", lines(6))
        ' The export must leave no message at all.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub CsvQuotesFieldsHoldingTheDelimiterAndKeepsTheSelectedRange()
        ' Indexes 10-20 are 11 rows, numbered 011 to 021.
        SelectRows(10, 20)
        Dim lines As String() = Export()
        ' The header plus 11 selected rows gives 12 lines.
        Assert.Equal(12, lines.Length)
        Assert.StartsWith("011,", lines(1))
        Assert.StartsWith("021,", lines(11))
        ' The Compass value of the first exported row appears wrapped in double quotes.
        Assert.Contains(",""" & Cell(10, "Compass") & """,", lines(1))
        ' An empty value stays an empty field between two commas.
        Assert.Contains(",0,,000,", lines(1))
        ' Every line, the header included, ends with the delimiter.
        Assert.True(lines.All(Function(l) l.EndsWith(",")))
        SelectRows(0, 4)
        ' Rows 0-4: the header plus 5 lines.
        Assert.Equal(6, Export().Length)
        ' Clears the range so it does not carry into later tests in this process.
        SelectRows(0, -1)
    End Sub

    <Fact>
    Public Sub GridConvertsTheRawValuesToTheChosenUnits()
        ' Switches the units, then joins header=value of row index 5 for each prefix, so one
        ' string shows both the unit each header names and the converted value.
        Dim row = Function(unit As ToolStripMenuItem) As String
                      Ui(Sub() unit.PerformClick())
                      Return String.Join(" ", {"Elevation", "Altitude", "GroundSpeed", "VerticalSpeed", "BL_Temperature", "TargetDistance", "GPS RAW", "Laser"}.Select(
                                         Function(h) Ui(Function() Forms.GridView.gView.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText.StartsWith(h)).HeaderText) & "=" & Cell(5, h)))
                  End Function
        ' Raw altitude counts 5 cm steps: 285 × 5 cm = 14.25 m, as the Laser column shows. Ground
        ' speed 816 and vertical speed 111 are in cm/s.
        Assert.Equal("Elevation(m)=533.9 Altitude(1=5cm)=285 GroundSpeed(cm/s)=816 VerticalSpeed(cm/s)=111 BL_Temperature(°C)=29,30,28,31 TargetDistance(cm)=352 GPS RAW(m)=532.8 Laser(m)=14.25",
                     row(Ui(Function() Forms.Main.RAWToolStripMenuItem)))
        ' Imperial: 14.25 m is 46.752 ft, 8.16 m/s is about 18.2534 mph, and 29 °C is 84.2 °F.
        Assert.Equal("Elevation(ft)=1751.635 Altitude(ft)=46.752 GroundSpeed(mph)=18.25339776 VerticalSpeed(ft/s)=3.6417324 BL_Temperature(°F)=84.2,86,82.4,87.8 TargetDistance(ft)=11.55 GPS RAW(ft)=1748.026 Laser(ft)=46.752",
                     row(Ui(Function() Forms.Main.INCHToolStripMenuItem)))
        ' Metric: 816 cm/s × 0.036 = 29.376 km/h, 111 cm/s = 1.11 m/s, and 352 cm = 3.52 m.
        Assert.Equal("Elevation(m)=533.9 Altitude(m)=14.25 GroundSpeed(km/h)=29.376 VerticalSpeed(m/s)=1.11 BL_Temperature(°C)=29,30,28,31 TargetDistance(m)=3.52 GPS RAW(m)=532.8 Laser(m)=14.25",
                     row(Ui(Function() Forms.Main.METRICToolStripMenuItem)))
    End Sub

    <Fact>
    Public Sub ContextMenuCopiesRowsRowsWithTitleARowAsWaypointAndACell()
        ' Selects one row, clicks cell (col, row) and right-clicks, then returns the menu's
        ' captions joined by |. The cell click decides what the last two items offer.
        Dim menu = Function(row As Integer, col As Integer) Ui(Function()
                                                                  Dim g As DataGridView = Forms.GridView.gView
                                                                  g.ClearSelection()
                                                                  g.Rows(row).Selected = True
                                                                  Call_(g, "OnCellClick", New DataGridViewCellEventArgs(col, row))
                                                                  Mouse(g, "Click", 50, 50, MouseButtons.Right)
                                                                  Return String.Join("|", Forms.GridView.ContextMenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
                                                              End Function)
        ' Clicks item i, closes the menu, and returns what the clipboard then holds.
        Dim copy = Function(item As Integer) Ui(Function()
                                                    Click(Forms.GridView.ContextMenuStrip1, item)
                                                    Forms.GridView.ContextMenuStrip1.Close()
                                                    Return Clipboard.GetText()
                                                End Function)
        ' Item 0 is only a caption. Items 1-3 copy row 6 (index 5) plainly, with a title, or as a
        ' waypoint. Item 4 shows the clicked cell's bare value and item 5 copies header: value.
        Assert.Equal("Copy to Clipboard...|>Row 6|>Row 6 with Title|>Row 6 as single point|+48.1379427|Latitude: +48.1379427", menu(5, 1))

        ' Plain copy: the row's cells separated by tabs.
        Assert.StartsWith("006" & vbTab & "+48.1379427" & vbTab & "+11.5759706", copy(1))
        ' The optional \t? and \r? let the title line start with a tab and the lines end in CRLF
        ' or LF.
        Assert.Matches("^\t?#\tLatitude\t.*\r?\n\t?006\t\+48.1379427\t", copy(2))
        Dim wp As String = copy(3)
        ' The waypoint name is the row number padded to nine digits.
        Assert.Contains("Name=000000006" & vbCrLf, wp)
        ' The waypoint's Altitude is the same 14.25 shown for row 6 in metres.
        Assert.Contains("Latitude=+48.1379427" & vbCrLf & "Longitude=+11.5759706" & vbCrLf & "Radius=3" & vbCrLf & "Altitude=14.25" & vbCrLf, wp)
        Assert.Contains("Heading=161" & vbCrLf, wp)
        Assert.Equal("Latitude: +48.1379427", copy(5))

        ' Sorted by a value column, the row's own point is copied.
        Ui(Sub() Forms.GridView.gView.Sort(Forms.GridView.gView.Columns(1), System.ComponentModel.ListSortDirection.Descending))
        menu(5, 1)
        Assert.Contains("Latitude=" & Cell(5, "Latitude") & vbCrLf & "Longitude=" & Cell(5, "Longitude") & vbCrLf, copy(3))

        ' A cell without a value: no NC flag set at the second point of the sparse log.
        File.Copy(Sample("sparse.GPX"), Path.Combine(AppHost.Dir, "logs", "20140619", "GPX", "sparse.GPX"), True)
        Ui(Sub()
               Forms.Main.ReloadDirectoryToolStripMenuItem.PerformClick()
               Forms.Main.TVLog.SelectedNode = Node("sparse.GPX")
           End Sub)
        ' Column 29 of row index 1 has no value, so the bare-value item is empty and the header
        ' item ends after the colon and space.
        Assert.Equal("Copy to Clipboard...|>Row 2|>Row 2 with Title|>Row 2 as single point||NCFlag(Text): ", menu(1, 29))
    End Sub

    <Fact>
    Public Sub SelectingSeveralRowsNarrowsTheGraphsFlagsAndSummary()
        Ui(Sub()
               ' Opens the first graph view and the flags graph so both follow the selection.
               Forms.Main.ToolStripMenuItem1.PerformClick()
               Forms.Main.tsbStatusFlagsGraph.PerformClick()
           End Sub)
        ' The whole log's summary, compared later when the range collapses to a single row.
        Dim whole As String = Summary()
        SelectRows(10, 20)
        Dim gv As GraphView = Ui(Function() Forms.Main._graphView(0))
        ' The graph's firstSeg and lastSeg, read by name, take the grid indexes 10 and 20
        ' unchanged.
        Assert.Equal({10L, 20L}, Ui(Function() {CLng(Call_(gv, "firstSeg")), CLng(Call_(gv, "lastSeg"))}))
        Assert.Equal({10L, 20L}, Ui(Function() {CLng(Call_(Forms.GraphViewFlags, "firstSeg")), CLng(Call_(Forms.GraphViewFlags, "lastSeg"))}))
        ' The date line then shows 13:47:12 UTC in local time, and [Track 11-21] names indexes
        ' 10-20 1-based.
        Assert.StartsWith("Flight date: " & New Date(2014, 6, 19, 13, 47, 12, DateTimeKind.Utc).ToLocalTime & " [Track 11-21]" & vbLf & "Flight time: ", Summary())
        ' The flags' label 31 sits 30 columns of 7 px from the range start.
        SelectRows(1, 39)
        ' The image is cloned inside Ui, so the pixels can be read afterwards without touching the
        ' bitmap the view keeps drawing on.
        Dim strip As Bitmap = Ui(Function() CType(Forms.GraphViewFlags.pbT.Image.Clone(), Bitmap))
        ' Any opaque pixel in columns x 190-202 counts as the label being drawn.
        Assert.True(Enumerable.Range(190, 13).Any(Function(x) Enumerable.Range(0, strip.Height).Any(Function(y) strip.GetPixel(x, y).A > 0)))

        ' A one-row selection is not a range: the graph runs to the last index 39 again, and the
        ' summary matches the whole log.
        SelectRows(3, 3)
        Assert.Equal(39L, Ui(Function() CLng(Call_(gv, "lastSeg"))))
        Assert.Equal(whole, Summary())
    End Sub

    <Fact>
    Public Sub ARangeIsDroppedWhenAShorterLogIsOpened()
        ' A range near the end of flight.GPX, beyond the length of cutoff.GPX.
        SelectRows(30, 35)
        Ui(Sub()
               ' The grid is closed first, so it is the change of log, not the grid, that drops
               ' the range.
               Forms.GridView.Close()
               Forms.Main.TVLog.SelectedNode = Node("cutoff.GPX")
           End Sub)
        ' Both ends reset to 0 rather than being clamped to the shorter log.
        Assert.Equal({0L, 0L}, Ui(Function() {Forms.GridView.firstselected, Forms.GridView.lastselected}))
        Assert.DoesNotContain("[Track", Summary())
    End Sub
End Class

''' <summary>GraphViews 1-10 and the Status Flags Graph: series, zoom, pan, fit, reset, hover and clicks.</summary>
Public Class GraphViewTests
    ''' <summary>
    ''' Every graph test starts with flight.GPX, two graph views opened from the menu, and view
    ''' index 0 showing only Voltage.
    ''' </summary>
    Public Sub New()
        OpenFlight()
        Ui(Sub()
               Forms.Main.ToolStripMenuItem1.PerformClick()
               Forms.Main.ToolStripMenuItem2.PerformClick()
           End Sub)
        Choose(0, "Voltage")
    End Sub

    ''' <summary>Graph view i with only the named series, chosen in its GraphValues as a user does.</summary>
    Private Function Choose(i As Integer, ParamArray names As String()) As GraphView
        ' Runs inside one Ui call: opens the view's GraphValues, empties its chosen list, adds
        ' each named series found by its text, and confirms with OK. With no names, the view is
        ' left with no series.
        Return Ui(Function()
                      Dim gv As GraphView = Forms.Main._graphView(i)
                      gv.tsbSelectValues.PerformClick()
                      Dim v As GraphValues = Forms.Main._graphValues(i)
                      v.btnNone.PerformClick()
                      For Each name In names
                          v.lwAvail.Items.Cast(Of ListViewItem).First(Function(it) it.Text = name).Selected = True
                          v.btnAdd.PerformClick()
                      Next
                      v.OK_Button.PerformClick()
                      Return gv
                  End Function)
    End Function

    ''' <summary>The value range (high, low), Tx and pan of a graph view.</summary>
    Private Function State(gv As Object) As Double()
        ' Read by name from the view's fields. At Tx 10 each track point is one pixel wide: a
        ' click at x 30 hits index 29 and one at x 11 hits index 10.
        Return Ui(Function() {CDbl(Call_(gv, "highvalue")), CDbl(Call_(gv, "lowvalue")), CDbl(Call_(gv, "Tx")), CDbl(Call_(gv, "xOffset"))})
    End Function

    ''' <summary>Holds Shift down as the toolkit sees it, or lets it go.</summary>
    Private Sub Shift(down As Boolean)
        ' Fetches the keyboard object of the toolkit's X11 driver by reflection. Byte &H10 of its
        ' key state table is Shift's virtual-key code, and &H80 marks the key as down.
        Dim kb = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        CType(Call_(kb, "key_state_table"), Byte())(&H10) = If(down, &H80, 0)
    End Sub

    ''' <summary>Shift+clicks the plot of a graph view at x and lets the views redraw.</summary>
    Private Sub ShiftClick(gv As GraphView, x As Integer)
        Shift(True)
        ' Finally releases Shift even if the mouse event throws, so later input is not read as
        ' shifted.
        Try
            Ui(Sub() Mouse(gv.pbGraph, "Down", x, 50))
        Finally
            Shift(False)
        End Try
        Pause()
    End Sub

    <Fact>
    Public Sub GraphValuesChoosesTheSeriesAndNamesTheView()
        Dim gv As GraphView = Ui(Function() Forms.Main._graphView(0))
        Ui(Sub()
               gv.tsbSelectValues.PerformClick()
               Dim v As GraphValues = Forms.Main._graphValues(0)
               Assert.True(v.Visible)
               ' The dialog's title names the view 1-based.
               Assert.Equal("Settings for GraphView 1...", v.Text)
               v.btnDefault.PerformClick()
               Assert.Equal("Altitude,Watt,RCStick4(G)", String.Join(",", v.lwSel.Items.Cast(Of ListViewItem).Select(Function(it) it.Text)))
               ' The name set here appears in the view's title and in both menus, with &1 as the
               ' access key.
               v.txtGraphName.Text = "Power"
               v.OK_Button.PerformClick()
               Assert.Equal("GraphView 1 (Power)", gv.Text)
               Assert.Equal("&1: Power", Forms.Main.GraphViewsMst.Items(0).Text)
               Assert.Equal("&1: Power", Forms.Main.OpenNewGraphViewToolStripMenuItem.DropDownItems(0).Text)
               Assert.NotNull(gv.pbGraph.Image)
           End Sub)
        ' The default series give a value range of 303.4 high and -100 low.
        Assert.Equal({303.4, -100}, State(gv).Take(2))
        ' With no series chosen, the view has no image at all.
        Choose(0)
        Assert.Null(Ui(Function() gv.pbGraph.Image))
    End Sub

    <Fact>
    Public Sub ZoomPanFitResetAndHover()
        Dim gv As GraphView = Ui(Function() Forms.Main._graphView(0))
        ' Reset: the Voltage range 16.6 to 15.3, Tx 10 and no pan.
        Ui(Sub() gv.tsbReset.PerformClick())
        Assert.Equal({16.6, 15.3, 10, 0}, State(gv))
        Ui(Sub()
               ' Dragging 10 px up on the value axis zooms in from both ends. A right click there
               ' restores 16.6 and 15.3.
               Mouse(gv.pbV, "Down", 5, 100)
               Mouse(gv.pbV, "Move", 5, 90)
           End Sub)
        Dim zoomed As Double() = State(gv)
        Assert.True(zoomed(0) < 16.6 AndAlso zoomed(1) > 15.3)
        Ui(Sub() Mouse(gv.pbV, "Down", 5, 100, MouseButtons.Right))
        Assert.Equal({16.6, 15.3}, State(gv).Take(2))

        Ui(Sub()
               ' Dragging the time axis 50 px right raises Tx from 10 to 15, one step per 10 px. A
               ' right click there restores 10.
               Mouse(gv.pbT, "Down", 100, 5)
               Mouse(gv.pbT, "Move", 150, 5)
           End Sub)
        Assert.Equal(15, State(gv)(2))
        Ui(Sub() Mouse(gv.pbT, "Down", 100, 5, MouseButtons.Right))
        Assert.Equal(10, State(gv)(2))

        Ui(Sub()
               ' Dragging the plot 30 px right pans xOffset by exactly 30. A right click resets it
               ' to 0.
               Mouse(gv.pbGraph, "Down", 20, 50)
               Mouse(gv.pbGraph, "Move", 50, 50)
           End Sub)
        Assert.Equal(30, State(gv)(3))
        Ui(Sub() Mouse(gv.pbGraph, "Down", 20, 50, MouseButtons.Right))
        Assert.Equal(0, State(gv)(3))

        Ui(Sub() gv.tsbFitX.PerformClick())
        ' Fit X spreads the 40 points over the plot width less 5 px: Tx = 10 × (width - 5) / 40,
        ' so a 415 px plot gives 102.5.
        Assert.Equal(10 * (Ui(Function() gv.pbGraph.Width) - 5) / 40, State(gv)(2), 6)
        ' Fit X again, then Reset, brings Tx back to 10.
        Ui(Sub() gv.tsbFitX.PerformClick())
        Ui(Sub() gv.tsbReset.PerformClick())
        Assert.Equal(10, State(gv)(2))

        ' Hovering with no button at x 6 hits index 5. The label names it Track: 6 and shows its
        ' Voltage, 16.4, the same value as row 6 in the grid.
        Ui(Sub() Mouse(gv.pbGraph, "Move", 6, 50, MouseButtons.None))
        Assert.Equal("Track: 6", Ui(Function() gv.lblInfo.Text).Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)(0))
        Assert.EndsWith(vbCrLf & "Voltage: 16.4", Ui(Function() gv.lblInfo.Text))
        Assert.True(Ui(Function() gv.lblInfo.Visible))
    End Sub

    <Fact>
    Public Sub ClickSetsTheCurrentPointInEveryViewAndShiftClickSelectsARange()
        Ui(Sub()
               Forms.Main.tsbOpenGridView.PerformClick()
               Forms.Main.tsbStatusFlagsGraph.PerformClick()
               Forms.Main.tsbSticksPotis.PerformClick()
           End Sub)
        Dim gv As GraphView = Ui(Function() Forms.Main._graphView(0))
        Ui(Sub() gv.tsbReset.PerformClick())
        ' A plain click at x 30 makes index 29 the current point of every open view.
        Ui(Sub()
               Mouse(gv.pbGraph, "Down", 30, 50)
               Mouse(gv.pbGraph, "Up", 30, 50)
           End Sub)
        Assert.Equal(29L, Ui(Function() Forms.Main.SyncTime(gv)))
        Assert.Equal(29, Ui(Function() Forms.GridView.gView.SelectedRows(0).Index))
        ' Graph view 2 puts its time marker at 35 px plus one per point: 35 + 29 = 64.
        Assert.Equal(35 + 29, Ui(Function() Forms.Main._graphView(1).pTime.Left))
        ' The flags graph uses 7 px columns from 3.5: 3.5 + 29 × 7 = 206.5, which CInt rounds to
        ' the even 206.
        Assert.Equal(CInt(3.5 + 29 * 7), Ui(Function() Forms.GraphViewFlags.pTime.Left))

        ' Shift+click at x 11 hits index 10. The range runs from there to the current point 29.
        ShiftClick(gv, 11)
        Assert.Equal({10L, 29L}, Ui(Function() {Forms.GridView.firstselected, Forms.GridView.lastselected}))
        Assert.Equal({10L, 29L}, Ui(Function() {CLng(Call_(Forms.Main._graphView(1), "firstSeg")), CLng(Call_(Forms.Main._graphView(1), "lastSeg"))}))
        ' The summary names the range 1-based: 11-30.
        Assert.Contains("[Track 11-30]", Summary())
        ' Clears the range for later tests.
        SelectRows(0, -1)
    End Sub

    <Fact>
    Public Sub ShiftClickLeftOrRightOfTheDrawnPointsSelectsUpToTheirEnds()
        Dim gv As GraphView = Ui(Function() Forms.Main._graphView(0))
        Ui(Sub()
               gv.tsbReset.PerformClick()
               ' Current point 10. Shift+click at x 200 lies right of the last drawn point, with
               ' 40 points at 1 px each.
               Forms.Main.SyncTime(gv) = 10
           End Sub)
        ShiftClick(gv, 200)
        Assert.Equal({10L, 39L}, Ui(Function() {Forms.GridView.firstselected, Forms.GridView.lastselected}))
        SelectRows(0, -1)
        ' x 0 lies left of index 0. With no range left, the selection runs 0-39.
        ShiftClick(gv, 0)
        Assert.Equal({0L, 39L}, Ui(Function() {Forms.GridView.firstselected, Forms.GridView.lastselected}))
        ' Positions outside the drawn points must not raise an error message.
        Assert.Empty(Messages)
        SelectRows(0, -1)
    End Sub

    <Fact>
    Public Sub BorderlessGraphViewsDropAndBringBackTheBorder()
        ' The option is on from the start: the views have no border.
        Dim size As Size = Ui(Function() Forms.Main._graphView(0).Size)
        Assert.Equal(FormBorderStyle.None, Ui(Function() Forms.Main._graphView(0).FormBorderStyle))
        Ui(Sub() Forms.Main.BorderlessGraphViewsToolStripMenuItem.PerformClick())
        ' The view at index 9, which these tests never opened, changes as well.
        Assert.Equal(FormBorderStyle.Sizable, Ui(Function() Forms.Main._graphView(9).FormBorderStyle))
        ' Bringing the border back takes WindowBoarderWidth and WindowBoarderHeight off the view's
        ' size. Dropping it again restores the size exactly.
        Assert.Equal(size - New Size(Ui(Function() Forms.Main.WindowBoarderWidth), Ui(Function() Forms.Main.WindowBoarderHeight)), Ui(Function() Forms.Main._graphView(0).Size))
        Ui(Sub() Forms.Main.BorderlessGraphViewsToolStripMenuItem.PerformClick())
        Assert.Equal(FormBorderStyle.None, Ui(Function() Forms.Main._graphView(9).FormBorderStyle))
        Assert.Equal(size, Ui(Function() Forms.Main._graphView(0).Size))
    End Sub

    <Fact>
    Public Sub StatusFlagsGraphShowsItsSeriesAndAClickOnAFlagRowFindsItsGridColumn()
        Ui(Sub()
               Forms.Main.tsbOpenGridView.PerformClick()
               Forms.Main.tsbStatusFlagsGraph.PerformClick()
           End Sub)
        Dim flags As GraphViewFlags = Ui(Function() Forms.GraphViewFlags)
        Assert.True(Ui(Function() flags.Visible AndAlso flags.pbGraph.Image IsNot Nothing))
        Ui(Sub()
               flags.tsbSelectValues.PerformClick()
               Dim v As GraphValues = Forms.Main._graphValues(10)
               Assert.Equal("Settings for Status Flags GraphView...", v.Text)
               ' The flags graph's default is 20 series.
               v.btnDefault.PerformClick()
               Assert.Equal(20, v.lwSel.Items.Count)
               v.OK_Button.PerformClick()
           End Sub)
        Ui(Sub()
               ' Column 1 is shown first, so the header found after the click proves that the grid
               ' scrolled.
               Forms.GridView.gView.FirstDisplayedScrollingColumnIndex = 1
               ' x 20 falls in the 7 px column of index 2, which starts at 3.5 + 2 × 7 = 17.5. y
               ' 145 is the ErrorCode(Text) row.
               Mouse(flags.pbGraph, "Down", 20, 145)
               Mouse(flags.pbGraph, "Up", 20, 145)
           End Sub)
        Assert.Equal("ErrorCode(Text)", Ui(Function() Forms.GridView.gView.Columns(Forms.GridView.gView.FirstDisplayedScrollingColumnIndex).HeaderText))
        Assert.Equal(2L, Ui(Function() Forms.Main.SyncTime(flags)))
    End Sub

    <Fact>
    Public Sub ValueRangeCoversTheSeriesInTheirUnitsOverTheSelection()
        ' Altitude in metres tops out at 24.95, that is raw 499 × 5 cm. Imperial multiplies 499 ×
        ' 5 cm by 0.0328083 ft per cm.
        Dim gv As GraphView = Choose(1, "Altitude")
        Assert.Equal({24.95, 0}, State(gv).Take(2))
        Ui(Sub() Forms.Main.INCHToolStripMenuItem.PerformClick())
        Assert.Equal(499 * 5 * 0.0328083, State(gv)(0), 6)
        Ui(Sub() Forms.Main.METRICToolStripMenuItem.PerformClick())
        Choose(1, "NickAngle")
        ' NickAngle gets a symmetric range of ±6. Course covers 0-360 and TargetDistance tops out
        ' at 8.99.
        Assert.Equal({6, -6}, State(gv).Take(2))
        Choose(1, "Course")
        Assert.Equal({360, 0}, State(gv).Take(2))
        Choose(1, "TargetDistance")
        Assert.Equal({8.99, 0}, State(gv).Take(2))
        Choose(1, "Voltage")
        ' Over rows 10-20 only, Voltage spans 15.9-16.3 instead of the whole log's 15.3-16.6.
        SelectRows(10, 20)
        Assert.Equal({16.3, 15.9}, State(gv).Take(2))
        SelectRows(0, -1)
    End Sub
End Class

''' <summary>Sticks/Potis at the current point, its modes and its track bars.</summary>
Public Class SticksPotisTests
    Public Sub New()
        OpenFlight()
    End Sub

    <Fact>
    Public Sub SticksAndPotsFollowTheCurrentPointInEachMode()
        Dim sp As SticksPotis = Ui(Function() Forms.SticksPotis)
        Dim labels = Function() Ui(Function() String.Join(" ", {sp.lblNick, sp.lblRoll, sp.lblYaw, sp.lblGas, sp.lblGPSNick, sp.lblGPSRoll, sp.lblGPSYaw, sp.lblGPSGas}.Select(Function(l) l.Text)))
        Ui(Sub()
               Forms.Main.tsbSticksPotis.PerformClick()
               ' Point index 5 in the starting mode 2.
               Forms.Main.SyncTime(Forms.Main) = 5
           End Sub)
        Assert.Equal(2, Ui(Function() sp.Mode))
        ' Nick, Roll, Yaw and Gas, then their GPS labels. The GPS Gas label is empty in this mode,
        ' hence the trailing space.
        Assert.Equal("59 -17 14 45 216 -138 49 ", labels())
        Assert.Equal("128 32 0 255 0 0 64 0", Ui(Function() String.Join(" ", {sp.lblP1, sp.lblP2, sp.lblP3, sp.lblP4, sp.lblP5, sp.lblP6, sp.lblP7, sp.lblP8}.Select(Function(l) l.Text))))
        Assert.Equal({59, -17, 14, 45}, Ui(Function() {sp.tbNick.Value, sp.tbRoll.Value, sp.tbYaw.Value, sp.tbGas.Value}))
        ' Higher pot values sit higher: 255 at Top 0, 128 at 16, and 0 at 31.
        Assert.Equal({16, 0, 31}, Ui(Function() {sp.pnP1.Top, sp.pnP4.Top, sp.pnP3.Top}))

        ' Clicking the first pad switches to mode 3, which reorders the four values and moves the
        ' blank label. The second pad steps to another order, and two more clicks return to mode
        ' 2.
        Ui(Sub() Call_(sp.pbS1, "OnClick", EventArgs.Empty))
        Assert.Equal(3, Ui(Function() sp.Mode))
        Assert.Equal("45 14 -17 59  49 -138 0", labels())
        Ui(Sub() Call_(sp.pbS2, "OnClick", EventArgs.Empty))
        Assert.Equal("59 14 -17 45 216 49 -138 ", labels())
        Ui(Sub()
               Call_(sp.pbS2, "OnClick", EventArgs.Empty)
               Call_(sp.pbS2, "OnClick", EventArgs.Empty)
           End Sub)
        Assert.Equal(2, Ui(Function() sp.Mode))

        ' Moving a track bar by hand shows its value instead of the logged one.
        Ui(Sub()
               ' Setting Value alone does not raise Scroll, so OnScroll is called as a drag would
               ' call it.
               sp.tbNick.Value = 100
               Call_(sp.tbNick, "OnScroll", EventArgs.Empty)
           End Sub)
        Assert.StartsWith("100 -17 ", labels())
    End Sub

    <Fact>
    Public Sub TrackBarsAreHiddenAndShownAgain()
        Dim sp As SticksPotis = Ui(Function() Forms.SticksPotis)
        Ui(Sub() Forms.Main.tsbSticksPotis.PerformClick())
        Assert.True(Ui(Function() sp.ShowTrackBars))
        ' Hiding narrows the window from 384 to 214 px, and showing restores 384.
        Ui(Sub() Call_(sp.lblShowHide, "OnClick", EventArgs.Empty))
        Assert.Equal({"False", "214"}, Ui(Function() {CStr(sp.ShowTrackBars), CStr(sp.Width)}))
        Ui(Sub() Call_(sp.lblShowHide, "OnClick", EventArgs.Empty))
        Assert.Equal({"True", "384"}, Ui(Function() {CStr(sp.ShowTrackBars), CStr(sp.Width)}))
    End Sub

    <Fact>
    Public Sub LogsLoadedAsOneEndingInABadFileShowNoPoint()
        Dim sp As SticksPotis = Ui(Function() Forms.SticksPotis)
        Ui(Sub()
               Forms.Main.tsbSticksPotis.PerformClick()
               ' flight.GPX then notgpx.GPX, loaded as one log through the multiple-files menu.
               AnswerFileDialog(Sample("flight.GPX"), Sample("notgpx.GPX"))
               Forms.Main.tsmLoadMultipleFilesAsOneLog.PerformClick()
           End Sub)
        ' The pads are centred, as every view shows nothing of a log marked bad: so are the values.
        Assert.True(Ui(Function() Forms.Main.BadGPXFile))
        Assert.Equal({0, 0, 0, 0}, Ui(Function() {sp.tbNick.Value, sp.tbRoll.Value, sp.tbYaw.Value, sp.tbGas.Value}))
        Assert.Equal("0 0 0 0 0 0 0", Ui(Function() String.Join(" ", {sp.lblNick, sp.lblRoll, sp.lblYaw, sp.lblGas, sp.lblGPSNick, sp.lblGPSRoll, sp.lblGPSYaw}.Select(Function(l) l.Text))))
    End Sub
End Class

''' <summary>The Windows menu, the summary's copy, units and options, Google Earth, help and About.</summary>
Public Class WindowsMenuTests
    Public Sub New()
        OpenFlight()
    End Sub

    <Fact>
    Public Sub EachWindowsMenuItemTogglesItsView()
        ' Each item's name maps to the form it toggles. The item is fetched by name with a leading
        ' underscore.
        Dim toggles As New Dictionary(Of String, Func(Of Form)) From {
            {"ShowGridViewToolStripMenuItem", Function() Forms.GridView},
            {"OpenStatusFlagsGraphToolStripMenuItem", Function() Forms.GraphViewFlags},
            {"StickPotisToolStripMenuItem", Function() Forms.SticksPotis},
            {"OpenPlayerToolStripMenuItem", Function() Forms.Player},
            {"ShowMapToolStripMenuItem", Function() Forms.Map},
            {"OpenOSDToolStripMenuItem", Function() Forms.VirtualOSD}}
        For i = 1 To 10
            ' Copied on every pass, so each lambda keeps its own view number rather than the
            ' loop's last value.
            Dim n As Integer = i
            ' ToolStripMenuItemGW1 to GW10 toggle graph views 0 to 9.
            toggles.Add("ToolStripMenuItemGW" & n, Function() Forms.Main._graphView(n - 1))
        Next
        For Each t In toggles
            Dim item As ToolStripMenuItem = Ui(Function() Call_(Forms.Main, "_" & t.Key))
            ' The first click must show the view and the second must hide it, with the key naming
            ' the item that failed.
            Ui(Sub() item.PerformClick())
            Assert.True(Ui(Function() t.Value.Invoke().Visible), t.Key)
            Ui(Sub() item.PerformClick())
            Assert.False(Ui(Function() t.Value.Invoke().Visible), t.Key)
        Next
        Ui(Sub() Forms.Main.ToolStripMenuItemGW3.PerformClick())
        ' The entry of a shown graph view is bold: GW3 bolds item 2 and leaves item 1 plain.
        Assert.True(Ui(Function() Forms.Main.GraphViewsMst.Items(2).Font.Bold AndAlso Not Forms.Main.GraphViewsMst.Items(1).Font.Bold))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub CloseAllMinimizeAllAndRestoreAll()
        Ui(Sub()
               Forms.Main.tsbOpenGridView.PerformClick()
               Forms.Main.ToolStripMenuItem4.PerformClick()
               Forms.Main.tsbStatusFlagsGraph.PerformClick()
               Forms.Main.tsbSticksPotis.PerformClick()
               Forms.Main.tsbPlayer.PerformClick()
               Forms.Main.tsbOpenCourse.PerformClick()
           End Sub)
        ' The six views opened above, fetched afresh through Ui each time they are checked.
        Dim views = Function() Ui(Function() New Form() {Forms.GridView, Forms.Main._graphView(3), Forms.GraphViewFlags, Forms.SticksPotis, Forms.Player, Forms.Map})
        Dim all = Function(state As FormWindowState) views().All(Function(f) Ui(Function() f.WindowState) = state)
        ' Only a window manager iconifies a window: Debian's openbox on the test display, for this test alone.
        Dim ready As String = Path.Combine(Path.GetTempPath(), "ixdania-openbox-" & Guid.NewGuid.ToString("N"))
        ' openbox touches the fresh marker file at startup, so the file's existence means the
        ' window manager is running.
        Dim wm As Process = Process.Start(New ProcessStartInfo("openbox", "--startup ""touch " & ready & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Try
            WaitUntil(Function() File.Exists(ready))
            Ui(Sub() Forms.Main.MinimizeAllToolStripMenuItem.PerformClick())
            WaitUntil(Function() all(FormWindowState.Minimized))
            Ui(Sub() Forms.Main.RestoreAllToolStripMenuItem.PerformClick())
            WaitUntil(Function() all(FormWindowState.Normal))
        Finally
            ' The window manager is killed even on failure, so later tests run without one.
            wm.Kill()
            wm.WaitForExit()
        End Try
        Assert.Empty(Messages)
        Ui(Sub() Forms.Main.CloseAllToolStripMenuItem.PerformClick())
        ' Close all hides all six views and clears the bold on graph view 4's entry.
        Assert.All(views(), Sub(f) Assert.False(Ui(Function() f.Visible)))
        Assert.False(Ui(Function() Forms.Main.GraphViewsMst.Items(3).Font.Bold))
    End Sub

    <Fact>
    Public Sub SummaryCopiesAllOrTheSelectedText()
        Dim menu = Function() Ui(Function()
                                     ' Opening is raised as it would be when the menu opens, so
                                     ' the items are rebuilt for the current text selection.
                                     Call_(Forms.Main.ContextMenuStrip1, "OnOpening", New System.ComponentModel.CancelEventArgs())
                                     Return String.Join("|", Forms.Main.ContextMenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
                                 End Function)
        Dim copy = Function(i As Integer) Ui(Function()
                                                 Click(Forms.Main.ContextMenuStrip1, i)
                                                 Return Clipboard.GetText()
                                             End Function)
        ' With nothing selected, only Copy All is offered, and it copies the whole summary.
        Ui(Sub() Forms.Main.txtStats.Select(0, 0))
        Assert.Equal("Copy All", menu())
        Assert.Equal(Ui(Function() Forms.Main.txtStats.Text), copy(0))
        ' Selecting the first 11 characters, Flight date, adds Copy Selected in front.
        Ui(Sub() Forms.Main.txtStats.Select(0, 11))
        Assert.Equal("Copy Selected|Copy All", menu())
        Assert.Equal("Flight date", copy(0))

        ' On the second tab the menu works on txtExtInfo instead.
        Ui(Sub() Forms.Main.TabControl1.SelectedIndex = 1)
        Assert.Equal("Copy All", menu())
        Assert.Equal(Ui(Function() Forms.Main.txtExtInfo.Text), copy(0))
        ' Back to the first tab for later tests.
        Ui(Sub() Forms.Main.TabControl1.SelectedIndex = 0)
    End Sub

    <Fact>
    Public Sub UnitsAndOptionsReShowTheGridAndGraphs()
        Ui(Sub()
               Forms.Main.tsbOpenGridView.PerformClick()
               Forms.Main.ToolStripMenuItem2.PerformClick()
           End Sub)
        ' Graph view 2's orighighvalue, read by name, shows whether the graphs recompute when the
        ' units change.
        Dim high = Function() Ui(Function() CDbl(Call_(Forms.Main._graphView(1), "orighighvalue")))
        Dim metric As Double = high()
        Ui(Sub() Forms.Main.INCHToolStripMenuItem.PerformClick())
        Assert.Equal("Units(IMPERIAL)", Ui(Function() Forms.Main.tsddbUnits.Text))
        ' 14.25 m shown as 46.752 ft.
        Assert.Equal("46.752", Cell(5, "Altitude(ft)"))
        Assert.NotEqual(metric, high())
        ' The alternate ground speed unit turns column 9 to ft/s under imperial units.
        Ui(Sub() Forms.Main.UseAlternateGroundSpeedUnitToolStripMenuItem.PerformClick())
        Assert.Equal("GroundSpeed(ft/s)", Ui(Function() Forms.GridView.gView.Columns(9).HeaderText))
        Ui(Sub()
               Forms.Main.UseAlternateGroundSpeedUnitToolStripMenuItem.PerformClick()
               Forms.Main.METRICToolStripMenuItem.PerformClick()
           End Sub)
        ' Metric again restores the exact high value, so switching units does not pile up
        ' conversions.
        Assert.Equal(metric, high())
        Assert.Equal("14.25", Cell(5, "Altitude(m)"))
    End Sub

    <Fact>
    Public Sub GoogleEarthHandsTheKmlToProcessStart()
        ' Mono runs an existing file itself, so the KML gives the program's error message.
        Assert.True(Ui(Function() Forms.Main.tsbGoogleEarth.Enabled))
        ' The click hands the KML to Process.Start. The error comes back as a message, which is
        ' cleared so later checks of Messages start empty.
        Ui(Sub() Forms.Main.tsbGoogleEarth.PerformClick())
        Assert.Equal({"An error occured:" & vbCrLf & "Access denied"}, Messages)
        Messages.Clear()
    End Sub

    <Fact>
    Public Sub AboutOpensTheAboutDialog()
        Ui(Sub() Forms.Main.AboutToolStripMenuItem.PerformClick())
        Assert.True(Ui(Function() Forms.AboutDialog.Visible))
        ' About carries the main window's title.
        Assert.Equal(Ui(Function() Forms.Main.Text), Ui(Function() Forms.AboutDialog.Text))
        Ui(Sub() Forms.AboutDialog.Close())
    End Sub
End Class
