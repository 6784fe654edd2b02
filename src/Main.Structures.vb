' Declares the nested value types that the form uses to hold parsed track data and a few helper
' records. A _GPX value carries creator and version strings, a _METADATA block with a METAEXTENS
' record, and one _TRK. That track holds one _TRKSEG, whose _TRKPT array stores each point's
' position, elevation, time, satellite count and an EXTENSIONS record of per-point readings.
' _LOGDIR pairs a directory with its file names. TVITEM mirrors the native tree-view item layout
' for interop calls.
Imports System.Threading
Imports System.ComponentModel
Imports System.Math
Imports WMPLib
Imports AxWMPLib
Imports System.Runtime.InteropServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ''' <summary>
    ''' Wraps one string array in a value, so an array of garray forms rows that can each have their
    ''' own length.
    ''' </summary>
    Structure garray
        Dim garray() As String
    End Structure

    Structure _METADATA
        Dim link, text, desc As String
        Dim extensions As METAEXTENS
    End Structure

    Structure _TRK
        Dim name As String
        Dim trkseg As _TRKSEG
    End Structure

    Structure _TRKSEG
        ''' <summary>
        ''' In a new _TRKSEG this array is Nothing, so it must be allocated with ReDim before points
        ''' are stored.
        ''' </summary>
        Dim trkpt() As _TRKPT
    End Structure

    Structure _GPX
        Dim creator, version As String
        ''' <summary>
        ''' The field is spelled metatata, and callers must use that spelling.
        ''' </summary>
        Dim metatata As _METADATA
        ''' <summary>
        ''' Only one track with one segment fits here, so every point of a file lands in the same
        ''' trkpt array.
        ''' </summary>
        Dim trk As _TRK
    End Structure

    Structure _LOGDIR
        Dim dir As String
        Dim logfile() As String
    End Structure

    Structure METAEXTENS
        Dim MK_Time As String
        Dim GpsVersion As String
        Dim GNSS_System As String
        Dim License As License
        Dim SettingNo As String
        Dim Receiver As String
        Dim CompassOffset As String
        Dim FCOrientation As String
        Dim GeoMag As String
        Dim Neutral As String
        Dim Kalibr As String
        Dim BaroKompens As String
        Dim FcTemperat As String
        Dim FcTemperatEnd As String
        Dim MagSensor As String
        Dim MaxAltitude As String
        Dim FlyRange As String
        Dim Descend As String
        Dim RotationRateLimiter As String
        Dim VarioFailsafe As String
        Dim Bytes As String
    End Structure

    Structure _TRKPT
        Dim lat As String
        Dim lon As String
        Dim ele As Double
        ''' <summary>
        ''' An unset time stays at Date.MinValue, which callers can test to spot points without a
        ''' timestamp.
        ''' </summary>
        Dim time As Date
        Dim sat As Int32 ' -1 = not available
        Dim ext As EXTENSIONS
    End Structure

    Public Structure EXTENSIONS
        ''' <summary>
        ''' Every array field in EXTENSIONS is Nothing in a new value and must be allocated before
        ''' indexing. Scalar fields start at zero, and strings start as Nothing.
        ''' </summary>
        Dim Altimeter() As String
        'Barometer changed to variometer
        Dim Variometer As Single
        Dim Course As Integer
        Dim GroundSpeed As Integer
        Dim VerticalSpeed As Single
        Dim FlightTime As Long

        Dim Voltage As Double ' Voltage was (Volts) now (Mili Volts) assuming i only ever see 2 decimal places i can now
        Dim Current As Double ' now x10 more accurate
        Dim Capacity As Integer

        Dim RCQuality As Integer
        Dim RCRSSI As Integer

        Dim Compass() As Double
        Dim NickAngle As String
        Dim RollAngle As String
        Dim MagnetField As String
        '> Kompassstörungen:
        Dim MagnetInclination() As Integer  '(-1 für Untere Halbkugel)

        Dim MotorCurrent As Short()
        Dim BL_Temperature As Short()
        Dim AvailableMotorPower As Short '<<< geändert
        Dim FC_I2C_ErrorCounter As String '<<< neu
        Dim FC_SPI_ErrorCounter As String '<<< neu
        Dim MotorNOK As Short()
        Dim AnalogInputs() As String

        Dim NCFlag As String

        'Added Speak
        Dim Speak As Single

        'add servo outputs
        Dim Servo As Short()

        'added Waypoint Index
        Dim WP() As String

        'added Shutter Count
        Dim ShutterCnt As Integer

        Dim FCFlags2() As String
        Dim ErrorCode As String

        Dim TargetBearing As String
        Dim TargetDistance As String
        Dim RCSticks() As String
        Dim GPSSticks() As String
        Dim ele_raw As Double
        Dim GPSInfo As String
        Dim Laser As Double

    End Structure

    'Pure Speculation
    Structure License
        Dim Name As String
        Dim eMail As String
        Dim Features As String
        Dim Expires As String
        Dim Info As String
    End Structure

    ''' <summary>
    ''' Field order and types follow the native tree-view item layout, so reordering or retyping a
    ''' field breaks marshaling. The IntPtr fields take the size of the running process's pointers.
    ''' </summary>
    Public Structure TVITEM
        Dim mask As Integer
        Dim hItem As IntPtr

        Dim state As Integer
        Dim stateMask As Integer
        ''' <summary>
        ''' Marshals as a pointer to a string in the platform's default character set.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpszText As String
        Dim cchTextMax As Integer
        Dim iImage As Integer
        Dim iSelectedImage As Integer
        Dim cChildren As Integer
        Dim lParam As IntPtr
    End Structure

#End Region



#Region "Get/Set Methods"
#End Region


End Class
