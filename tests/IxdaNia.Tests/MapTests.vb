''' <summary>
''' Helpers of the map tests (the log folder is the parser tests'): the flight in the map, the
''' screen point and the path pixel of a track point, and a custom map image with its world file.
''' </summary>
Module MapHelpers
    ''' <summary>
    ''' The flight in the map opened by the toolbar button: the whole track (no GridView range), no
    ''' map background.
    ''' </summary>
    Public Sub ShowFlightMap()
        OpenFlight()
        Ui(Sub()
               Forms.GridView.firstselected = 0
               Forms.GridView.lastselected = 0
               Forms.Main.tsbOpenCourse.PerformClick()
               Forms.Map.NoMapToolStripMenuItem.PerformClick()
           End Sub)
    End Sub

    Public Function Lat(i As Integer) As Double
        Return Ui(Function() IxdaNia.Main.ToDouble(Forms.Main.MKGPX.trk.trkseg.trkpt(i).lat))
    End Function

    Public Function Lon(i As Integer) As Double
        Return Ui(Function() IxdaNia.Main.ToDouble(Forms.Main.MKGPX.trk.trkseg.trkpt(i).lon))
    End Function

    ''' <summary>The pixel of the map at which track point i lies.</summary>
    Public Function At(i As Integer) As Point
        Dim lt As Double = Lat(i), ln As Double = Lon(i)
        Return Ui(Function() Point.Round(Forms.Map.ToScreen(lt, ln)))
    End Function

    ''' <summary>Whether the path image is painted at track point i.</summary>
    Public Function PathAt(i As Integer) As Boolean
        Dim p As Point = At(i)
        Return Ui(Function() CType(Forms.Map.pbCourse.Image, Bitmap).GetPixel(p.X, p.Y).A > 0)
    End Function

    ''' <summary>
    ''' A 200 x 120 blue map image with a red 9 x 9 square whose centre pixel (150, 40) lies on
    ''' lat/lon, 0.00001° a pixel, and its world file (unless noWorldFile). Returns the image file.
    ''' </summary>
    Public Function CustomMap(name As String, lat As Double, lon As Double, Optional noWorldFile As Boolean = False) As String
        Dim png As String = Path.Combine(AppHost.Dir, name & ".png")
        Using bmp As New Bitmap(200, 120), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Blue)
            g.FillRectangle(Brushes.Red, 146, 36, 9, 9)
            bmp.Save(png, Imaging.ImageFormat.Png)
        End Using
        If noWorldFile Then Return png
        Dim inv = Globalization.CultureInfo.InvariantCulture
        File.WriteAllLines(Path.ChangeExtension(png, "pgw"), {"0.00001", "0", "0", "-0.00001", (lon - 150 * 0.00001).ToString(inv), (lat + 40 * 0.00001).ToString(inv)})
        Return png
    End Function
End Module

