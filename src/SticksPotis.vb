''' <summary>
''' Shows recorded or hand-set stick values on two 90×90 pads, eight channel indicators and numeric
''' labels. UpdatePS is the only drawing path. It takes stick values from the four trackbars when
''' the scrolled flag is set, or otherwise from the current track point of Main.MKGPX. It converts
''' them to pixel positions and paints red RC squares and blue GPS squares laid out by Mode.
''' Trackbar scrolls, mode changes and visibility changes all call UpdatePS. A scroll sets scrolled
''' and one update clears it, so the next update goes back to recorded data. Closing only hides the
''' window, so its state is kept.
''' </summary>
Public Class SticksPotis
#Region " Variables "
    ''' <summary>
    ''' Pad layout selector, cycled from 1 to 4 by clicks on either pad. For any other value
    ''' UpdatePS draws no markers, only blank pads.
    ''' </summary>
    Public Mode As Short = 2

    Private _ShowTrackBars As Boolean = True

    ''' <summary>
    ''' Pixel positions of the RC markers, whose X and Y come from different channels (lStick: yaw,
    ''' gas; rStick: roll, nick). 40 is the centre that a value of 0 gives: 77 - 127/3.38667 = 39.5,
    ''' stored as 40.
    ''' </summary>
    Private lStick As Point = New Point(40, 40)
    Private rStick As Point = New Point(40, 40)
    ''' <summary>
    ''' GPS marker positions. 39 is the centre for 0, since 76 - 500/13.5135 = 39. lGPS.Y is never
    ''' reassigned, because only three GPS channels are read, so it stays at 39.
    ''' </summary>
    Private lGPS As Point = New Point(39, 39)
    Private rGPS As Point = New Point(39, 39)

    ''' <summary>
    ''' Raw values for the labels. They are kept apart from the pixel positions so that each mode
    ''' can route them to different labels.
    ''' </summary>
    Private txGas As Integer, txYaw As Integer, txNick As Integer, txRoll As Integer
    Private txGPSNick As Integer, txGPSRoll As Integer, txGPSYaw As Integer, txGPSGas As Integer
    ''' <summary>
    ''' True when the next UpdatePS should draw from the trackbars. UpdatePS clears it after that
    ''' one update.
    ''' </summary>
    Private scrolled As Boolean = False

