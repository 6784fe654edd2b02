' Holds the form-wide state of the main window: flags and data for the currently loaded GPX log,
' saved positions and sizes of tool windows, and maximum-value fields. It also declares Win32
' TreeView message constants with a raw SendMessage import, plus designer-declared menu items,
' tabs, buttons, a rich text box and a timer.
Imports System.Globalization
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form


    Public corruptGPXLoaded As Boolean

    Public CurrentGPXFile As String
    Public isLoading As Boolean

    Public MKGPX As _GPX
    Dim isUpdatingTV As Boolean
    Public LogFiles() As _LOGDIR

    Dim _synctime As String
    Public timeIsSet As Boolean

    Public BadGPXFile As Boolean     'set's this if minimal elements are missing (GPSdata, acceldata or mag)

    Dim MKToolPos As Point
    Dim MKToolSiz As Size

    ''' <summary>
    ''' Window layout is kept as a Point/Size pair per tool window; MKPlayerPos has only a position
    ''' and no matching size field.
    ''' </summary>
    Public MKGridPos As Point
    Public MKGridSiz As Size
    Public MKOSDPos As Point
    Public MKOSDSiz As Size
    Public MKCoursePos As Point
    Public MKCourseSiz As Size
    Public MKPlayerPos As Point
    Public MKSticksPotisPos As Point
    Public MKSticksPotisSiz As Size

    Public _graphViewsCounter As Integer


    Dim ProblemAt() As String   'problemat string (add problem in statistic)

    ''' <summary>
    ''' A Double represents every integer up to 2^53 exactly, so speeds past the UInt32 limit of
    ''' 4294967295 still stay exact as whole numbers.
    ''' </summary>
    Public MaxSpeed As Double    ' was UInt32 (4294967295 max.) but METRIC can be in mm/min > 4200000000   !
    Public MaxBaroHeight As Long

    Dim cmdline As String
    '--- settings for load GPX ---
    Dim CurrentSetting As Integer
    '--- ----- ---
    Public WindowBoarderHeight As Integer
    Public WindowBoarderWidth As Integer
    Public firstGoodGPS As Long   'we have sometimes lost (0,0) GPS on start

    Public HasLaser As Boolean

#Region "TreeView Flags Action"
    '-- REM_StateImg action ID's ---------------
    Public Const TVIF_STATE As Integer = &H8
    Public Const TVIS_STATEIMAGEMASK As Integer = &HF000
    Public Const TV_FIRST As Integer = &H1100
    ''' <summary>
    ''' TV_FIRST + 63 = &amp;H1100 + &amp;H3F = &amp;H113F. SendMessage takes wParam and lParam as
    ''' IntPtr, so a TVITEM sent with this message has to be marshaled to unmanaged memory first and
    ''' its pointer passed as lParam.
    ''' </summary>
    Public Const TVM_SETITEM As Integer = TV_FIRST + 63

    '-- Declare TreeView related APIs --
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

#End Region

    ''' <summary>
    ''' Designer container that collects non-visual components so they can be disposed together with
    ''' the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are declared WithEvents so that methods with Handles clauses are rewired to their
    ''' events whenever one of these fields is assigned.
    ''' </summary>
    Friend WithEvents ErrorcodesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FCFlagsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NCFlagsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadWithOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseGPSElevationForLOSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UseRAWGPSaltitudeForOSDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MapToolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCalculateFlightTimes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerRedrawFlightSummary As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbGoogleEarth As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SummaryModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCalcSumm As System.Windows.Forms.Button
    Friend WithEvents tsmLoadMultipleFilesAsOneLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseAlternateGroundSpeedUnitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtExtInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents tsmOutputcsv As System.Windows.Forms.ToolStripMenuItem

End Class
