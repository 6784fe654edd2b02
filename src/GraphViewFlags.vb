' Draws a scrollable chart of on/off flags for each track point, with one row for each flag chosen
' in the companion values form at slot Index: names go in pbV, point numbers in pbT and coloured
' cells in pbGraph. UpdateGraph rebuilds all three bitmaps from the track in Main.MKGPX for the
' range firstSeg..lastSeg, using Tx pixels per point, and ends by recording where the ErrorCode
' row sits. The mouse handlers share Tx, firstSeg and that row position. A left click selects a
' point through Main.SyncTime, dragging changes Tx and redraws through a timer, and releasing the
' button scrolls the grid view to the matching column. SyncTime keeps the current point's marker
' in view.
Imports System.Drawing.Drawing2D

Public Class GraphViewFlags
    ''' <summary>
    ''' Slot of this chart in Main's per-chart arrays for position, size and _graphValues; 10 is the
    ''' flags chart.
    ''' </summary>
    Public Index As Integer = 10

    Private zoomV, zoomT, Vy As Double
    ''' <summary>
    ''' Width in pixels of one point's column. It starts at 7, goes back to 7 on a reset redraw or a
    ''' right click, and dragging keeps it between 2 and 20.
    ''' </summary>
    Private Tx As Double = 7
    Private vZoomLast, tZoomLast As Integer
    ''' <summary>
    ''' Drag anchor. It moves only after the pointer travels more than 3 px, so each step changes Tx
    ''' by one.
    ''' </summary>
    Private xyMoveLast As Point

    Private highvalue As Double = 0
    Private lowvalue As Double = 1000000000000000000

    Private orighighvalue As Double = 0
    Private origlowvalue As Double = 1000000000000000000

    ''' <summary>
    ''' Inclusive range of track point indexes shown. UpdateGraph sets it on each redraw, and the
    ''' pixel-to-point conversions use it.
    ''' </summary>
    Private firstSeg As Long
    Private lastSeg As Long

    ''' <summary>
    ''' Set when the pointer enters while the form has focus, and cleared by the next mouse move
    ''' over the graph. The tool strip can therefore reappear only on the first move after entering.
    ''' </summary>
    Private MouseEntered As Boolean = False

    ''' <summary>
    ''' Top pixel of the ErrorCode row in pbGraph, and whether that row is shown. GetErrorFlagPos
    ''' writes both after each redraw, and the hover tooltip reads them.
    ''' </summary>
    Private ErrorFlagYMin As Integer
    Private ErrorFlag As Boolean = False

    ''' <summary>
    ''' Closing is cancelled and the form only hidden, so the same instance is reused.
    ''' VisibleChanged redraws it when it is shown again. Application exit and Windows shutdown
    ''' close it.
    ''' </summary>
    Private Sub GraphViewFlags_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Or e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        e.Cancel = True
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Remembers position and size for this chart slot. Minimised states are skipped, so the stored
    ''' values stay the normal window bounds.
    ''' </summary>
    Private Sub GraphViewFlags_Move(sender As Object, e As System.EventArgs) Handles MyBase.Move
        If Not WindowState = FormWindowState.Minimized Then
            Main.MKGraphPos(Index) = Location
            Main.MKGraphSiz(Index) = Size
        End If
    End Sub

    Private Sub GraphViewFlags_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Me.Visible And (Not WindowState = FormWindowState.Minimized) Then
            Main.MKGraphPos(Index) = Location
            Main.MKGraphSiz(Index) = Size

            ' When the horizontal scroll bar shows, 17 px are kept free for it so the point-number
            ' strip sits just above it. One scroll step equals one column.
            If Panel1.HorizontalScroll.Visible Then
                pbT.Top = Panel1.Height - pbT.Height - 17
                Panel1.HorizontalScroll.SmallChange = Tx
                Panel1.HorizontalScroll.LargeChange = Tx
            Else
                pbT.Top = Panel1.Height - pbT.Height
            End If
            Panel2.Top = pbT.Top + 2

            ' Keeps the names image aligned with the panel's vertical scroll, so the names stay
            ' level with their rows.
            If Not pbV.Top = Panel1.Top Then
                pbV.Top = Panel1.Top - Panel1.VerticalScroll.Value
            End If
        End If
    End Sub

    Private Sub GraphViewFlags_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ' Sizes the graph to the window width less 123 px before the first draw; the draw then
        ' sets the width from the range. Drawing is skipped while Main is loading.
        pbGraph.Width = Me.Width - 123
        If Not Main.isLoading Then
            Me.UpdateGraph(True, True)
            SyncTime()
        End If
    End Sub

    Private Sub tsbSelectValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSelectValues.Click
        Main._graphValues(Index).Left = Me.Left + (Me.Width / 2) - (Me.Width / 2)

        Main._graphValues(Index).Top = Me.Top + 30
        If Not Main._graphValues(Index).Visible Then
            Main._graphValues(Index).Show(Me)
        End If
    End Sub

    Private Sub tsbFitX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.UpdateGraph(False, True, True)
        SyncTime()
    End Sub

    Public Sub UpdateGraph(ByVal getNewLowHigh As Boolean, reset As Boolean, Optional ByVal fit As Boolean = False)
        ' Without track points, or with no selected flag, nothing is drawn and the existing images
        ' are left as they were.
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            ' Row count, names and colours all come from slot Index (10), the flags chart's list of
            ' selected flags.
            If Main._graphValues(Index).lwSel.Items.Count = 0 Then
                Exit Sub
            End If
            Dim toggle As Boolean

            ' A grid selection is used when either end is non-zero. Otherwise the whole track is
            ' shown, from 0 to the last point.
            If Not GridView.firstselected = 0 Or Not GridView.lastselected = 0 Then
                firstSeg = GridView.firstselected
                lastSeg = GridView.lastselected
            Else
                firstSeg = 0
                lastSeg = Main.MKGPX.trk.trkseg.trkpt.Length - 1
            End If

            If Main.BadGPXFile Or Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
                pbGraph.Image = Nothing
                pbV.Image = Nothing
                pbT.Image = Nothing

                Exit Sub
            End If

            ' A reset restores the default column width. Drag redraws pass False, so the zoom
            ' survives them.
            If reset Then
                Tx = 7
            End If

            Dim strF As New StringFormat
            strF.Alignment = StringAlignment.Far

            ' Each row is 10 px high plus a 10 px margin, and the graph is 2 px taller. Three rows
            ' give 40 and 42 px.
            pbV.Height = Main._graphValues(Index).lwSel.Items.Count * 10 + 10
            pbGraph.Height = pbV.Height + 2

            ' Width is one column for each point in the inclusive range: firstSeg 10, lastSeg 19
            ' and Tx 7 give (20 * 7) - 70 = 70 px.
            pbGraph.Width = ((lastSeg + 1) * Tx) - (Tx * firstSeg)

            pbV.Image = New Bitmap(pbV.Width, pbV.Height)
            'Graphics object to draw in image
            Dim gfxV As Graphics = Graphics.FromImage(pbV.Image)


            pbT.Width = pbGraph.Width
            If Panel1.HorizontalScroll.Visible Then
                pbT.Top = Panel1.Height - pbT.Height - 17
                Panel1.HorizontalScroll.SmallChange = Tx
                Panel1.HorizontalScroll.LargeChange = Tx
            Else
                pbT.Top = Panel1.Height - pbT.Height
            End If
            Panel2.Top = pbT.Top + 2

            pbT.Image = New Bitmap(pbT.Width, pbT.Height)
            'Graphics object to draw in image
            Dim gfxT As Graphics = Graphics.FromImage(pbT.Image)

            ' Labels every 30 points from the range start. Each label is shifted left about 5 px per
            ' digit plus 3 px so that it ends near its column.
            For tms As Long = firstSeg + 30 To lastSeg Step 30
                gfxT.DrawString(tms, New Font("Tahoma", 7), Brushes.Magenta, CSng(((tms - firstSeg) * Tx) - ((tms.ToString.Length) * 5) - 3), 0)
            Next

            Dim xIndent As Integer = 0
            ' The first and last labels are 1-based, so point 0 reads 1. The last label is
            ' right-aligned through strF at the right edge.
            gfxT.DrawString(firstSeg + 1, New Font("Tahoma", 7), Brushes.Magenta, xIndent, 0)
            xIndent = pbT.Width - 1
            gfxT.DrawString(lastSeg + 1, New Font("Tahoma", 7), Brushes.Magenta, xIndent, 0, strF)

            Dim myBrush As Brush = Nothing
            Dim xIndentV As Integer = pbV.Width - 2
            ' Names start 3 px above their row, so each 10 px text line sits level with its 7 px
            ' cell row, which is drawn at 10 * row + 1.
            Dim yIndentV As Integer = -3
            'Add Names
            For i As Integer = 0 To Main._graphValues(Index).lwSel.Items.Count - 1
                ' Ordinary rows alternate light and dark green. The Select below overrides the
                ' colour for warning and error flags, matched by item Text.
                If toggle Then
                    myBrush = New System.Drawing.SolidBrush(Color.FromArgb(200, 150, 255, 150))
                Else
                    myBrush = New System.Drawing.SolidBrush(Color.FromArgb(200, 100, 205, 100))
                End If
                toggle = Not toggle
                Select Case Main._graphValues(Index).lwSel.Items(i).Text
                    Case "Range Limit", "No Serial Link"
                        myBrush = New System.Drawing.SolidBrush(Color.FromArgb(200, 255, 173, 20))
                    Case "ErrorCode", "Failsafe"
                        myBrush = New System.Drawing.SolidBrush(Color.FromArgb(200, 255, 50, 50))
                    Case "LowBat", "Emerg. Landing"
                        myBrush = New System.Drawing.SolidBrush(Color.FromArgb(200, 205, 0, 0))
                End Select
                gfxV.DrawString(Main._graphValues(Index).lwSel.Items(i).Text, New Font("Courier New", 8), myBrush, xIndentV, yIndentV, strF)
                yIndentV += 10
            Next

            pbGraph.Image = New Bitmap(pbGraph.Width, pbGraph.Height)
            Dim BarG As Graphics = Graphics.FromImage(pbGraph.Image)
            Dim linePen As Pen = New Drawing.Pen(Color.FromArgb(200, 0, 50, 0), 1)
            ' A black strip across the bottom 9 px, below the last row. With 3 rows and a height
            ' of 42 it covers y 33 to 41.
            Dim BarRecBack As New Rectangle(0, pbGraph.Height - 9, pbGraph.Width, 9)
            BarG.FillRectangle(Brushes.Black, BarRecBack)

            If Main._graphValues(Index).cbSmoothing.Checked Then
                BarG.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            End If


            For Each lwi As ListViewItem In Main._graphValues(Index).lwSel.Items
                Dim row As Integer
                Dim aFlag As Boolean = False
                Dim rectBrush = Brushes.GreenYellow
                Dim yRec As Double

                ' Each point of the range gets one cell in every row. The item Name picks which
                ' flag byte and bit are tested.
                For pnt As Long = firstSeg To lastSeg
                    yRec = 0
                    aFlag = False
                    Select Case lwi.Name
                        Case "Free"
                            ' The stored hex text uses a 0x prefix; replacing it with &H lets CInt
                            ' parse it as a Visual Basic hex literal. A flag counts as set only
                            ' when all bits of its mask are present: if the mask were 4, 0x05
                            ' gives 5 And 4 = 4, equal to the mask, so the cell is filled.
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then aFlag = True
                        Case "Position Hold"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then aFlag = True
                        Case "Coming Home"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then aFlag = True
                        Case "Range Limit"
                            ' Warning flags fill in orange and error flags in red; all other set
                            ' flags keep GreenYellow.
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(3)) = Main.ErrorCodesBits(3) Then aFlag = True : rectBrush = Brushes.Orange
                        Case "No Serial Link"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(4)) = Main.ErrorCodesBits(4) Then aFlag = True : rectBrush = Brushes.Orange
                        Case "Target Reached"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(5)) = Main.ErrorCodesBits(5) Then aFlag = True
                            row = lwi.Index
                        Case "Manual Control"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(6)) = Main.ErrorCodesBits(6) Then aFlag = True
                        Case "GPS OK"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.NCFlag.Replace("0x", "&H")) And Main.ErrorCodesBits(7)) = Main.ErrorCodesBits(7) Then aFlag = True

                        Case "Motor Run"
                            ' FCFlags2 holds hex byte texts. Byte 0 carries these eight flags and
                            ' is tested with masks 0 to 7, the same masks as the NC byte.
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then aFlag = True
                        Case "Fly"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then aFlag = True
                        Case "Calibrate"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then aFlag = True
                        Case "Start"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(3)) = Main.ErrorCodesBits(3) Then aFlag = True
                        Case "Emerg. Landing"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(4)) = Main.ErrorCodesBits(4) Then aFlag = True : rectBrush = Brushes.Red
                        Case "LowBat"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(5)) = Main.ErrorCodesBits(5) Then aFlag = True : rectBrush = Brushes.Red
                        Case "Vario trim up"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(6)) = Main.ErrorCodesBits(6) Then aFlag = True
                        Case "Vario trim down"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(0).Replace("0x", "&H")) And Main.ErrorCodesBits(7)) = Main.ErrorCodesBits(7) Then aFlag = True

                        Case "Carefree"
                            ' Byte 1 of FCFlags2 carries the next flags, tested with masks 0 to 2.
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(0)) = Main.ErrorCodesBits(0) Then aFlag = True
                        Case "Alt Hold"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(1)) = Main.ErrorCodesBits(1) Then aFlag = True
                        Case "Failsafe"
                            If (CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.FCFlags2(1).Replace("0x", "&H")) And Main.ErrorCodesBits(2)) = Main.ErrorCodesBits(2) Then aFlag = True : rectBrush = Brushes.Red
                        Case "ErrorCode"
                            ' ErrorCode is text, and "000" means no error. Any other value fills a
                            ' red cell.
                            If Not Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode = "000" Then aFlag = True : rectBrush = Brushes.Red
                        Case Else
                            ' An unknown name draws nothing for that point, so its row stays
                            ' blank.
                            Continue For
                    End Select
                    row = lwi.Index
                    ' Cell geometry is x = (pnt - firstSeg) * Tx and y = 10 * row + 1, with cells Tx
                    ' wide and 7 high. For example, Tx 7, firstSeg 0, pnt 4, row 2 gives a cell at
                    ' (28, 21). Set flags are filled and clear ones are outlined.
                    xIndent = (Tx * pnt) - (Tx * firstSeg)
                    yRec = (10 * row) + 1
                    Dim cell As New Rectangle(xIndent, yRec, Tx, 7)
                    If aFlag Then
                        BarG.FillRectangle(rectBrush, cell)
                    Else
                        BarG.DrawRectangle(linePen, cell)
                    End If
                Next
            Next
            BarG.Dispose()
            gfxV.Dispose()
            gfxT.Dispose()
            strF.Dispose()
            linePen.Dispose()
            myBrush.Dispose()

            ' Records the ErrorCode row for the tooltip, based on the rows just drawn.
            GetErrorFlagPos()
        End If
    End Sub

    ''' <summary>
    ''' Removes all three images without touching the range or the zoom.
    ''' </summary>
    Public Sub Clear()
        pbV.Image = Nothing
        pbT.Image = Nothing
        pbGraph.Image = Nothing
    End Sub

    Private Sub pbGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGraph.MouseDown
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                xyMoveLast = e.Location
                pbGraph.Cursor = Cursors.NoMoveHoriz
                ' Converts the pixel to a point by subtracting half a column and rounding on
                ' assignment to Integer. Tx 7, X 30 and firstSeg 0 give 26.5 / 7 = 3.79, which
                ' rounds to 4, the column spanning 28 to 34. The result is clamped to the shown
                ' range before it is stored.
                Dim pnt As Integer = ((e.Location.X - (Tx / 2)) / Tx) + firstSeg

                If pnt > lastSeg Then
                    pnt = lastSeg
                ElseIf pnt < firstSeg Then
                    pnt = firstSeg
                End If

                ' Stores the chosen point in Main under this form. SyncTime reads it back with the
                ' same expression when the button is released.
                Main.SyncTime(Me) = pnt
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                ' A right click restores the default zoom and redraws.
                Tx = 7
                ResetGraph(True, False, False)
            End If
        End If
    End Sub

    Private Sub pbGraph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGraph.MouseUp
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' SyncTime scrolls to the chosen point, and the release height then picks the grid
                ' column to reveal.
                pbGraph.Cursor = Cursors.Cross
                Me.SyncTime()
                GridViewShowErrorColumn(e.Y)
            End If
        End If
    End Sub

    Private Sub pbGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGraph.MouseMove
        ' The tool strip is shown only on the first move after entering, and only when that move
        ' lies within the strip's height at the top.
        If MouseEntered And (e.Y < ToolStrip1.Height) And Me.Focused Then
            ToolStrip1.Visible = True
        End If
        MouseEntered = False
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' A left drag zooms. Moving more than 3 px left narrows the columns down to 2, and
                ' moving right widens them up to 20. The anchor moves only on a step, so slow
                ' drags still add up.
                If xyMoveLast.X > e.Location.X Then
                    If xyMoveLast.X - e.Location.X > 3 Then
                        xyMoveLast = e.Location
                        If Tx > 2 Then
                            Tx -= 1
                        End If
                    End If
                ElseIf xyMoveLast.X < e.Location.X Then
                    If e.Location.X - xyMoveLast.X > 3 Then
                        xyMoveLast = e.Location
                        If Tx < 20 Then
                            Tx += 1
                        End If
                    End If

                End If
                ' The redraw waits for TimerUpdate instead of running on every move. Its tick
                ' turns the timer off and redraws without a reset, so the new Tx is kept.
                TimerUpdate.Enabled = True
            Else
                If ErrorFlag Then
                    ' The hover band is the ErrorCode row's 10 px, from ErrorFlagYMin to nine
                    ' pixels below it.
                    If (e.Location.Y >= ErrorFlagYMin) And (e.Location.Y <= ErrorFlagYMin + 9) Then
                        Dim pnt As Integer = ((e.Location.X - (Tx / 2)) / Tx) + firstSeg
                        ' Bounds are checked against the whole track, not the selected range.
                        If (pnt >= 0) And (pnt < Main.MKGPX.trk.trkseg.trkpt.Length) Then

                            ' A tooltip is shown only for a code other than "000" whose number
                            ' indexes into Main.ErrorCodesNaviStrings.
                            If Not Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode = "000" AndAlso CInt(Main.MKGPX.trk.trkseg.trkpt(pnt).ext.ErrorCode) < Main.ErrorCodesNaviStrings.Length Then
                                lblErrorCode.Text = Main.ErrorCodesNaviStrings(Main.MKGPX.trk.trkseg.trkpt(((e.Location.X - Tx / 2) / Tx) + firstSeg).ext.ErrorCode)
                                ' Positions are in graph pixels, so the scroll offset is
                                ' subtracted. The label goes right of the pointer when it fits
                                ' within the window width less 135 px and its own width; otherwise
                                ' it goes to the left.
                                If e.Location.X - Panel1.HorizontalScroll.Value < Me.Width - 135 - lblErrorCode.Width Then
                                    lblErrorCode.Left = e.Location.X - Panel1.HorizontalScroll.Value + 1
                                Else
                                    lblErrorCode.Left = e.Location.X - Panel1.HorizontalScroll.Value - 1 - lblErrorCode.Width
                                End If
                                lblErrorCode.Top = e.Location.Y + 10
                                lblErrorCode.Visible = True
                                ' Leaving here keeps the label visible. The other paths below hide
                                ' it.
                                Exit Sub
                            End If
                        End If
                    End If
                    lblErrorCode.Visible = False
                Else
                    lblErrorCode.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws with a reset. The time argument also puts Tx back to 7 beforehand.
    ''' </summary>
    Private Sub ResetGraph(xy As Boolean, values As Boolean, time As Boolean)
        If Not Main.MKGPX.trk.trkseg.trkpt Is Nothing Then
            If time Then
                Tx = 7
            End If
            UpdateGraph(False, True)
        End If
    End Sub

    ''' <summary>
    ''' The reset button redraws the current range at the default zoom and moves the marker back
    ''' into view.
    ''' </summary>
    Private Sub tsbReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbReset.Click
        UpdateGraph(False, True, True)
        SyncTime()
    End Sub

    Public Sub SyncTime()
        Dim pnt As Long = Main.SyncTime(Me)

        ' Centre of the current point's column. For example, Tx 7, pnt 50, firstSeg 0 gives 3.5 +
        ' 350 = 353.5, which becomes 354 as a Long.
        Dim xIndent As Long = (Tx / 2) + ((pnt - firstSeg) * Tx)

        ' The view scrolls when the column centre is within 5 px of the right edge or at or left
        ' of the visible area. The point then lands mid-panel, clamped to the scroll limits. With
        ' Panel1 300 wide, scroll 0 and xIndent 354, pos is 354 - 150 = 204.
        If (xIndent - Panel1.HorizontalScroll.Value) >= Panel1.Width - 5 Then
            Dim pos As Integer = xIndent - (Panel1.Width / 2)
            If pos > Panel1.HorizontalScroll.Maximum Then
                pos = Panel1.HorizontalScroll.Maximum
            End If
            Panel1.HorizontalScroll.Value = pos
            Panel1.HorizontalScroll.Value = pos
        ElseIf xIndent - Panel1.HorizontalScroll.Value <= 0 Then
            Dim pos As Integer = xIndent - (Panel1.Width / 2)
            If pos < Panel1.HorizontalScroll.Minimum Then
                pos = Panel1.HorizontalScroll.Minimum
            End If
            Panel1.HorizontalScroll.Value = pos
            Panel1.HorizontalScroll.Value = pos
        End If

        ' pTime marks the current point at its column centre in graph coordinates, and Refresh
        ' repaints at once.
        pTime.Left = xIndent
        Me.Refresh()
    End Sub

    Private Sub TimerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        ' One-shot timer: it disables itself, so each burst of drag steps gives one redraw.
        TimerUpdate.Enabled = False
        Me.UpdateGraph(False, False)
    End Sub

    Private Sub Panel1_Scroll(sender As Object, e As ScrollEventArgs) Handles Panel1.Scroll
        ' Keeps the names aligned with the vertical scroll and the point strip at the bottom, as
        ' Resize does.
        pbV.Top = Panel1.Top - Panel1.VerticalScroll.Value
        If Panel1.HorizontalScroll.Visible Then
            pbT.Top = Panel1.Height - pbT.Height - 17
        Else
            pbT.Top = Panel1.Height - pbT.Height
        End If
    End Sub

    ''' <summary>
    ''' Tries each flag name in a fixed order and stops at the first whose row lies under mousey and
    ''' whose column exists in the grid view. Nothing happens while the grid view is hidden.
    ''' </summary>
    Private Sub GridViewShowErrorColumn(mousey As Integer)
        Dim errorbool As Boolean
        If GridView.Visible Then
            errorbool = CheckErrorFlag("ErrorCode", "ErrorCode", mousey)

            If Not errorbool Then
                errorbool = CheckErrorFlag("LowBat", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Failsafe", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Emerg. Landing", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Free", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Position Hold", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Coming Home", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Range Limit", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("No Serial Link", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Target Reached", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Manual Control", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("GPS OK", "NCFlag", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Motor Run", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Fly", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Calibrate", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Start", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Vario trim up", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Vario trim down", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Carefree", "FCFlags2", mousey)
            End If

            If Not errorbool Then
                errorbool = CheckErrorFlag("Alt Hold", "FCFlags2", mousey)
            End If
        End If
    End Sub

    Private Function CheckErrorFlag(ErrorName As String, ErrorColumn As String, mousey As Integer) As Boolean
        Dim gvError, column, row As Integer
        Dim errFlag, newErrFlag As Boolean

        ' Finds the row of the name by item Text. If the loop completes without a match, errFlag
        ' stays False.
        For row = 0 To Main._graphValues(Index).lwSel.Items.Count - 1
            If Main._graphValues(Index).lwSel.Items(row).Text = ErrorName Then
                errFlag = True
                Exit For
            End If
        Next
        ' A name not in the list leaves the function without a Return, so it yields False, the
        ' Boolean default.
        If errFlag Then
            errFlag = False
            If row >= 0 Then
                ' Hit test for the row: mousey must lie in (row + 1) * 10 - 9 .. (row + 1) * 10.
                ' Row 2 therefore accepts 21..30, which covers the cell drawn at 21..28.
                If ((row + 1) * 10 >= mousey) And ((row + 1) * 10 <= mousey + 9) Then
                    ' A header equal to ErrorColumn & "(Text)" ends the search, so it wins over a
                    ' plain ErrorColumn header. The column found becomes the first one displayed.
                    For column = 0 To GridView.gView.Columns.Count - 1
                        If GridView.gView.Columns(column).HeaderText = ErrorColumn Then
                            gvError = column
                            errFlag = True
                        End If

                        If GridView.gView.Columns(column).HeaderText = ErrorColumn & "(Text)" Then
                            gvError = column
                            newErrFlag = True
                            Exit For
                        End If
                    Next

                    If errFlag Or newErrFlag Then
                        GridView.gView.FirstDisplayedScrollingColumnIndex = gvError
                        Return True
                    End If
                End If
            End If
            Return False
        End If
    End Function

    Private Sub GraphViewFlags_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Redraws on show without a reset, so a zoom chosen before hiding is kept.
            UpdateGraph(False, False, False)
        End If
    End Sub

    Private Sub ToolStrip1_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter, ToolStrip1.MouseEnter, pbV.MouseEnter, pbGraph.MouseEnter
        If Me.Focused Then
            MouseEntered = True
        End If
    End Sub

    Private Sub ToolStrip1_MouseLeave(sender As Object, e As EventArgs) Handles ToolStrip1.MouseLeave
        ' Leaving the tool strip starts the timer that hides it, and moving back over the strip
        ' stops that timer.
        TimerToolStripHide.Enabled = True
    End Sub

    Private Sub TimerToolStripHide_Tick(sender As Object, e As EventArgs) Handles TimerToolStripHide.Tick
        TimerToolStripHide.Enabled = False
        ToolStrip1.Visible = False
    End Sub

    Private Sub ToolStrip1_MouseMove(sender As Object, e As MouseEventArgs) Handles ToolStrip1.MouseMove
        TimerToolStripHide.Enabled = False
    End Sub

    Private Sub GraphViewFlags_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        ' The wheel scrolls horizontally, and subtracting Delta moves right when it is rolled
        ' toward the user. Results beyond the limits are pinned to Maximum or Minimum.
        If Panel1.HorizontalScroll.Value - e.Delta > Panel1.HorizontalScroll.Maximum Then
            Panel1.HorizontalScroll.Value = Panel1.HorizontalScroll.Maximum
            Exit Sub
        End If

        If Panel1.HorizontalScroll.Value - e.Delta < Panel1.HorizontalScroll.Minimum Then
            Panel1.HorizontalScroll.Value = Panel1.HorizontalScroll.Minimum
            Exit Sub
        End If

        Panel1.HorizontalScroll.Value -= e.Delta
    End Sub

    Private Sub GetErrorFlagPos()
        Dim row As Integer
        Dim errFlag As Boolean

        ' Finds the ErrorCode row by Text. Its top is row * 10, so row 2 gives 20 and a hover band
        ' of 20 to 29.
        For row = 0 To Main._graphValues(Index).lwSel.Items.Count - 1
            If Main._graphValues(Index).lwSel.Items(row).Text = "ErrorCode" Then
                errFlag = True
                Exit For
            End If
        Next

        If errFlag Then
            ErrorFlagYMin = row * 10
            ErrorFlag = True
        Else
            ErrorFlagYMin = 0
            ErrorFlag = False
        End If
    End Sub

    Private Sub pbGraph_MouseLeave(sender As Object, e As EventArgs) Handles pbGraph.MouseLeave
        ' Hides the error tooltip once the pointer leaves the graph.
        lblErrorCode.Visible = False
    End Sub
End Class