#End Region
#Region " Property "

    ''' <summary>
    ''' The widths 214 and 384 are also tested in the lblShowHide mouse handlers to choose a glyph,
    ''' so a change to either width must be made there too.
    ''' </summary>
    Public Property ShowTrackBars() As Boolean
        Get
            Return _ShowTrackBars
        End Get
        Set(ByVal Value As Boolean)
            _ShowTrackBars = Value
            If Value = False Then
                lblShowHide.Text = "à"
                Me.Width = 214
            Else
                lblShowHide.Text = "ß"
                Me.Width = 384
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Cancelling the close and hiding the form instead keeps this instance, its Mode and its
    ''' trackbar values for the next Show. UpdatePS does nothing while the form is hidden.
    ''' </summary>
    Private Sub SticksPotis_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = True
        Me.Visible = False
    End Sub
    Private Sub SticksPotis_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move, Me.Resize
        ' Position and size are copied to Main only while the form is not minimized, so minimized
        ' coordinates are never stored.
        If Me.WindowState <> FormWindowState.Minimized Then
            Main.MKSticksPotisPos = Me.Location
            Main.MKSticksPotisSiz = Me.Size
        End If
    End Sub

    ''' <summary>
    ''' First fills marker positions and label values from the chosen source. For recorded data it
    ''' then moves the trackbars and channel indicators to match. Last, it repaints both pads.
    ''' </summary>
    Public Sub UpdatePS()
        If Not Me.Visible Then Exit Sub
        If scrolled Then	' Logging is off, use scroll values
            ' Maps -127..127 to 77..2 pixels, because 3.38667 is 254/75. So -127 gives 77, 0 gives
            ' 39.5 (stored as 40) and 127 gives 2, which keeps the 11-pixel marker inside the
            ' 90-pixel pad. Higher values move the marker up or left.
            rStick.Y = 77 - ((tbNick.Value + 127) / 3.3866666666666667)
            txNick = tbNick.Value
            rStick.X = 77 - ((tbRoll.Value + 127) / 3.3866666666666667)
            txRoll = tbRoll.Value
            lStick.X = 77 - ((tbYaw.Value + 127) / 3.3866666666666667)
            txYaw = tbYaw.Value
            lStick.Y = 77 - ((tbGas.Value + 127) / 3.3866666666666667)
            txGas = tbGas.Value
        Else    ' Logging is on, use logoged values
            If Main.BadGPXFile = False AndAlso Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
                ' RCSticks indices 0 to 3 feed the same four channels as the trackbars, in the
                ' order nick, roll, yaw, gas, taken from the track point at index Main(Me).
                rStick.Y = 77 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(0)) + 127) / 3.3866666666666667)
                rStick.X = 77 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(1)) + 127) / 3.3866666666666667)
                lStick.X = 77 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(2)) + 127) / 3.3866666666666667)
                lStick.Y = 77 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(3)) + 127) / 3.3866666666666667)
                ' GPS values span -500..500, and 13.5135 is 1000/74. So -500 gives 76, 0 gives 39
                ' and 500 gives 2, which keeps the 13-pixel marker inside the pad.
                rGPS.Y = 76 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(0)) + 500) / 13.513513513513514)
                rGPS.X = 76 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(1)) + 500) / 13.513513513513514)
                lGPS.X = 76 - ((CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(2)) + 500) / 13.513513513513514)
                txNick = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(0))
                txRoll = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(1))
                txYaw = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(2))
                txGas = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(3))

                txGPSNick = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(0))
                txGPSRoll = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(1))
                txGPSYaw = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.GPSSticks(2))
            Else
                ' With no usable track, every marker is centred and every value is zeroed. The
                ' same formulas are used with 0, so the centre matches the live mapping.
                rStick.Y = 77 - ((0 + 127) / 3.3866666666666667)
                rStick.X = 77 - ((0 + 127) / 3.3866666666666667)
                lStick.X = 77 - ((0 + 127) / 3.3866666666666667)
                lStick.Y = 77 - ((0 + 127) / 3.3866666666666667)
                rGPS.Y = 76 - ((0 + 500) / 13.513513513513514)
                rGPS.X = 76 - ((0 + 500) / 13.513513513513514)
                lGPS.X = 76 - ((0 + 500) / 13.513513513513514)
                txNick = 0 : txRoll = 0 : txYaw = 0 : txGas = 0
                txGPSNick = 0 : txGPSRoll = 0 : txGPSYaw = 0
            End If
            ' Only three GPS channels are read, so in this branch the gas-axis GPS value is zero.
            ' In the trackbar branch it keeps whatever value it last held.
            txGPSGas = 0
        End If
        ' Skipped after a hand move so the recorded values do not overwrite the slider the user
        ' just moved, and without a usable track.
        If Not scrolled AndAlso Main.BadGPXFile = False AndAlso Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            ' Setting Value from code raises no Scroll event, so scrolled is not set again. A
            ' value outside the trackbar's Minimum..Maximum throws.
            With tbNick
                .Value = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(0))
            End With
            With tbRoll
                .Value = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(1))
            End With
            With tbYaw
                .Value = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(2))
            End With
            With tbGas
                .Value = CInt(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(3))
            End With

            With lblP1
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(4)
            End With
            With lblP2
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(5)
            End With
            With lblP3
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(6)
            End With
            With lblP4
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(7)
            End With
            With lblP5
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(8)
            End With
            With lblP6
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(9)
            End With
            With lblP7
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(10)
            End With
            With lblP8
                .Text = Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(11)
            End With

            ' 0.12109375 is 31/256. A value of 0 leaves the indicator at Top 31, the rest position
            ' that ClearPS uses; 128 gives 15.5, stored as 16; 256 gives 0.
            pnP1.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(4)) * 0.12109375)
            pnP2.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(5)) * 0.12109375)
            pnP3.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(6)) * 0.12109375)
            pnP4.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(7)) * 0.12109375)
            pnP5.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(8)) * 0.12109375)
            pnP6.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(9)) * 0.12109375)
            pnP7.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(10)) * 0.12109375)
            pnP8.Top = 31 - (CDbl(Main.MKGPX.trk.trkseg.trkpt(Main(Me)).ext.RCSticks(11)) * 0.12109375)
        Else
            ' Reached after a trackbar move or when there is no track. Clearing the flag here
            ' makes the next call return to recorded values.
            scrolled = False
        End If
        ' The previous bitmap is disposed before it is replaced, so repeated repaints do not pile
        ' up bitmaps. Each repaint starts from a blank image.
        If pbS1.BackgroundImage IsNot Nothing Then pbS1.BackgroundImage.Dispose()
        pbS1.BackgroundImage = New System.Drawing.Bitmap(90, 90)
        Dim leftPad As Graphics = Graphics.FromImage(pbS1.BackgroundImage)
        If pbS2.BackgroundImage IsNot Nothing Then pbS2.BackgroundImage.Dispose()
        pbS2.BackgroundImage = New System.Drawing.Bitmap(90, 90)
        Dim rightPad As Graphics = Graphics.FromImage(pbS2.BackgroundImage)
        ' Each mode chooses which stored coordinate feeds each pad axis, and routes the raw values
        ' to the labels to match.
        Select Case Mode
            Case 1
                ' Mode 1: the left pad shows yaw across and nick up/down, and the right pad shows
                ' roll across and gas up/down. lblNick and lblGas exchange values.
                leftPad.FillRectangle(Brushes.DodgerBlue, lGPS.X, rGPS.Y, 13, 13)
                leftPad.FillRectangle(Brushes.Firebrick, lStick.X, rStick.Y, 11, 11)

                rightPad.FillRectangle(Brushes.DodgerBlue, rGPS.X, lGPS.Y, 13, 13)
                rightPad.FillRectangle(Brushes.Firebrick, rStick.X, lStick.Y, 11, 11)

                lblNick.Text = txGas
                lblRoll.Text = txRoll
                lblYaw.Text = txYaw
                lblGas.Text = txNick

                lblGPSNick.Text = ""
                lblGPSRoll.Text = txGPSRoll
                lblGPSYaw.Text = txGPSYaw
                lblGPSGas.Text = txGPSGas
            Case 2  '2= LStick=LGPS, RStick=RGPS
                ' Mode 2 draws each point as stored: the left pad shows yaw across and gas
                ' up/down, and the right pad shows roll across and nick up/down.
                leftPad.FillRectangle(Brushes.DodgerBlue, lGPS.X, lGPS.Y, 13, 13)
                leftPad.FillRectangle(Brushes.Firebrick, lStick.X, lStick.Y, 11, 11)

                rightPad.FillRectangle(Brushes.DodgerBlue, rGPS.X, rGPS.Y, 13, 13)
                rightPad.FillRectangle(Brushes.Firebrick, rStick.X, rStick.Y, 11, 11)

                lblNick.Text = txNick
                lblRoll.Text = txRoll
                lblYaw.Text = txYaw
                lblGas.Text = txGas

                lblGPSNick.Text = txGPSNick
                lblGPSRoll.Text = txGPSRoll
                lblGPSYaw.Text = txGPSYaw
                lblGPSGas.Text = ""
            Case 3  '3= LStick=RGPS, RStick=LGPS
                ' Mode 3 swaps the two pads of mode 2. The yaw and roll labels exchange values,
                ' and so do the nick and gas labels.
                leftPad.FillRectangle(Brushes.DodgerBlue, rGPS.X, rGPS.Y, 13, 13)
                leftPad.FillRectangle(Brushes.Firebrick, rStick.X, rStick.Y, 11, 11)

                rightPad.FillRectangle(Brushes.DodgerBlue, lGPS.X, lGPS.Y, 13, 13)
                rightPad.FillRectangle(Brushes.Firebrick, lStick.X, lStick.Y, 11, 11)

                lblNick.Text = txGas
                lblRoll.Text = txYaw
                lblYaw.Text = txRoll
                lblGas.Text = txNick

                lblGPSNick.Text = ""
                lblGPSRoll.Text = txGPSYaw
                lblGPSYaw.Text = txGPSRoll
                lblGPSGas.Text = txGPSGas
            Case 4
                ' Mode 4: the left pad shows roll across and gas up/down, and the right pad shows
                ' yaw across and nick up/down. The yaw and roll labels exchange values.
                leftPad.FillRectangle(Brushes.DodgerBlue, rGPS.X, lGPS.Y, 13, 13)
                leftPad.FillRectangle(Brushes.Firebrick, rStick.X, lStick.Y, 11, 11)

                rightPad.FillRectangle(Brushes.DodgerBlue, lGPS.X, rGPS.Y, 13, 13)
                rightPad.FillRectangle(Brushes.Firebrick, lStick.X, rStick.Y, 11, 11)

                lblNick.Text = txNick
                lblRoll.Text = txYaw
                lblYaw.Text = txRoll
                lblGas.Text = txGas

                lblGPSNick.Text = txGPSNick
                lblGPSRoll.Text = txGPSYaw
                lblGPSYaw.Text = txGPSRoll
                lblGPSGas.Text = ""
        End Select
        ' Only the Graphics objects are released. The bitmaps stay in use as the picture boxes'
        ' backgrounds.
        leftPad.Dispose() : rightPad.Dispose()
    End Sub
    ''' <summary>
    ''' Resets indicators, trackbars and labels to zero and gives both pads new blank bitmaps. It
    ''' does not change Mode or scrolled.
    ''' </summary>
    Public Sub ClearPS()
        lblP1.Text = 0 : lblP2.Text = 0 : lblP3.Text = 0 : lblP4.Text = 0
        lblP5.Text = 0 : lblP6.Text = 0 : lblP7.Text = 0 : lblP8.Text = 0
        tbGas.Value = 0 : tbNick.Value = 0
        tbRoll.Value = 0 : tbYaw.Value = 0
        pnP1.Top = 31 : pnP2.Top = 31 : pnP3.Top = 31 : pnP4.Top = 31
        pnP5.Top = 31 : pnP6.Top = 31 : pnP7.Top = 31 : pnP8.Top = 31

        lblGas.Text = 0 : lblNick.Text = 0
        lblRoll.Text = 0 : lblYaw.Text = 0
        lblGPSNick.Text = 0 : lblGPSRoll.Text = 0 : lblGPSYaw.Text = 0

        pbS1.BackgroundImage = New System.Drawing.Bitmap(90, 90)
        pbS2.BackgroundImage = New System.Drawing.Bitmap(90, 90)
    End Sub

    Private Sub pbS1_Click() Handles pbS1.Click, pbS2.Click
        ' Cycles 1, 2, 3, 4 and then back to 1.
        Mode += 1 : If Mode > 4 Then Mode = 1
        NewMode(Mode)
    End Sub
    ''' <summary>
    ''' Also serves as the entry point for setting the mode from other code. It puts the new number
    ''' into both pad tooltips and redraws at once.
    ''' </summary>
    Public Sub NewMode(ByVal smode As Integer)
        Mode = CShort(smode)
        ToolTip1.SetToolTip(pbS1, "Orange= RC, Blue= GPS, Mode= " & Mode & " (click to change)" & ChrW(13) & ChrW(10) & "Note: GPS max. value is +-500 which is a tilt of approx. +-45°")
        ToolTip1.SetToolTip(pbS2, "Orange= RC, Blue= GPS, Mode= " & Mode & " (click to change)" & ChrW(13) & ChrW(10) & "Note: GPS max. value is +-500 which is a tilt of approx. +-45°")
        ' With no track loaded, the trackbar branch is forced, so the pads show the hand-set
        ' values rather than centred zeros.
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Then scrolled = True
        UpdatePS()
    End Sub
    ''' <summary>
    ''' One handler serves all four trackbars. The flag makes UpdatePS read the trackbars and skip
    ''' copying recorded values back onto them.
    ''' </summary>
    Private Sub tbGas_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbGas.Scroll, tbYaw.Scroll, tbNick.Scroll, tbRoll.Scroll
        scrolled = True
        UpdatePS()
    End Sub
    Private Sub lblShowHide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblShowHide.Click
        ' The property setter updates the glyph and the form width.
        ShowTrackBars = Not ShowTrackBars
    End Sub
    Private Sub lblShowHide_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblShowHide.MouseEnter
        ToolTip1.Show("Show/Hide Gas, Yaw, Nick, Roll", Me)
        ' The hover glyph is chosen by the current width, not by ShowTrackBars, so this relies on
        ' the setter's exact value of 384.
        If Me.Width = 384 Then
            lblShowHide.Text = "ç"
        Else
            lblShowHide.Text = "è"
        End If

    End Sub
    Private Sub lblShowHide_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblShowHide.MouseLeave
        ' Restores the resting glyph that the ShowTrackBars setter uses for this width.
        If Me.Width = 384 Then
            lblShowHide.Text = "ß"
        Else
            lblShowHide.Text = "à"
        End If
    End Sub
    Private Sub SticksPotis_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' As in NewMode, when there is no track the first draw after showing uses the trackbar
        ' values.
        If Main.MKGPX.trk.trkseg.trkpt Is Nothing Then scrolled = True
        UpdatePS()
    End Sub
    Private Sub pbS1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbS1.Click, pbS2.Click

    End Sub
End Class
