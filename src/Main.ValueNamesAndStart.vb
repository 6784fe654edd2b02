' Holds the lookup tables that name telemetry values, graph channels, flag bits, error codes and
' spoken messages for the main form, and runs the form's startup and shutdown. On load it builds
' the window title from the product version and creates the graph windows. It then measures the
' extra size a sizable border adds, restores the last configuration slot from the registry, loads
' that configuration and, if a file path was passed on the command line, opens it. isLoading is
' True from the start of loading until the end. On close the current slot number goes back to the
' registry and that configuration is saved. MapSettings turns the Map window's menu choices and
' display values into a 17-entry string array and applies such an array back.
Imports Microsoft.Win32
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appended in brackets to the window title and the About dialog title during load.
    ''' </summary>
    Private LatestFirmwareSupp As String = "NC 2.19c, MK-Tool 2.19e"
    ''' <summary>
    ''' Has 48 entries, matched index by index with DataValueDesc, so inserting or removing a name
    ''' means doing the same in DataValueDesc at the same position.
    ''' </summary>
    Public DataValueNames As String() = {"Latitude", "Longitude", "Elevation", "Time", "Sat", "Altitude", "Variometer", "Course", "GroundSpeed", "VerticalSpeed", "FlightTime", "Voltage", "Current", "Capacity", "Watts", "RCQuality", "RCRSSI", "Compass", "NickAngle", "RollAngle", "MagnetField", "MagnetInclination", "MotorCurrent", "BL_Temperature", "AvailableMotorPower", "FC_I2C_ErrorCounter", "AnalogInputs", "NCFlag", "NCFlag(Text)", "Servo", "WP", "FCFlags2", "FCFlags2(Text)", "ErrorCode", "ErrorCode(Text)", "TargetBearing", "TargetDistance", "RCSticks", "GPSSticks", "Speak", "Speak(Text)", "FC_SPI_ErrorCounter", "MotorNOK", "GPS RAW", "ShutterCount", "GPSInfo", "GPSInfo(Text)", "Laser"}
    ''' <summary>
    ''' Each quoted line joined with &amp; and vbCrLf forms one multi-line entry, so every
    ''' description still takes exactly one index. The two GPSInfo entries near the end share the
    ''' same text.
    ''' </summary>
    Public DataValueDesc As String() = {"GPS-Position (Latidude)",
                                        "GPS-Position (Longitude)",
                                        "GPS-Altitude",
                                        "GPS Time",
                                        "Number of Satelites",
                                        "Barometer altitude",
                                        "Rate of rising/falling",
                                        "GPS course over grund (independent from the compass of the MK)",
                                        "Ground speed",
                                        "Vertical Speed",
                                        "Flight duration in seconds",
                                        "Lipo voltage in [V]",
                                        "Lipo Current in [A]",
                                        "Used capacity in [mAh]",
                                        "Used power [Watts]",
                                        "Quality of the PPM-Signal (not the signal strength in case on 2,4GHz receiver!)",
                                        "Signal strenght of (old) ACT 35MHz receivers",
                                        "Yaw Gyro stabilized Compass signal ; compass signal (raw) ; Compass setpoint (corrected with declination) ; Gyro Compass corrected (declination)",
                                        "Actual Nick-angle in [°]",
                                        "Actual Roll-angle in [°]",
                                        "Strength on the current magnet field in [%]. This is compared to the field during calibration. Should be between 85 and 115%",
                                        "Actual messured inclination of the magnetic (compass) vector ; inclination error compared to the theoretic inclination at your location",
                                        "Current of the BL-Ctrls 1-12 in [0,1A]",
                                        "Temperature of the BL-Ctrls 1-12 in [1°C]",
                                        "Available maximum power of the BL-Ctrls (255 = 100%)",
                                        "Counter of Errors on the I2C bus to the BL-Ctrls",
                                        "Free analog inputs of the NC (1024 = 3,3V)",
                                        "NaviControl Flags",
                                        "NaviControl Flags (Text)",
                                        "(Poti-) Setpoint for the Nick Servo (Raw); (Poti-) Setpoint for the Roll Servo (Raw); POI-Nick control (Or Waypoint-Nick Setpoint) in [°]",
                                        "Name of the actual target-Waypoint ; Current Waypoint ; Total Waypoints ; Actual Value of the Waypoint event",
                                        "FlightControl Flags",
                                        "FlightControl Flags (Text)",
                                        "Actual ErrorCode",
                                        "Actual ErrorCode (Text)",
                                        "Direction to the Target",
                                        "Distance to the Target",
                                        "Current values of the RC-Sticks in this order: Nick; Roll ; Yaw ; Gas ; Poti 1-Poti 8",
                                        "Current influence of the GPS-control: Nick ; Roll ; Yaw ;" & vbCrLf &
                                        "GPS-Modes:" & vbCrLf &
                                        "'-' = no GPS fix" & vbCrLf &
                                        "'/' = off" & vbCrLf &
                                        "'?' = Coming home, but home Position unknown (goes to PH then)" & vbCrLf &
                                        "'H' = Coming home" & vbCrLf &
                                        "'W' = Flying Waypoints" & vbCrLf &
                                        "'D' = Dynamic Position Hold" & vbCrLf &
                                        "'P' = Position Hold" & vbCrLf &
                                        "'m' = Manual controlled",
                                        "The code of the sentence that the transmitter should speak",
                                        "The sentence that the transmitter should speak",
                                        "Counter of Errors on the SPI bus",
                                        """Motor Not Okay"" counter for each motor",
                                        "Raw GPS altitude",
                                        "ShutterCount",
                                        "GPS UpdateFrequency ; Flags ; Type of Fix:" & vbCrLf &
                                        "0 = No fix" & vbCrLf &
                                        "1 = SATFIX_DEADRECKOING" & vbCrLf &
                                        "2 = SATFIX_2D" & vbCrLf &
                                        "3 = SATFIX_3D" & vbCrLf &
                                        "4 = SATFIX_GPS_DEADRECKOING" & vbCrLf &
                                        "5 = SATFIX_TIMEONLY",
                                        "GPS UpdateFrequency ; Flags ; Type of Fix:" & vbCrLf &
                                        "0 = No fix" & vbCrLf &
                                        "1 = SATFIX_DEADRECKOING" & vbCrLf &
                                        "2 = SATFIX_2D" & vbCrLf &
                                        "3 = SATFIX_3D" & vbCrLf &
                                        "4 = SATFIX_GPS_DEADRECKOING" & vbCrLf &
                                        "5 = SATFIX_TIMEONLY",
                                        "Laser Altimeter distance"}
    ''' <summary>
    ''' Splits multi-part values into one channel each. The four Compass entries match the four
    ''' parts in Compass's description, there are twelve MotorCurrent and BL_Temperature entries for
    ''' BL-Ctrls 1-12, and eight Poti entries follow the four RC stick channels.
    ''' </summary>
    Public GraphValuesNames As String() = {"Latitude", "Longitude", "Elevation", "Sat", "Altitude", "Variometer", "Course", "GroundSpeed", "VerticalSpeed", "Voltage", "Current", "Capacity", "Watt", "RCQuality", "RCRSSI", "Compass1", "Compass2", "Compass3", "Compass4", "NickAngle", "RollAngle", "MagnetField", "MagnetInclination1", "MagnetInclination2", "MotorCurrent1", "MotorCurrent2", "MotorCurrent3", "MotorCurrent4", "MotorCurrent5", "MotorCurrent6", "MotorCurrent7", "MotorCurrent8", "MotorCurrent9", "MotorCurrent10", "MotorCurrent11", "MotorCurrent12", "BL_Temperature1", "BL_Temperature2", "BL_Temperature3", "BL_Temperature4", "BL_Temperature5", "BL_Temperature6", "BL_Temperature7", "BL_Temperature8", "BL_Temperature9", "BL_Temperature10", "BL_Temperature11", "BL_Temperature12", "AvailableMotorPower", "FC_I2C_ErrorCounter", "AnalogInput1", "AnalogInput2", "AnalogInput3", "AnalogInput4", "Servo1", "Servo2", "Servo3", "TargetBearing", "TargetDistance", "RCStick1(N)", "RCStick2(R)", "RCStick3(Y)", "RCStick4(G)", "Poti1", "Poti2", "Poti3", "Poti4", "Poti5", "Poti6", "Poti7", "Poti8", "GPSStick1", "GPSStick2", "GPSStick3", "FC_SPI_ErrorCounter", "GPS RAW altitude", "ShutterCount", "Laser"}
    ''' <summary>
    ''' Position 0 is "No Error" and the table has 46 entries in a fixed order, so entries can only
    ''' be appended at the end without shifting the text of later codes.
    ''' </summary>
    Public ErrorCodesNaviStrings As String() = {"No Error",
                                                "FC not compatible",
                                                "MK3Mag not compatible",
                                                "no FC communication",
                                                "no MK3Mag communication",
                                                "no GPS communication",
                                                "bad compass value",
                                                "RC Signal lost",
                                                "FC spi rx error",
                                                "ERR: no NC communication",
                                                "ERR: FC Nick Gyro",
                                                "ERR: FC Roll Gyro",
                                                "ERR: FC Yaw Gyro",
                                                "ERR: FC Nick Acc",
                                                "ERR: FC Roll ACC",
                                                "ERR: FC Z-ACC",
                                                "ERR: Pressure sensor",
                                                "ERR: FC I2C",
                                                "ERR: Bl Missing",
                                                "Mixer Error",
                                                "FC: Carefree Error",
                                                "ERR: GPS lost",
                                                "ERR: Magnet Error",
                                                "Motor restart",
                                                "BL Limitation",
                                                "Waypoint range",
                                                "ERR:No SD-Card",
                                                "ERR:SD Logging aborted",
                                                "ERR:Flying range!",
                                                "ERR:Max Altitude",
                                                "No GPS Fix",
                                                "compass not calibrated",
                                                "BL Selftest error",
                                                "no ext. compass",
                                                "compass sensor",
                                                "FAILSAFE pos.!",
                                                "ERR:Redundancy",
                                                "Redundancy test",
                                                "GPS Update Rate",
                                                "ERR:Canbus",
                                                "ERR: 5V RC-Supply",
                                                "ERR:Power-Supply",
                                                "ACC not calibr.",
                                                "ERR:Parachute!",
                                                "ERR:Outside Flyzone",
                                                "ERR:No Flyzone"}
    ''' <summary>
    ''' Mixes names from FCFlagsStrings, FCFlagsStrings2 and NCFlagsStrings with "ErrorCode", giving
    ''' 20 flag channels for graphs.
    ''' </summary>
    Public GraphFlagsNames As String() = {"Start", "Motor Run", "Fly", "Free", "Manual Control", "Carefree", "Alt Hold", "Position Hold", "Coming Home", "Target Reached", "GPS OK", "Calibrate", "Vario trim up", "Vario trim down", "ErrorCode", "LowBat", "Failsafe", "Emerg. Landing", "Range Limit", "No Serial Link"}
    ''' <summary>
    ''' One mask per bit of a byte, from bit 0 to bit 7. For a byte value of 5, only the masks 1 and
    ''' 4 give a nonzero And, so bits 0 and 2 are set.
    ''' </summary>
    Public ErrorCodesBits As Byte() = {1, 2, 4, 8, 16, 32, 64, 128}
    ''' <summary>
    ''' Five names in fixed order, one for each GPS flag listed in GPSInfo's description.
    ''' </summary>
    Public GPSData_Flags As String() = {"GPSFIXOK", "DIFFSOLN", "WKNSET", "TOWSET", "GPS_NAVIGATION_ACT"}
    ''' <summary>
    ''' The index is the fix type from GPSInfo's description, from 0 (No fix) to 5
    ''' (SATFIX_TIMEONLY).
    ''' </summary>
    Public GPSData_SatFix As String() = {"No fix",
                                         "SATFIX_DEADRECKOING",
                                         "SATFIX_2D",
                                         "SATFIX_3D",
                                         "SATFIX_GPS_DEADRECKOING",
                                         "SATFIX_TIMEONLY"}
    ''' <summary>
    ''' Eight names, the same count as ErrorCodesBits, so name i can pair with mask i for one flag
    ''' byte.
    ''' </summary>
    Public FCFlagsStrings As String() = {"Motor Run", "Fly", "Calibrate", "Start", "Emergency Landing", "LowBat", "Vario trim up", "Vario trim down"}
    ''' <summary>
    ''' Second flag byte, with eight names in the same bit order as the masks in ErrorCodesBits.
    ''' </summary>
    Public FCFlagsStrings2 As String() = {"Carefree", "Alt Hold", "Failsafe", "OUT1", "OUT2", "RES1", "RES2", "RES3"}
    ''' <summary>
    ''' Eight names for the NaviControl flag byte, in the same bit order as the masks in
    ''' ErrorCodesBits.
    ''' </summary>
    Public NCFlagsStrings As String() = {"Free", "Position Hold", "Coming Home", "Range Limit", "No Serial Link", "Target Reached", "Manual Control", "GPS OK"}
    ''' <summary>
    ''' Entries are positional. Index 0 is empty, and the "(undocumented)" placeholders keep
    ''' SPEAK_20M at index 37 and SPEAK_STARTING at index 52, so removing a placeholder would shift
    ''' every later name.
    ''' </summary>
    Public SpeakStrings As String() = {"",
                                       "SPEAK_ERR_CALIBARTION",
                                       "SPEAK_ERR_RECEIVER",
                                       "SPEAK_ERR_DATABUS",
                                       "SPEAK_ERR_NAVI",
                                       "SPEAK_ERROR",
                                       "SPEAK_ERR_COMPASS",
                                       "SPEAK_ERR_SENSOR",
                                       "SPEAK_ERR_GPS",
                                       "SPEAK_ERR_MOTOR",
                                       "SPEAK_MAX_TEMPERAT",
                                       "SPEAK_ALTI_REACHED",
                                       "SPEAK_WP_REACHED",
                                       "SPEAK_NEXT_WP",
                                       "SPEAK_LANDING",
                                       "SPEAK_GPS_FIX",
                                       "SPEAK_UNDERVOLTAGE",
                                       "SPEAK_GPS_HOLD",
                                       "SPEAK_GPS_HOME",
                                       "SPEAK_GPS_OFF",
                                       "SPEAK_BEEP",
                                       "SPEAK_MIKROKOPTER",
                                       "SPEAK_CAPACITY",
                                       "SPEAK_CF_OFF",
                                       "SPEAK_CALIBRATE",
                                       "SPEAK_MAX_RANGE",
                                       "SPEAK_MAX_ALTITUD",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "SPEAK_20M",
                                       "SPEAK_MK_OFF",
                                       "SPEAK_ALTITUDE_ON",
                                       "SPEAK_ALTITUDE_OFF",
                                       "SPEAK_100M",
                                       "SPEAK_RECEIV_VOLT",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "(undocumented)",
                                       "SPEAK_CF_ON",
                                       "SPEAK_SINKING",
                                       "SPEAK_RISING",
                                       "SPEAK_HOLDING",
                                       "SPEAK_GPS_ON",
                                       "SPEAK_FOLLWING",
                                       "SPEAK_STARTING"}


    ''' <summary>
    ''' InvariantCulture gives the same number and date formatting whatever the user's regional
    ''' settings are.
    ''' </summary>
    Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Public UNIT As Integer = 1
    Dim gpxLine As String = ""
    ''' <summary>
    ''' VB array bounds are upper indexes, so MKGraphPos and MKGraphSiz have 11 slots, numbered 0 to
    ''' 10.
    ''' </summary>
    Public MKGraphPos(10) As Drawing.Point
    Public MKGraphSiz(10) As Drawing.Size
    ''' <summary>
    ''' Ten graph windows, 0 to 9, against eleven value sets in _graphValues. Value slot 10 has no
    ''' GraphView of its own.
    ''' </summary>
    Public _graphView() As GraphView = New GraphView(9) {}
    ''' <summary>
    ''' Slots 0-9 are created in Main_Load together with the graph windows. Slot 10 is the
    ''' flight-track graph.
    ''' </summary>
    Public _graphValues() As GraphValues = New GraphValues(10) {}
    Dim lastname As String = ""
    Public ConfigPaths() As String = {"", "", "", "", ""}
    Dim LogDirsParsing As Boolean = False
    Public motorcount As Int16 = 0
    Dim settingnode As Boolean = False
    Dim HasLoadedManual As Boolean = False
    Dim summloadabort As Boolean = False


    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Writes the slot number to the registry before saving, so the slot choice is already stored
    ''' even if SaveConfig throws.
    ''' </summary>
    Private Sub Main_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\IxdaNia\", "LastConfig", CurrentSetting)
        SaveConfig(CurrentSetting)
    End Sub


    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DoubleBuffered is a protected Control property, so it can only be switched on from
        ' outside through reflection. Double buffering cuts flicker when the grid repaints.
        GridView.gView.GetType.InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, GridView.gView, New Object() {True})
        isLoading = True
        txtStats.AllowDrop = True
        ' Showing the form and pumping messages lets the window paint before the long rest of the
        ' load runs.
        Me.Visible = True
        Application.DoEvents()
        Dim vers() As String = Application.ProductVersion.Split(".")
        Dim vers2 As String = ""
        ' Zero parts are dropped only at the end, so 2.0.1.0 gives "2.0.1" and 0.0.0.0 gives "0".
        For i As Integer = 0 To vers.Length - 1
            If i = 0 OrElse vers.Skip(i).Any(Function(v) CInt(v) > 0) Then
                vers2 &= vers(i) & "."
            End If
        Next
        ' Part 0 is always appended, so vers2 always ends with a dot to trim here.
        vers2 = vers2.Substring(0, vers2.Length - 1)
        Me.Text = "MK GPXTool v" & vers2 & " (" & LatestFirmwareSupp & ")"
        AboutDialog.Text = Me.Text

        'only used when starting main -> dialog not yet exist!
        For j = 0 To _graphView.Length - 1
            ' Index matches the array slot, so each view and its value set carry the same number
            ' from 0 to 9.
            _graphView(j) = New GraphView
            _graphView(j).Index = j
            _graphValues(j) = New GraphValues
            _graphValues(j).Index = j
        Next j
        ' The flight-track value set gets no GraphView and no smoothing option.
        _graphValues(10) = New GraphValues 'flight-track-graph
        _graphValues(10).Index = 10
        _graphValues(10).cbSmoothing.Visible = False

        MKToolPos = Me.Location
        MKToolSiz = Me.Size

        ' Records the size with the current style, switches to a sizable border, and keeps only
        ' the difference. If Height is 300 before and 338 after, WindowBoarderHeight becomes 38.
        ' The window is left borderless afterwards.
        WindowBoarderHeight = _graphView(0).Height
        WindowBoarderWidth = _graphView(0).Width
        _graphView(0).FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        WindowBoarderHeight = _graphView(0).Height - WindowBoarderHeight
        WindowBoarderWidth = _graphView(0).Width - WindowBoarderWidth
        _graphView(0).FormBorderStyle = Windows.Forms.FormBorderStyle.None

        ' Registry.GetValue returns the default 0 when LastConfig does not exist yet, as on a
        ' first run.
        Dim settingnumberstr As String = Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\IxdaNia\", "LastConfig", 0)
        CurrentSetting = CInt(settingnumberstr)
        ' Checks the one of the five config menu items that matches the stored slot. A number
        ' outside 0-4 checks none, while CurrentSetting still keeps that number.
        Select Case settingnumberstr
            Case 0
                tsbmConfig1.Checked = True
            Case 1
                tsbmConfig2.Checked = True
            Case 2
                tsbmConfig3.Checked = True
            Case 3
                tsbmConfig4.Checked = True
            Case 4
                tsbmConfig5.Checked = True
        End Select


        ' LoadConfig shows About on a first run only without a file on the command line.
        If Environment.GetCommandLineArgs.Length > 1 Then cmdline = Environment.GetCommandLineArgs(1)
        ' cmdline has to be set just above, before this call, for LoadConfig's first-run check to
        ' see that a file was given.
        LoadConfig(CurrentSetting, "")
        LoadConfigPaths()

        If Map.Visible Then
            ' Setting TopMost and clearing it again brings the Map window to the front once
            ' without keeping it above other windows.
            Map.TopMost = True
            Map.TopMost = False
        End If

        UpdateOpenGraphsIndicator()

        ' Fills the value lists with their defaults only when both are still empty after
        ' LoadConfig, so a loaded selection is not overwritten.
        If GridViewValues.lwSel.Items.Count = 0 And GridViewValues.lwAvail.Items.Count = 0 Then
            GridViewValues.InitValues()
        End If
        Map.LoadCustomIcon()
        Application.DoEvents()

        'load gpx at start, if any!
        If Environment.GetCommandLineArgs.Length > 1 Then
            cmdline = Environment.GetCommandLineArgs(1)
            If cmdline <> "" Then
                Try
                    ' Wait cursors are shown and the log tree is disabled while the file loads,
                    ' and both the success path and the Catch put them back.
                    TVLog.Cursor = Cursors.WaitCursor
                    TVLog.Enabled = False
                    SplitContainer1.Cursor = Cursors.WaitCursor
                    LoadGPX(cmdline, False, True, 0, 0, False)
                    ' isLoading is cleared before ShowGPXData, so the display code runs as in
                    ' normal use rather than in loading mode.
                    isLoading = False
                    ShowGPXData()
                    ' In a single-line If, both statements after Then depend on the condition.
                    ' UpdateViews runs and SyncTime(Me) is reset to 0 only when the file was not
                    ' marked bad.
                    If Not BadGPXFile Then UpdateViews() : SyncTime(Me) = 0
                    SplitContainer1.Cursor = Cursors.Hand
                    TVLog.Enabled = True
                    TVLog.Cursor = Cursors.Hand
                Catch ex As Exception
                    TVLog.Enabled = True
                    TVLog.Cursor = Cursors.Hand
                    SplitContainer1.Cursor = Cursors.Hand
                    MsgBox("An error occured trying to open selected file" & vbCrLf & cmdline & "MK GPXTool - Error:" & vbCrLf & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MK GPXTool - Error")
                End Try
            End If
        End If

        ' The SD-card watcher starts only when the auto-move option is on. It hides itself when
        ' activated, which under Mono never happens before the main window is shown, so it is
        ' hidden here; hidden, it still gets the device messages.
        If AutoMoveNewLogsToolStripMenuItem.Checked = True Then
            SDDetect.Show()
            SDDetect.Visible = False
        End If

        ' Runs on every path through the load, including a failed command-line file.
        isLoading = False
    End Sub


    ''' <summary>
    ''' Index layout of the array: 0 aircraft type (0-5), 1 path display mode (0-3), 2 trail length
    ''' index, 3 map type (0-5), 4 zoom, 5 maxPathSize, 6 Brightness, 7 swapAltSpeedSettings, 8
    ''' InvertBrightness, 9-12 path colour A,R,G,B, and 13-16 no-map background colour A,R,G,B.
    ''' Setter and getter must keep this order.
    ''' </summary>
    Private Property MapSettings As String()
        Get
            'Reads some setting from map
            Dim res() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
            With Map
                'get acftType
                If (.QuadToolStripMenuItem.Checked = True) Then
                    ' Numbers written into the String array are converted to text implicitly, so 0
                    ' is stored as "0".
                    res(0) = 0
                ElseIf (.QuadXToolStripMenuItem.Checked = True) Then
                    res(0) = 1
                ElseIf (.Y6ToolStripMenuItem.Checked = True) Then
                    res(0) = 2
                ElseIf (.HexaToolStripMenuItem.Checked = True) Then
                    res(0) = 3
                ElseIf (.OctoToolStripMenuItem.Checked = True) Then
                    res(0) = 4
                ElseIf (.CustomToolStripMenuItem.Checked = True) Then
                    res(0) = 5
                End If

                If (.FullToolStripMenuItem.Checked = True) Then
                    res(1) = 0
                ElseIf .NoneToolStripMenuItem.Checked = True Then
                    res(1) = 1
                ElseIf .PaintToolStripMenuItem.Checked = True Then
                    res(1) = 2
                ElseIf .TrailToolStripMenuItem.Checked = True Then
                    res(1) = 3
                End If
                res(2) = .tscbTrailLength.SelectedIndex
                If (.HybrideToolStripMenuItem.Checked) Then
                    res(3) = 0
                ElseIf (.SatToolStripMenuItem.Checked) Then
                    res(3) = 1
                ElseIf (.MapToolStripMenuItem.Checked) Then
                    res(3) = 2
                ElseIf (.TerrainToolStripMenuItem.Checked) Then
                    res(3) = 3
                ElseIf (.NoMapToolStripMenuItem.Checked) Then
                    res(3) = 4
                ElseIf (.CustomMapToolStripMenuItem.Checked) Then
                    res(3) = 5
                End If
                res(4) = Map.zoom
                res(5) = Map.maxPathSize
                res(6) = Map.Brightness
                res(7) = Map.swapAltSpeedSettings
                res(8) = Map.InvertBrightness
                res(9) = Map.pathColor.A
                res(10) = Map.pathColor.R
                res(11) = Map.pathColor.G
                res(12) = Map.pathColor.B
                res(13) = Map.backColorNoMap.A
                res(14) = Map.backColorNoMap.R
                res(15) = Map.backColorNoMap.G
                res(16) = Map.backColorNoMap.B
            End With
            Return res
        End Get

        Set(ByVal value As String())
            'writes setting to map
            With Map
                'set acftType
                If value(0) = 0 Then
                    ' Calls the menu click handlers instead of setting Checked, so whatever those
                    ' handlers do when a user clicks also happens when settings are applied. A
                    ' string "3" in value(0) compares equal to 3 and picks Hexa.
                    .QuadToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(0) = 1 Then
                    .QuadXToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(0) = 2 Then
                    .Y6ToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(0) = 3 Then
                    .HexaToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(0) = 4 Then
                    .OctoToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(0) = 5 Then
                    .CustomToolStripMenuItem_Click(Me, Nothing)
                End If

                If value(1) = 0 Then
                    .FullToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(1) = 1 Then
                    .NoneToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(1) = 2 Then
                    .PaintToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(1) = 3 Then
                    .TrailToolStripMenuItem_Click(Me, Nothing)
                End If

                .tscbTrailLength.SelectedIndex = value(2)

                If value(3) = 0 Then
                    .HybrideToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(3) = 1 Then
                    .SatToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(3) = 2 Then
                    .MapToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(3) = 3 Then
                    .TerrainToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(3) = 4 Then
                    .NoMapToolStripMenuItem_Click(Me, Nothing)
                ElseIf value(3) = 5 Then
                    ' This handler receives the string "Load" as sender, while the other calls
                    ' pass Me.
                    .CustomMapToolStripMenuItem_Click("Load", Nothing)
                End If
                Map.zoom = value(4)
                ' Zoom 0 is labelled as automatic: "0" gives "Zoom(Auto)", while "12" gives
                ' "Zoom(12)".
                If value(4) = 0 Then
                    Map.tsbZoom.Text = "Zoom(Auto)"
                Else
                    Map.tsbZoom.Text = "Zoom(" & value(4) & ")"
                End If
                Map.maxPathSize = value(5)
                Map.Brightness = value(6)
                Map.swapAltSpeedSettings = value(7)
                Map.InvertBrightness = value(8)
                ' Color.FromArgb needs each of the four parts in the range 0 to 255, otherwise it
                ' throws ArgumentException.
                Map.pathColor = Drawing.Color.FromArgb(value(9), value(10), value(11), value(12))
                ' An array of only 13 entries, with indexes 0-12, skips the no-map background
                ' colour and keeps Map's current backColorNoMap. The getter always produces 17
                ' entries.
                If value.Length > 13 Then 'backward compatibility
                    Map.backColorNoMap = Drawing.Color.FromArgb(value(13), value(14), value(15), value(16))
                End If
            End With
        End Set
    End Property

End Class
