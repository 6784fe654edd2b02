Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Load GPX"

    ''' <summary>
    ''' Reads a GPX log of the navigation board into MKGPX, one element per line (see the layout in
    ''' Main.ParserHelpersAndToolbar.vb). Values are stored raw; units are applied only when shown.
    ''' options: keep only the tracks from LoadOptions' start track to its end track, every x-th.
    ''' singleLoad: False for a batch, which shows no message boxes, leaves the status bar and tsPb
    ''' to the caller and stops early when summloadabort is set (n of total is the caller's count).
    ''' append: add this file's points after those already in MKGPX.trk.trkseg.trkpt.
    ''' </summary>
    Public Sub LoadGPX(ByVal gpxFile As String, ByVal options As Boolean, ByVal singleLoad As Boolean, ByVal n As Integer, ByVal total As Integer, ByVal append As Boolean)
        Dim pts As New List(Of _TRKPT)
        Dim pt As _TRKPT = Nothing
        Dim inTrkpt As Boolean      'between <trkpt ...> and </trkpt>
        Dim keep As Boolean         'the record is within the load options
        Dim corrupt As Boolean      'a line of the record could not be read
        Dim isGPX As Boolean        '<gpx ...> line seen
        Dim ended As Boolean        '</gpx> seen (or reading stopped at the end track)
        Dim track As Long           'record number in the file, counted from 1
        Dim startTrack As Long = 1
        Dim endTrack As Long = Long.MaxValue
        Dim everyTrack As Long = 1
        Dim gpsTime As String = ""  'time text of the last record, for ProblemAt
        Dim desc As String = ""

        CurrentGPXFile = gpxFile
        BadGPXFile = False
        ' The first file of an appended log starts from an empty track (Main.MultipleFilesAsOneLog.vb sets it Nothing).
        If Not append Or MKGPX.trk.trkseg.trkpt Is Nothing Then
            MKGPX = New _GPX
            corruptGPXLoaded = False
            ReDim ProblemAt(0)
            ProblemAt(0) = ""
            motorcount = 0
            HasLaser = False
            ' A grid range belongs to the log it was selected in.
            GridView.firstselected = 0
            GridView.lastselected = 0
            GridView.multiSelected = False
        Else
            ' The header of the appended file replaces the one before.
            MKGPX.metatata = New _METADATA
        End If

        If options Then
            startTrack = LoadOptions.nudStartTrack.Value
            endTrack = LoadOptions.nudEndTrack.Value
            everyTrack = LoadOptions.nudEveryTrack.Value
        End If

        If singleLoad Then
            TimerResetStatusText.Enabled = False
            tslblStatus.ForeColor = SystemColors.ControlText
            tslblStatus.Text = "Loading " & gpxFile
            tsPb.Style = ProgressBarStyle.Continuous
            tsPb.Maximum = 100
            tsPb.Value = 0
            tsPb.Visible = True
            Application.DoEvents()
        End If

        Try
            Using fs As New IO.FileStream(gpxFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read), reader As New IO.StreamReader(fs, System.Text.Encoding.UTF8)
                Do
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    gpxLine = line.Trim
                    If gpxLine = "" Then Continue Do

                    If gpxLine.StartsWith("<trkpt ") Then
                        ' A record that is still open when the next one begins was cut short.
                        If inTrkpt And keep Then AddProblem(gpsTime)
                        track += 1
                        If track > endTrack Then
                            inTrkpt = False
                            ended = True
                            Exit Do
                        End If
                        keep = track >= startTrack And (track - startTrack) Mod everyTrack = 0
                        inTrkpt = True
                        corrupt = False
                        If keep Then
                            pt = NewTrkpt()
                            pt.lat = gStrHeader("lat=", " lon=")
                            pt.lon = gStrHeader("lon=", ">")
                        End If
                        ' Lets a batch see Cancel and a single load show its progress.
                        If track Mod 100 = 0 Then
                            If singleLoad Then tsPb.Value = CInt(100 * fs.Position / Math.Max(fs.Length, 1))
                            Application.DoEvents()
                            If Not singleLoad And summloadabort Then Exit Sub
                        End If

                    ElseIf gpxLine = "</trkpt>" Then
                        If inTrkpt And keep Then
                            If corrupt Then
                                AddProblem(gpsTime)
                            Else
                                pts.Add(pt)
                            End If
                        End If
                        inTrkpt = False

                    ElseIf inTrkpt Then
                        If keep Then
                            Try
                                ReadTrkptLine(pt, gpsTime)
                            Catch ex As Exception
                                corrupt = True
                            End Try
                        End If

                    ElseIf gpxLine.StartsWith("<gpx ") Then
                        isGPX = True
                        MKGPX.creator = gStrHeader("creator=", " version=")
                        MKGPX.version = gStrHeader("version=", "xmlns")

                    ElseIf gpxLine.EndsWith("</gpx>") Then
                        ended = True

                    ElseIf gpxLine.StartsWith("<") And gpxLine.IndexOf(">") > 1 Then
                        Dim tag As String = gpxLine.Substring(1, gpxLine.IndexOf(">") - 1)
                        Dim v As String = gStr("<" & tag & ">", "</" & tag & ">")
                        With MKGPX.metatata.extensions
                            Select Case tag
                                Case "name" : MKGPX.trk.name = v
                                Case "desc" : If desc = "" Then desc = v Else desc &= " + " & v
                                Case "MK_Time" : .MK_Time = v
                                Case "GpsVersion" : .GpsVersion = v
                                Case "GNSS_System" : .GNSS_System = v
                                Case "Name" : .License.Name = v
                                Case "eMail" : .License.eMail = v
                                Case "Features" : .License.Features = v
                                Case "Expires" : .License.Expires = v
                                Case "Info" : .License.Info = v
                                Case "SettingNo" : .SettingNo = v
                                Case "Receiver" : .Receiver = v
                                Case "CompassOffset" : .CompassOffset = v
                                Case "FCOrientation" : .FCOrientation = v
                                Case "GeoMag" : .GeoMag = v
                                Case "Neutral" : .Neutral = v
                                Case "Kalibr" : .Kalibr = v
                                Case "BaroKompens" : .BaroKompens = v
                                Case "FcTemperat" : .FcTemperat = v
                                Case "FcTemperatEnd" : .FcTemperatEnd = v
                                Case "MagSensor" : .MagSensor = v
                                Case "MaxAltitude" : .MaxAltitude = v
                                Case "FlyRange" : .FlyRange = v
                                Case "Descend" : .Descend = v
                                Case "RotationRateLimiter" : .RotationRateLimiter = v
                                Case "VarioFailsafe" : .VarioFailsafe = v
                                Case "Bytes" : .Bytes = v
                            End Select
                        End With
                    End If
                Loop
            End Using
        Catch ex As Exception
            BadGPXFile = True
            If singleLoad Then MsgBox("An error occured reading the GPX file:" & vbCrLf & gpxFile & vbCrLf & ex.Message, MsgBoxStyle.Critical, "MK GPXTool - Error")
        End Try

        If desc <> "" Then MKGPX.metatata.desc = desc
        ' A record still open at the end of the file is dropped with the missing end.
        If Not ended And pts.Count > 0 Then corruptGPXLoaded = True
        If Not isGPX Or pts.Count = 0 Then BadGPXFile = True

        If Not BadGPXFile Then
            If append And MKGPX.trk.trkseg.trkpt IsNot Nothing Then pts.InsertRange(0, MKGPX.trk.trkseg.trkpt)
            MKGPX.trk.trkseg.trkpt = pts.ToArray
        End If

        If singleLoad Then
            ' The toolbar button opens the KML that lies in the KML folder beside the GPX folder.
            If Not BadGPXFile Then tsbGoogleEarth.Enabled = IO.File.Exists(gpxFile.Replace("GPX", "KML"))
            tsPb.Visible = False
            tsPb.Style = ProgressBarStyle.Marquee
            TimerResetStatusText.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' A track point with every array allocated and every value at its "not logged" default, so
    ''' the views can read any field of a point whose log lacks an element.
    ''' </summary>
    Private Function NewTrkpt() As _TRKPT
        Dim pt As _TRKPT
        pt.lat = ""
        pt.lon = ""
        pt.sat = -1
        With pt.ext
            .Altimeter = New String() {"0"}
            .Compass = New Double(1) {}
            .NickAngle = "0"
            .RollAngle = "0"
            .MagnetField = ""
            .MagnetInclination = New Integer(1) {}
            .MotorCurrent = New Short(11) {}
            .BL_Temperature = New Short(11) {}
            .MotorNOK = New Short() {}
            .FC_I2C_ErrorCounter = "000"
            .FC_SPI_ErrorCounter = "000"
            .AnalogInputs = Values("", 4, "0")
            .Servo = New Short(2) {}
            .WP = Values("", 4, "0")
            .NCFlag = "0x00"
            .FCFlags2 = Values("", 2, "0x00")
            .ErrorCode = "000"
            .TargetBearing = "0"
            .TargetDistance = "0"
            .RCSticks = Values("", 12, "0")
            .GPSSticks = Values("", 4, "0")
            .GPSInfo = ""
        End With
        Return pt
    End Function

    ''' <summary>
    ''' Takes the value of one line of a track point (gpxLine) into pt. Throws on a value that is not a
    ''' number where one is needed, which makes the record corrupt.
    ''' </summary>
    Private Sub ReadTrkptLine(ByRef pt As _TRKPT, ByRef gpsTime As String)
        If Not gpxLine.StartsWith("<") Then Throw New FormatException("not an element: " & gpxLine)
        Dim tag As String = gpxLine.Substring(1, gpxLine.IndexOf(">") - 1)
        If tag = "time" Then
            gpsTime = gStrHeader("<time>", "</time>")
            pt.time = Date.Parse(gpsTime, ci)
            Exit Sub
        End If
        Dim v As String = gStr("<" & tag & ">", "</" & tag & ">")
        With pt.ext
            Select Case tag
                Case "ele" : pt.ele = ToDouble(v)
                Case "sat" : pt.sat = ToDouble(v)
                Case "Altimeter" : .Altimeter = v.Split(","c)
                Case "Variometer" : .Variometer = ToDouble(v)
                Case "Course" : .Course = ToDouble(v)
                Case "GroundSpeed" : .GroundSpeed = ToDouble(v)
                Case "VerticalSpeed" : .VerticalSpeed = ToDouble(v)
                Case "FlightTime" : .FlightTime = ToDouble(v)
                Case "Voltage" : .Voltage = ToDouble(v)
                Case "Current" : .Current = ToDouble(v)
                Case "Capacity" : .Capacity = ToDouble(v)
                Case "RCQuality" : .RCQuality = ToDouble(v)
                Case "RCRSSI" : .RCRSSI = ToDouble(v)
                Case "Compass"
                    Dim c() As String = v.Split(","c)
                    ' Old logs hold 2 values, newer ones 4; the views read the heading from the
                    ' 4th when there are more than 2.
                    Dim h As Integer = If(c.Length > 2, 3, 0)
                    .Compass = New Double(If(c.Length > 2, 3, 1)) {}
                    For i As Integer = 0 To Math.Min(c.Length, .Compass.Length) - 1
                        .Compass(i) = ToDouble(c(i))
                    Next
                    .Compass(h) = CorrectFCOrientation(.Compass(h))
                ' Text fields: ToDouble checks the number and turns a decimal comma in v into a dot.
                Case "NickAngle" : ToDouble(v) : .NickAngle = v
                Case "RollAngle" : ToDouble(v) : .RollAngle = v
                Case "MagnetField" : ToDouble(v) : .MagnetField = v
                Case "MagnetInclination" : .MagnetInclination = Array.ConvertAll(Values(v, 2, "0"), Function(s) CInt(ToDouble(s)))
                Case "MotorCurrent"
                    .MotorCurrent = Shorts(v, 12)
                    ' The views show as many motors as the log holds values, 12 at most.
                    motorcount = Math.Max(motorcount, Math.Min(v.Split(","c).Length, 12))
                Case "BL_Temperature" : .BL_Temperature = Shorts(v, 12)
                Case "AvailableMotorPower" : .AvailableMotorPower = ToDouble(v)
                Case "FC_I2C_ErrorCounter" : ToDouble(v) : .FC_I2C_ErrorCounter = v.PadLeft(3, "0"c)
                Case "FC_SPI_ErrorCounter" : ToDouble(v) : .FC_SPI_ErrorCounter = v.PadLeft(3, "0"c)
                Case "MotorNOK" : .MotorNOK = Shorts(v, 0)
                Case "AnalogInputs" : .AnalogInputs = Values(v, 4, "0")
                Case "NCFlag"
                    ' Stored as "0x.." hex, the form every view reads.
                    If Not v.StartsWith("0x") Then v = "0x" & v
                    Convert.ToInt32(v, 16)
                    .NCFlag = v
                Case "Speak" : .Speak = ToDouble(v)
                Case "Servo" : .Servo = Shorts(v, 3)
                Case "WP" : .WP = Values(v, 4, "0")
                Case "ShutterCnt" : .ShutterCnt = ToDouble(v)
                Case "FCFlags2"
                    .FCFlags2 = Values(v, 2, "0x00")
                    Convert.ToInt32(.FCFlags2(0), 16) : Convert.ToInt32(.FCFlags2(1), 16)
                Case "ErrorCode"
                    ' Three digits, "000" = no error, else an index into ErrorCodesNaviStrings.
                    .ErrorCode = CInt(v).ToString("000")
                Case "TargetBearing" : ToDouble(v) : .TargetBearing = v
                Case "TargetDistance" : ToDouble(v) : .TargetDistance = v
                Case "RCSticks" : .RCSticks = Values(v, 12, "0")
                Case "GPSSticks" : .GPSSticks = Values(v, 4, "0")
                Case "ele_raw" : .ele_raw = ToDouble(v)
                Case "GPSInfo" : .GPSInfo = v
                Case "Laser"
                    .Laser = ToDouble(v)
                    HasLaser = True
            End Select
        End With
    End Sub

    ''' <summary>The comma separated values of v, filled up with fill to at least size entries.</summary>
    Private Shared Function Values(ByVal v As String, ByVal size As Integer, ByVal fill As String) As String()
        Dim s() As String = If(v = "", New String() {}, v.Split(","c))
        Dim i As Integer = s.Length
        If i < size Then
            ReDim Preserve s(size - 1)
            For i = i To size - 1
                s(i) = fill
            Next
        End If
        Return s
    End Function

    ''' <summary>The comma separated numbers of v, with zeros up to at least size entries.</summary>
    Private Shared Function Shorts(ByVal v As String, ByVal size As Integer) As Short()
        Return Array.ConvertAll(Values(v, size, "0"), Function(s) CShort(ToDouble(s)))
    End Function

    Private Sub AddProblem(ByVal gpsTime As String)
        If ProblemAt(0) = "" Then
            ProblemAt(0) = gpsTime
        Else
            ReDim Preserve ProblemAt(ProblemAt.Length)
            ProblemAt(ProblemAt.Length - 1) = gpsTime
        End If
    End Sub

#End Region

End Class
