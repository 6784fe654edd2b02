''' <summary>
''' Stands in for the web map service that the Map window takes its Hybrid, Satellite, Map and
''' Terrain backgrounds from (the setting MapService, http://127.0.0.1:8787/map by default).
''' It listens on http://127.0.0.1:PORT/ (PORT: the first argument, else 8787) and answers
''' ?type=hybrid|satellite|roadmap|terrain&amp;bbox=west,south,east,north&amp;width=W&amp;height=H
''' with a PNG of W x H pixels: a plain background for the type and a latitude/longitude grid
''' over the box, longitude and latitude both linear across the image.
''' </summary>
Public Module MapService
    Public Sub Main(ByVal args As String())
        Dim port As String = If(args.Length > 0, args(0), "8787")
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Map service stand-in on http://127.0.0.1:" & port & "/")
        Do
            Dim ctx As Net.HttpListenerContext = listener.GetContext()
            Try
                Dim query = ctx.Request.QueryString
                Dim box() As Double = query("bbox").Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
                Dim png As New IO.MemoryStream
                Draw(query("type"), box, CInt(query("width")), CInt(query("height"))).Save(png, Imaging.ImageFormat.Png)
                ctx.Response.ContentType = "image/png"
                ctx.Response.OutputStream.Write(png.ToArray(), 0, CInt(png.Length))
            Catch ex As Exception
                ctx.Response.StatusCode = 400
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Draw(ByVal type As String, ByVal box() As Double, ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim back As Color = Color.FromArgb(60, 70, 60)
        If type = "satellite" Then back = Color.FromArgb(40, 60, 40)
        If type = "roadmap" Then back = Color.FromArgb(235, 230, 215)
        If type = "terrain" Then back = Color.FromArgb(200, 215, 180)
        Dim ink As Brush = If(back.GetBrightness() > 0.5, Brushes.DimGray, Brushes.LightGray)
        Dim bmp As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(bmp), pen As New Pen(ink, 1), font As New Font(FontFamily.GenericSansSerif, 8)
            g.Clear(back)
            ' Longitude lines: x = (lon - west) / (east - west) * w; latitude lines likewise from north.
            Dim stepLon As Double = GridStep(box(2) - box(0)), stepLat As Double = GridStep(box(3) - box(1))
            For lon As Double = Math.Ceiling(box(0) / stepLon) * stepLon To box(2) Step stepLon
                Dim x As Single = CSng((lon - box(0)) / (box(2) - box(0)) * w)
                g.DrawLine(pen, x, 0, x, h)
                g.DrawString(lon.ToString("0.#####", Globalization.CultureInfo.InvariantCulture), font, ink, x + 2, h - 30)
            Next
            For lat As Double = Math.Ceiling(box(1) / stepLat) * stepLat To box(3) Step stepLat
                Dim y As Single = CSng((box(3) - lat) / (box(3) - box(1)) * h)
                g.DrawLine(pen, 0, y, w, y)
                g.DrawString(lat.ToString("0.#####", Globalization.CultureInfo.InvariantCulture), font, ink, 2, y + 2)
            Next
            g.DrawString(type & " (map service stand-in)", font, ink, 2, h - 16)
        End Using
        Return bmp
    End Function

    ''' <summary>A step of 1, 2 or 5 times a power of ten that gives 3 to 10 grid lines over span.</summary>
    Private Function GridStep(ByVal span As Double) As Double
        Dim s As Double = 10 ^ Math.Floor(Math.Log10(span / 3))
        If span / (s * 5) >= 3 Then Return s * 5
        If span / (s * 2) >= 3 Then Return s * 2
        Return s
    End Function
End Module