''' <summary>The map window with the sample flight loaded.</summary>
Public Class MapTests
    Public Sub New()
        AppHost.Start(LogFolderIni())
    End Sub

    <Fact>
    Public Sub ToggleMapDrawsTheTrackAndTheIconFollowsTheCurrentPoint()
        ' Closing only hides the window, so Toggle Map shows it again.
        Ui(Sub() Forms.Map.Close())
        OpenFlight()
        Ui(Sub() Call_(Forms.Player, "btnFirst_Click", Nothing, Nothing))
        Ui(Sub() Forms.Main.ShowMapToolStripMenuItem.PerformClick())
        Assert.True(Ui(Function() Forms.Map.Visible And Forms.Map.pbCopterPos.Visible))
        For Each i As Integer In {0, 10, 20}
            Assert.True(PathAt(i + 5))
            Dim icon As Rectangle = Ui(Function() Forms.Map.pbCopterPos.Bounds)
            Assert.InRange(icon.X + icon.Width / 2 - At(i).X, -1, 1)
            Assert.InRange(icon.Y + icon.Height / 2 - At(i).Y, -1, 1)
            ' The player's +10 button moves the current point on.
            Ui(Sub() Call_(Forms.Player, "btn10plus_Click", Nothing, Nothing))
        Next
        Ui(Sub() Forms.Main.ShowMapToolStripMenuItem.PerformClick())
        Assert.False(Ui(Function() Forms.Map.Visible))
    End Sub

    <Fact>
    Public Sub DrawnPartIsTheGridViewRangeFittedIntoTheWindow()
        ShowFlightMap()
        ' {first, last selected; first, last point drawn}. 0, 0 is no range: the whole track; a
        ' range from point 0 is a range all the same.
        For Each r As Integer() In {New Integer() {0, 0, 0, 39}, New Integer() {0, 20, 0, 20}, New Integer() {25, 35, 25, 35}}
            Ui(Sub()
                   Forms.GridView.firstselected = r(0)
                   Forms.GridView.lastselected = r(1)
                   Call_(Forms.GridView, "TimerRedrawViews_Tick", Nothing, Nothing)
               End Sub)
            Dim drawn = Enumerable.Range(r(2), r(3) - r(2) + 1)
            Dim pts = drawn.Select(Function(i) At(i)).ToList()
            Dim size As Size = Ui(Function() Forms.Map.pbCourse.Size)
            ' 20 pixels are kept free around the drawn part; at the next zoom level it would not fit.
            Assert.All(pts, Sub(p) Assert.True(p.X >= 19 And p.X <= size.Width - 19 And p.Y >= 19 And p.Y <= size.Height - 19))
            Assert.True(pts.Max(Function(p) p.X) - pts.Min(Function(p) p.X) > (size.Width - 40) / 2 Or pts.Max(Function(p) p.Y) - pts.Min(Function(p) p.Y) > (size.Height - 40) / 2)
            Dim lats = drawn.Select(Function(i) Lat(i)).ToList()
            Assert.Equal((lats.Min + lats.Max) / 2, Ui(Function() Forms.Map.lastavglat), 9)
            ' The waypoints are where the log's waypoint number changes: points 10, 20 and 30.
            Dim names = Ui(Function() Forms.Map._Waypoints.Select(Function(w) w.name).ToArray())
            Assert.Equal({"1", "2", "3"}.Where(Function(n) CInt(n) * 10 >= r(2) And CInt(n) * 10 <= r(3)), names)
        Next
    End Sub

    <Fact>
    Public Sub PathModesDrawTheirPartAroundTheCurrentPointAndMapSettingsApply()
        ShowFlightMap()
        Ui(Sub() Forms.Main.SyncTime(Forms.Main) = 20)
        ' The trail is 5 points long: 16 to 20.
        Ui(Sub() Forms.Map.tscbTrailLength.SelectedIndex = 0)
        For Each m In {"Full:5,17,30", "Paint:5,17", "Trail:17", "None:"}
            Dim mode() As String = m.Split(":"c)
            Ui(Sub() CType(Call_(Forms.Map, "_" & mode(0) & "ToolStripMenuItem"), ToolStripMenuItem).PerformClick())
            For Each i In {5, 17, 30}
                Assert.Equal(("," & mode(1) & ",").Contains("," & i & ","), PathAt(i))
            Next
        Next
        ' The toolbar's Settings opens MapSettings (modal); its Ok applies the path colour.
        Ui(Sub() Forms.Map.FullToolStripMenuItem.PerformClick())
        AppHost.Main.BeginInvoke(New Action(Sub() Forms.Map.tsbSettings.PerformClick()))
        Dim until As Date = Now.AddSeconds(10)
        Do Until Ui(Function() Forms.MapSettings.Visible) OrElse Now > until
            Threading.Thread.Sleep(100)
        Loop
        ' Alpha 100 on the slider, then blue picked in the colour dialog: blue at alpha 100.
        Ui(Sub()
               Forms.MapSettings.tbAlpha.Value = 100
               Forms.Main.BeginInvoke(New Action(Sub() Forms.MapSettings.btnOpenColorDialog.PerformClick()))
           End Sub)
        Dim dlg As ColorDialog = Ui(Function() Forms.MapSettings.ColorDialog1)
        WaitUntil(Function() Ui(Function() CType(Call_(dlg, "form"), Form).Visible))
        Ui(Sub()
               Call_(Call_(dlg, "baseColorControl"), "SetColor", Color.Blue)
               Call_(dlg, "OnClickOkButton", dlg, EventArgs.Empty)
           End Sub)
        ' Ok ends the dialog's loop only later: MapSettings reads the colour once it has closed.
        WaitUntil(Function() Not Ui(Function() CType(Call_(dlg, "form"), Form).Visible))
        Assert.Equal(Color.FromArgb(100, Color.Blue), Ui(Function() Forms.MapSettings.Panel1.BackColor))
        Ui(Sub()
               Forms.MapSettings.Panel1.BackColor = Color.Red
               Forms.MapSettings.btnOk.PerformClick()
           End Sub)
        Dim p As Point = At(5)
        Assert.Equal(Color.Red.ToArgb() And &HFFFFFF, Ui(Function() CType(Forms.Map.pbCourse.Image, Bitmap).GetPixel(p.X, p.Y).ToArgb()) And &HFFFFFF)
    End Sub

    <Fact>
    Public Sub CustomMapIsPlacedByItsWorldFile()
        ShowFlightMap()
        ' The red square of the image lies on point 12.
        Dim placed As String = CustomMap("placed", Lat(12), Lon(12))
        Dim bare As String = CustomMap("bare", Lat(12), Lon(12), True)
        Ui(Sub()
               Forms.Map.OpenFileDialog2.FileName = bare
               Forms.Map.CustomMapToolStripMenuItem_Click("Load", Nothing)
           End Sub)
        Assert.Contains(Messages, Function(m) m.StartsWith("Can not use the custom map " & bare))
        Assert.True(Ui(Function() Forms.Map.NoMapToolStripMenuItem.Checked))
        Ui(Sub()
               Forms.Map.OpenFileDialog2.FileName = placed
               Forms.Map.CustomMapToolStripMenuItem_Click("Load", Nothing)
           End Sub)
        Assert.True(Ui(Function() Forms.Map.CustomMapToolStripMenuItem.Checked))
        Assert.DoesNotContain(bare, Ui(Function() Forms.Map.RecentMaps))
        Assert.Contains(placed, Ui(Function() Forms.Map.RecentMaps))
        For Each i In {12, 30}
            Dim p As Point = At(i)
            Assert.Equal(If(i = 12, Color.Red, Color.Blue).ToArgb(), Ui(Function() CType(Forms.Map.pbCourse.BackgroundImage, Bitmap).GetPixel(p.X, p.Y).ToArgb()))
        Next
    End Sub

    <Fact>
    Public Sub OnlineMapTypesAskTheServiceForTheDrawnAreaOnce()
        ' A service on this machine that answers every request with a small image.
        ShowFlightMap()
        Dim requests As New List(Of Specialized.NameValueCollection)
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:18787/")
        listener.Start()
        Threading.Tasks.Task.Run(Sub()
                                     Do
                                         Dim ctx = listener.GetContext()
                                         requests.Add(ctx.Request.QueryString)
                                         Dim png As New MemoryStream
                                         Call New Bitmap(2, 2).Save(png, Imaging.ImageFormat.Png)
                                         ctx.Response.OutputStream.Write(png.ToArray(), 0, CInt(png.Length))
                                         ctx.Response.Close()
                                     Loop
                                 End Sub)
        IxdaNia.My.MySettings.Default("MapService") = "http://127.0.0.1:18787/map"
        Ui(Sub() Forms.Map.SatToolStripMenuItem.PerformClick())
        ' Moving on and drawing the same area again asks nothing new.
        Ui(Sub() Call_(Forms.Player, "btn10plus_Click", Nothing, Nothing))
        Ui(Sub() Forms.Map.FullToolStripMenuItem.PerformClick())
        Ui(Sub() Forms.Map.TerrainToolStripMenuItem.PerformClick())
        Assert.Equal({"satellite", "terrain"}, requests.Select(Function(q) q("type")))
        Dim box() As Double = requests(0)("bbox").Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Dim size As Size = Ui(Function() Forms.Map.pbCourse.Size)
        Assert.Equal({size.Width.ToString, size.Height.ToString}, {requests(0)("width"), requests(0)("height")})
        Assert.Equal((box(0) + box(2)) / 2, Ui(Function() Forms.Map.lastavglon), 9)
        Assert.All(Enumerable.Range(0, 40), Sub(i) Assert.True(Lon(i) > box(0) And Lon(i) < box(2) And Lat(i) > box(1) And Lat(i) < box(3)))
        Assert.NotNull(Ui(Function() Forms.Map.pbCourse.BackgroundImage))
        ' No service: no background, and the status bar says why.
        listener.Stop()
        Ui(Sub() Forms.Map.MapToolStripMenuItem.PerformClick())
        Assert.Null(Ui(Function() Forms.Map.pbCourse.BackgroundImage))
        Assert.StartsWith("No map from the map service http://127.0.0.1:18787/map", Ui(Function() Forms.Main.tslblStatus.Text))
    End Sub
End Class

''' <summary>The map's settings and recent maps through a restart (the ini).</summary>
Public Class MapRestartTests
    <Fact>
    Public Sub MapSettingsAndRecentMapsComeBackAfterARestart()
        Dim older As String = CustomMap("older", 48.1376789, 11.5765149)
        Dim newer As String = CustomMap("newer", 48.1376789, 11.5765149)
        ' Octo, Trail, trail length index 0, custom map, zoom 15, path size 12, brightness, swapped,
        ' not inverted, path colour 200,10,20,30, background 255,1,2,3.
        AppHost.Start("LogsDirectory=" & vbCrLf & "MKCourseWindowX/Y/W/H/VIS=50,60,400,300,0" & vbCrLf & "MKCourseCustomMapFile=" & newer & vbCrLf &
                      "MKCourseRecentMapFile=" & older & vbCrLf & "MKCourseRecentMapFile=" & newer & vbCrLf & "MKCourseRecentMapFile=" & vbCrLf &
                      "MKCourseSettings=4,3,0,5,15,12,True,True,False,200,10,20,30,255,1,2,3" & vbCrLf)
        Ui(Sub()
               Dim m = Forms.Map
               Assert.True(m.OctoToolStripMenuItem.Checked And Not m.QuadToolStripMenuItem.Checked And m.TrailToolStripMenuItem.Checked And m.CustomMapToolStripMenuItem.Checked)
               Assert.Equal("5", m.tscbTrailLength.Text)
               Assert.Equal("Zoom(15)", m.tsbZoom.Text)
               Assert.True(m.maxPathSize = 12 And m.Brightness And m.swapAltSpeedSettings And Not m.InvertBrightness)
               Assert.Equal(Color.FromArgb(200, 10, 20, 30), m.pathColor)
               Assert.Equal(Color.FromArgb(255, 1, 2, 3), m.backColorNoMap)
               Assert.Equal(New Rectangle(50, 60, 400, 300), m.Bounds)
               Assert.True(m.Visible)
               ' The menu lists the newest first.
               Assert.Equal({newer, older}, m.RecentMapsToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text))
               m.SatToolStripMenuItem.PerformClick()
               m.tsbZoomIn.PerformClick()
           End Sub)
        ' Main saves into the config slot it started with (the registry's LastConfig).
        Dim slot As Integer = Ui(Function() CInt(Call_(Forms.Main, "CurrentSetting")))
        AppHost.Stop()
        Dim ini() As String = File.ReadAllLines(Path.Combine(Dir, If(slot = 0, "IxdaNia.ini", "IxdaNia_" & slot + 1 & ".ini")))
        Assert.Contains("MKCourseWindowX/Y/W/H/VIS=50,60,400,300,0", ini)
        Dim recent As Integer = Array.IndexOf(ini, "MKCourseCustomMapFile=" & newer) + 1
        Assert.Equal({"MKCourseRecentMapFile=" & older, "MKCourseRecentMapFile=" & newer, "MKCourseRecentMapFile="}, ini.Skip(recent).Take(3))
        Assert.Contains("MKCourseSettings=4,3,0,1,16,12,True,True,False,200,10,20,30,255,1,2,3", ini)
    End Sub
End Class
