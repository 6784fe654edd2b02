''' <summary>
''' The course window: the path of the loaded log over a map background and the copter icon at the
''' current point (Main.SyncTime). pbCourse.BackgroundImage holds the map, pbCourse.Image the path
''' and the waypoints, pbCopterPos the icon. Every map type shares one frame: the drawn part of the
''' track centred, at a web map zoom level, one pixel as wide in metres as it is high.
''' </summary>
Public Class Map

    ''' <summary>
    ''' A waypoint as the log shows it: the track point at which the waypoint number (WP(1)) changes
    ''' to a new one above 0; name is that number. The log holds no waypoint positions of its own.
    ''' </summary>
    Structure Waypoints
        Dim lat As Double
        Dim lon As Double
        Dim name As String
    End Structure

    Public _Waypoints() As Waypoints
    ''' <summary>
    ''' Zoom level as the web map services count it (1 to 20, each level doubles the scale); 0 is
    ''' automatic: the highest level at which the drawn part fits.
    ''' </summary>
    Public zoom As Integer = 0
    ''' <summary>
    ''' Width in pixels of the path at the highest speed (altitude when swapAltSpeedSettings) of the
    ''' drawn part; 0 draws the whole path 2 pixels wide.
    ''' </summary>
    Public maxPathSize As Integer = 6
    ''' <summary>
    ''' The path darkens with lower altitude (speed when swapAltSpeedSettings); InvertBrightness
    ''' darkens it with higher ones instead.
    ''' </summary>
    Public Brightness As Boolean
    Public swapAltSpeedSettings As Boolean
    Public InvertBrightness As Boolean
    Public pathColor As Color = Color.FromArgb(180, 255, 80, 255)
    Public backColorNoMap As Color = Color.Silver
    ''' <summary>
    ''' Centre of the map last drawn, -1 when none. A full draw with another centre fetches a new
    ''' background, so setting them to -1 makes the next one fetch it again.
    ''' </summary>
    Public lastavglat As Double = -1
    Public lastavglon As Double = -1
    ''' <summary>False makes the next UpdatePos draw the whole map again.</summary>
    Public FullMapDrawn As Boolean
    ''' <summary>The last ten custom maps, the oldest first; the menu lists the newest first.</summary>
    Public RecentMaps(9) As String

    ''' <summary>
    ''' The frame of the map last drawn: longitude and latitude of the upper left corner and the
    ''' degrees of one pixel across and down.
    ''' </summary>
    Dim lon0, lat0, dx, dy As Double
    ''' <summary>The zoom level the last full draw used, automatic or not.</summary>
    Dim shownLevel As Integer
    ''' <summary>Inclusive range of track points drawn: the GridView selection, or the whole track.</summary>
    Dim firstSeg As Long
    Dim lastSeg As Long
    ''' <summary>
    ''' The range of the values that set the width and the brightness of the path over the drawn
    ''' part, so the look of a piece does not change while Paint or Trail moves on.
    ''' </summary>
    Dim minsize, maxsize, minbright, maxbright As Double
    ''' <summary>The map service request of the background shown; "" when it is not from the service.</summary>
    Dim lastRequest As String = ""
    Dim customMap As Image
    ''' <summary>
    ''' The six lines of the custom map's world file: A, D, B, E, C, F. A pixel at column col and
    ''' row row has its centre at longitude A * col + B * row + C, latitude D * col + E * row + F.
    ''' </summary>
    Dim customWorld(5) As Double
    Dim customIcon As Image

    Public Sub New()
        InitializeComponent()
        ' Under Mono the finalizer of the trail length box's tool strip host disposes the box when
        ' the program ends, and the tool strip's layout then throws on the finalizer thread.
        GC.SuppressFinalize(tscbTrailLength)
    End Sub

    Private Sub Map_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hidden, not closed, so the instance keeps its settings for the next show.
        e.Cancel = True
        Me.Visible = False
    End Sub

    Private Sub Map_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move, Me.Resize
        ' A minimized window reports a placeholder position, which must not be saved.
        If Me.WindowState <> FormWindowState.Minimized Then
            Main.MKCoursePos = Me.Location
            Main.MKCourseSiz = Me.Size
            ' A new size needs a new background; the timer waits until the resizing ends.
            If Me.Visible Then TimerWinSizeChanged.Enabled = True
        End If
    End Sub

    Private Sub TimerWinSizeChanged_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerWinSizeChanged.Tick
        TimerWinSizeChanged.Enabled = False
        UpdateMap()
    End Sub

    ''' <summary>
    ''' Draws the map again for the loaded log: the range, the frame, the background (fetched from
    ''' the map service only when its request or the centre changed), the path and the copter.
    ''' </summary>
    Public Sub UpdateMap()
        ' A minimized window has no size to draw into.
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Or Main.BadGPXFile Or Main.isLoading Or pbCourse.Width = 0 Or pbCourse.Height = 0 Then Exit Sub

        ' Both selection bounds at 0 means nothing is selected, so the whole track is drawn.
        If GridView.firstselected <> 0 Or GridView.lastselected <> 0 Then
            firstSeg = GridView.firstselected
            lastSeg = GridView.lastselected
        Else
            firstSeg = 0
            lastSeg = Main.MKGPX.trk.trkseg.trkpt.Length - 1
        End If

        ' The box around the drawn points, points without a fix (0, 0) left out, and the range of
        ' their width and brightness values.
        Dim minlat As Double = 90, maxlat As Double = -90, minlon As Double = 180, maxlon As Double = -180
        minsize = Double.MaxValue : maxsize = Double.MinValue : minbright = Double.MaxValue : maxbright = Double.MinValue
        For i As Long = firstSeg To lastSeg
            minsize = Math.Min(minsize, SizeValue(i))
            maxsize = Math.Max(maxsize, SizeValue(i))
            minbright = Math.Min(minbright, BrightnessValue(i))
            maxbright = Math.Max(maxbright, BrightnessValue(i))
            If Lat(i) = 0 And Lon(i) = 0 Then Continue For
            minlat = Math.Min(minlat, Lat(i))
            maxlat = Math.Max(maxlat, Lat(i))
            minlon = Math.Min(minlon, Lon(i))
            maxlon = Math.Max(maxlon, Lon(i))
        Next
        If minlat > maxlat Then Exit Sub
        Dim avglat As Double = (minlat + maxlat) / 2
        Dim avglon As Double = (minlon + maxlon) / 2

        ' At level n the world is 256 * 2^n pixels around; a degree of longitude is cos(lat) times
        ' as long as one of latitude, so a pixel spans fewer degrees down than across.
        Dim w As Integer = pbCourse.Width, h As Integer = pbCourse.Height
        Dim coslat As Double = Math.Cos(avglat * Math.PI / 180)
        shownLevel = zoom
        If zoom = 0 Then
            ' 20 pixels are kept free on each side for the icon.
            shownLevel = 20
            Do While shownLevel > 1 And ((maxlon - minlon) * 256 * 2 ^ shownLevel / 360 > w - 40 Or (maxlat - minlat) * 256 * 2 ^ shownLevel / 360 / coslat > h - 40)
                shownLevel -= 1
            Loop
        End If
        dx = 360 / 256 / 2 ^ shownLevel
        dy = dx * coslat
        lon0 = avglon - dx * w / 2
        lat0 = avglat + dy * h / 2

        pbCourse.BackColor = backColorNoMap
        If NoMapToolStripMenuItem.Checked Then
            pbCourse.BackgroundImage = Nothing
            lastRequest = ""
        ElseIf CustomMapToolStripMenuItem.Checked Then
            pbCourse.BackgroundImage = DrawCustomMap(w, h)
            lastRequest = ""
        Else
            ' The service answers an area (west, south, east, north in degrees) and a size in
            ' pixels with an image of that size.
            Dim request As String = My.Settings.MapService & "?type=" & MapType() & "&bbox=" & Str(lon0).Trim & "," & Str(lat0 - dy * h).Trim & "," & Str(lon0 + dx * w).Trim & "," & Str(lat0).Trim & "&width=" & w & "&height=" & h
            If avglat <> lastavglat Or avglon <> lastavglon Or request <> lastRequest Then
                Try
                    Using client As New System.Net.WebClient
                        pbCourse.BackgroundImage = Image.FromStream(New IO.MemoryStream(client.DownloadData(request)))
                    End Using
                    lastRequest = request
                Catch ex As Exception
                    pbCourse.BackgroundImage = Nothing
                    lastRequest = ""
                    Main.tslblStatus.Text = "No map from the map service " & My.Settings.MapService & ": " & ex.Message
                End Try
            End If
        End If
        lastavglat = avglat
        lastavglon = avglon

        ' The waypoints of the drawn part.
        Dim wps As New List(Of Waypoints)
        For i As Long = firstSeg To lastSeg
            Dim wp As String = Main.MKGPX.trk.trkseg.trkpt(i).ext.WP(1)
            If wp <> "0" And (i = 0 OrElse wp <> Main.MKGPX.trk.trkseg.trkpt(i - 1).ext.WP(1)) Then
                wps.Add(New Waypoints With {.lat = Lat(i), .lon = Lon(i), .name = wp})
            End If
        Next
        _Waypoints = wps.ToArray

        DrawPath()
        PlaceCopter()
        FullMapDrawn = True
    End Sub

    ''' <summary>
    ''' Moves the copter to the current point and draws the path again where the path mode follows
    ''' the current point; the whole map when FullMapDrawn is False or none is drawn.
    ''' </summary>
    Public Sub UpdatePos()
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Then Exit Sub
        If Not FullMapDrawn Or lastavglat = -1 Then
            UpdateMap()
        Else
            If PaintToolStripMenuItem.Checked Or TrailToolStripMenuItem.Checked Then DrawPath()
            PlaceCopter()
        End If
    End Sub

    ''' <summary>
    ''' Draws the path of the path mode and the waypoints into pbCourse.Image. Full draws the drawn
    ''' part, Paint its points up to the current one, Trail the last tscbTrailLength of those, None
    ''' no path. Each piece takes its width and brightness from the point it leads to.
    ''' </summary>
    Private Sub DrawPath()
        Dim bmp As New Bitmap(pbCourse.Width, pbCourse.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Dim first As Long = firstSeg
        Dim last As Long = lastSeg
        Dim cur As Long = Main.SyncTime(Me)
        If PaintToolStripMenuItem.Checked Or TrailToolStripMenuItem.Checked Then last = Math.Min(cur, lastSeg)
        If TrailToolStripMenuItem.Checked Then first = Math.Max(firstSeg, cur - CInt(Val(tscbTrailLength.Text)) + 1)
        If NoneToolStripMenuItem.Checked Then last = first

        Dim prev As Long = -1
        For i As Long = first To last
            If Lat(i) = 0 And Lon(i) = 0 Then Continue For
            If prev <> -1 Then
                Dim width As Single = 2
                If maxPathSize > 0 And maxsize > minsize Then width = 1 + maxPathSize * (SizeValue(i) - minsize) / (maxsize - minsize)
                Dim c As Color = pathColor
                If Brightness And maxbright > minbright Then
                    Dim k As Double = (BrightnessValue(i) - minbright) / (maxbright - minbright)
                    If InvertBrightness Then k = 1 - k
                    ' The lowest value keeps a fifth of the colour, so the path never turns black.
                    k = 0.2 + 0.8 * k
                    c = Color.FromArgb(c.A, CInt(c.R * k), CInt(c.G * k), CInt(c.B * k))
                End If
                Dim pen As New Pen(c, width)
                pen.StartCap = Drawing2D.LineCap.Round
                pen.EndCap = Drawing2D.LineCap.Round
                g.DrawLine(pen, ToScreen(Lat(prev), Lon(prev)), ToScreen(Lat(i), Lon(i)))
                pen.Dispose()
            End If
            prev = i
        Next

        For Each wp As Waypoints In _Waypoints
            Dim p As PointF = ToScreen(wp.lat, wp.lon)
            g.DrawEllipse(Pens.Yellow, p.X - 5, p.Y - 5, 10, 10)
            g.DrawString(wp.name, Me.Font, Brushes.Yellow, p.X + 6, p.Y - 14)
        Next
        g.Dispose()
        pbCourse.Image = bmp
    End Sub

    ''' <summary>
    ''' Puts the icon of the aircraft type, turned by the heading, with its centre on the current
    ''' point. The heading is compass value 3, or 0 in old logs with two values (as in the OSD).
    ''' </summary>
    Private Sub PlaceCopter()
        Dim cur As Long = Main.SyncTime(Me)
        Dim icon As Image = Nothing
        If QuadToolStripMenuItem.Checked Then icon = My.Resources.Q4_
        If QuadXToolStripMenuItem.Checked Then icon = My.Resources.Q4x
        If Y6ToolStripMenuItem.Checked Then icon = My.Resources.Y6
        If HexaToolStripMenuItem.Checked Then icon = My.Resources.Hexa
        If OctoToolStripMenuItem.Checked Then icon = My.Resources.Octo
        If CustomToolStripMenuItem.Checked Then icon = customIcon
        If icon Is Nothing Then
            pbCopterPos.Visible = False
            Exit Sub
        End If
        Dim compass() As Double = Main.MKGPX.trk.trkseg.trkpt(cur).ext.Compass
        Dim heading As Double = compass(0)
        If compass.Length > 2 Then heading = compass(3)
        pbCopterPos.Size = icon.Size
        pbCopterPos.Image = OSD.RotateImage(icon, CSng(heading))
        Dim p As PointF = ToScreen(Lat(cur), Lon(cur))
        pbCopterPos.Location = New Point(CInt(p.X - icon.Width / 2), CInt(p.Y - icon.Height / 2))
        pbCopterPos.Visible = True
    End Sub

    ''' <summary>The pixel of pbCourse at which a position lies in the frame last drawn.</summary>
    Friend Function ToScreen(ByVal lat As Double, ByVal lon As Double) As PointF
        Return New PointF(CSng((lon - lon0) / dx), CSng((lat0 - lat) / dy))
    End Function

    Private Function Lat(ByVal i As Long) As Double
        Return Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(i).lat)
    End Function

    Private Function Lon(ByVal i As Long) As Double
        Return Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(i).lon)
    End Function

    ''' <summary>Ground speed (cm/s) of a point, or its barometric height when swapped.</summary>
    Private Function SizeValue(ByVal i As Long) As Double
        If swapAltSpeedSettings Then Return Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0))
        Return Main.MKGPX.trk.trkseg.trkpt(i).ext.GroundSpeed
    End Function

    ''' <summary>Barometric height of a point, or its ground speed when swapped.</summary>
    Private Function BrightnessValue(ByVal i As Long) As Double
        If swapAltSpeedSettings Then Return Main.MKGPX.trk.trkseg.trkpt(i).ext.GroundSpeed
        Return Main.ToDouble(Main.MKGPX.trk.trkseg.trkpt(i).ext.Altimeter(0))
    End Function

    ''' <summary>The map service's name of the checked online map type.</summary>
    Private Function MapType() As String
        If SatToolStripMenuItem.Checked Then Return "satellite"
        If MapToolStripMenuItem.Checked Then Return "roadmap"
        If TerrainToolStripMenuItem.Checked Then Return "terrain"
        Return "hybrid"
    End Function

    ''' <summary>
    ''' The custom map placed by its world file into the frame: its corners (pixel edges, half a
    ''' pixel off the centres the world file gives) go to their positions on screen.
    ''' </summary>
    Private Function DrawCustomMap(ByVal w As Integer, ByVal h As Integer) As Image
        Dim bmp As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(backColorNoMap)
        Dim corners(2) As PointF
        Dim edges() As Point = {New Point(0, 0), New Point(customMap.Width, 0), New Point(0, customMap.Height)}
        For i As Integer = 0 To corners.Length - 1
            Dim col As Double = edges(i).X - 0.5, row As Double = edges(i).Y - 0.5
            corners(i) = ToScreen(customWorld(1) * col + customWorld(3) * row + customWorld(5), customWorld(0) * col + customWorld(2) * row + customWorld(4))
        Next
        g.DrawImage(customMap, corners)
        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' The icon of the Custom aircraft type: CustomIcon.png beside the program, when there is one.
    ''' </summary>
    Public Sub LoadCustomIcon()
        Dim file As String = IO.Path.Combine(Application.StartupPath, "CustomIcon.png")
        If IO.File.Exists(file) Then customIcon = Image.FromFile(file)
    End Sub

    ''' <summary>
    ''' Puts a custom map file at the end of RecentMaps (moving it there when listed already, the
    ''' oldest dropping out of a full list) and lists them in the menu, the newest first. Main adds
    ''' the saved ones in their saved order, so the order survives a restart. "" is skipped.
    ''' </summary>
    Public Sub AddRecent(ByVal file As String)
        If file = "" Then Exit Sub
        Dim list As New List(Of String)(RecentMaps.Where(Function(m) m <> "" And m <> file))
        list.Add(file)
        If list.Count > RecentMaps.Length Then list.RemoveAt(0)
        RecentMaps = New String(RecentMaps.Length - 1) {}
        list.CopyTo(RecentMaps)
        RecentMapsToolStripMenuItem.DropDownItems.Clear()
        For i As Integer = list.Count - 1 To 0 Step -1
            RecentMapsToolStripMenuItem.DropDownItems.Add(list(i), Nothing, AddressOf RecentMap_Click)
        Next
    End Sub

    Private Sub RecentMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenFileDialog2.FileName = sender.Text
        CustomMapToolStripMenuItem_Click("Load", Nothing)
    End Sub

    ''' <summary>
    ''' Checks one item of a menu of choices, unchecks the others and draws the whole map again.
    ''' </summary>
    Private Sub CheckOnly(ByVal item As ToolStripMenuItem)
        For Each other As ToolStripItem In item.Owner.Items
            If TypeOf other Is ToolStripMenuItem Then CType(other, ToolStripMenuItem).Checked = other Is item
        Next
        FullMapDrawn = False
        UpdatePos()
    End Sub

    ' Main applies saved settings through these handlers, with itself as sender.

    Public Sub QuadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadToolStripMenuItem.Click
        CheckOnly(QuadToolStripMenuItem)
    End Sub

    Public Sub QuadXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadXToolStripMenuItem.Click
        CheckOnly(QuadXToolStripMenuItem)
    End Sub

    Public Sub Y6ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Y6ToolStripMenuItem.Click
        CheckOnly(Y6ToolStripMenuItem)
    End Sub

    Public Sub HexaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HexaToolStripMenuItem.Click
        CheckOnly(HexaToolStripMenuItem)
    End Sub

    Public Sub OctoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OctoToolStripMenuItem.Click
        CheckOnly(OctoToolStripMenuItem)
    End Sub

    Public Sub CustomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomToolStripMenuItem.Click
        CheckOnly(CustomToolStripMenuItem)
    End Sub

    Public Sub FullToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullToolStripMenuItem.Click
        CheckOnly(FullToolStripMenuItem)
    End Sub

    Public Sub NoneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoneToolStripMenuItem.Click
        CheckOnly(NoneToolStripMenuItem)
    End Sub

    Public Sub PaintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PaintToolStripMenuItem.Click
        CheckOnly(PaintToolStripMenuItem)
    End Sub

    Public Sub TrailToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrailToolStripMenuItem.Click
        CheckOnly(TrailToolStripMenuItem)
    End Sub

    Private Sub tscbTrailLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tscbTrailLength.SelectedIndexChanged
        UpdatePos()
    End Sub

    Public Sub HybrideToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HybrideToolStripMenuItem.Click
        CheckOnly(HybrideToolStripMenuItem)
    End Sub

    Public Sub SatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SatToolStripMenuItem.Click
        CheckOnly(SatToolStripMenuItem)
    End Sub

    Public Sub MapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapToolStripMenuItem.Click
        CheckOnly(MapToolStripMenuItem)
    End Sub

    Public Sub TerrainToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TerrainToolStripMenuItem.Click
        CheckOnly(TerrainToolStripMenuItem)
    End Sub

    Public Sub NoMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoMapToolStripMenuItem.Click
        CheckOnly(NoMapToolStripMenuItem)
    End Sub

    ''' <summary>
    ''' Asks for a map image, or takes OpenFileDialog2.FileName without asking when sender is
    ''' "Load" (saved settings, recent maps). The image is placed by its world file, which lies
    ''' beside it with the image's extension made of its first and last letter and a w (map.png:
    ''' map.pgw, map.jpg: map.jgw). Without one the map type stays as it is.
    ''' </summary>
    Public Sub CustomMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomMapToolStripMenuItem.Click
        If TypeOf sender Is String Then
            If OpenFileDialog2.FileName = "" Then Exit Sub
        ElseIf OpenFileDialog2.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim file As String = OpenFileDialog2.FileName
        Dim ext As String = IO.Path.GetExtension(file)
        Dim worldFile As String = IO.Path.ChangeExtension(file, ext.Substring(1, 1) & ext.Substring(ext.Length - 1) & "w")
        Try
            Dim lines() As String = IO.File.ReadAllLines(worldFile)
            For i As Integer = 0 To customWorld.Length - 1
                customWorld(i) = Main.ToDouble(lines(i).Trim)
            Next
            customMap = Image.FromFile(file)
        Catch ex As Exception
            MsgBox("Can not use the custom map " & file & vbCrLf & "It needs its world file " & worldFile & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "MK GPXTool - Error")
            Exit Sub
        End Try
        AddRecent(file)
        CheckOnly(CustomMapToolStripMenuItem)
    End Sub

    Private Sub tsbZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbZoom.Click
        zoom = 0
        tsbZoom.Text = "Zoom(Auto)"
        FullMapDrawn = False
        UpdatePos()
    End Sub

    Private Sub tsbZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbZoomIn.Click, tsbZoomOut.Click
        ' From automatic zoom the steps start at the level it chose.
        If zoom = 0 Then zoom = shownLevel
        If sender Is tsbZoomIn Then zoom = Math.Min(zoom + 1, 20) Else zoom = Math.Max(zoom - 1, 1)
        tsbZoom.Text = "Zoom(" & zoom & ")"
        FullMapDrawn = False
        UpdatePos()
    End Sub

    Private Sub tsbSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSettings.Click
        MapSettings.ShowDialog(Me)
    End Sub
End Class
