''' <summary>
''' A playback window that steps through the loaded track's points by moving the shared index
''' Main.SyncTime(Me) forward on each TimerPlayer tick. Playback is bounded either by the grid
''' selection (GridView.firstselected to GridView.lastselected) or, when neither bound is set, by
''' the whole trkpt array. Play, pause and stop are told apart by the timer's Enabled state plus the
''' IsPause flag. The step buttons and keyboard shortcuts move the same index by 1 or 10 without
''' ever leaving the active range. The speed buttons change only the timer interval and show the
''' resulting points-per-second rate.
''' </summary>
Public Class Player

    ''' <summary>
    ''' Separates paused from stopped: both leave the timer disabled, but only a pause lets the next
    ''' Play click resume at the current index instead of choosing a start point.
    ''' </summary>
    Dim IsPause As Boolean = False

    ''' <summary>
    ''' The image follows the timer rather than IsPause, so a paused player shows the Play icon,
    ''' just as a stopped one does.
    ''' </summary>
    Private Sub btnPlay_MouseDown() Handles btnPlay.MouseDown
        If TimerPlayer.Enabled = False Then
            btnPlay.Image = My.Resources.Play_s
        Else
            btnPlay.Image = My.Resources.Pause_s
        End If
    End Sub

    ''' <summary>
    ''' MouseUp is handled here too, so the button goes back to its hover image after a click, and
    ''' the icon can switch between Play and Pause at that moment.
    ''' </summary>
    Private Sub btnPlay_MouseEnter() Handles btnPlay.MouseEnter, btnPlay.MouseUp
        If TimerPlayer.Enabled = False Then
            btnPlay.Image = My.Resources.Play_h
        Else
            btnPlay.Image = My.Resources.Pause_h
        End If
    End Sub

    Private Sub btnPlay_MouseLeave() Handles btnPlay.MouseLeave
        If TimerPlayer.Enabled = False Then
            btnPlay.Image = My.Resources.Play_n
        Else
            btnPlay.Image = My.Resources.Pause_n
        End If
    End Sub

    Private Sub btnPlay_Click() Handles btnPlay.Click
        ' Nothing happens when no trackpoints are loaded or while VirtualOSD.Timer1 is running, so
        ' the two timers never drive playback together.
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing AndAlso Not VirtualOSD.Timer1.Enabled Then
            If IsPause Then
                IsPause = False
                TimerPlayer.Enabled = True
            Else
                If TimerPlayer.Enabled Then
                    IsPause = True
                    TimerPlayer.Enabled = False
                Else
                    ' A selection counts as set when either bound differs from Nothing, which for
                    ' a numeric field means it is nonzero.
                    If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                        Main.SyncTime(Me) = GridView.firstselected
                    Else
                        ' Without a selection, playback continues from the current index and only
                        ' rewinds to 0 when it already sits on the last point.
                        If Main.SyncTime(Me) = Main.MKGPX.trk.trkseg.trkpt.Length - 1 Then
                            Main.SyncTime(Me) = 0
                        End If
                    End If
                    TimerPlayer.Enabled = True
                    ' Calling the tick at once makes the first step with no wait of one interval.
                    ' For example, firstselected = 5 moves to 6 straight away, unless lastselected
                    ' is also 5.
                    TimerPlayer_Tick(Me, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub TimerPlayer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPlayer.Tick
        ' Each tick moves one point. At the upper bound, the position either wraps to the range
        ' start when Loop is checked, or playback stops and the Play icon is restored. IsPause
        ' stays False, so the next Play click starts fresh.
        If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
            If Main.SyncTime(Me) < GridView.lastselected Then
                Main.SyncTime(Me) += 1
            Else
                If cbLoop.Checked = True Then
                    Main.SyncTime(Me) = GridView.firstselected
                Else
                    btnPlay.Image = My.Resources.Play_n
                    TimerPlayer.Enabled = False
                End If
            End If
        Else
            If Main.SyncTime(Me) < Main.MKGPX.trk.trkseg.trkpt.Length - 1 Then
                Main.SyncTime(Me) += 1
            Else
                If cbLoop.Checked = True Then
                    Main.SyncTime(Me) = 0
                Else
                    btnPlay.Image = My.Resources.Play_n
                    TimerPlayer.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Sub btnMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinus.Click
        ' A longer interval means a slower rate. The label shows 1000 / interval points per
        ' second, so 300 ms reads "3.33 / sec".
        TimerPlayer.Interval += 100
        lblSpd.Text = "Speed: " & Format(Math.Round(1000 / TimerPlayer.Interval, 2), "0.00") & " / sec"
    End Sub

    Private Sub btnPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlus.Click
        ' The interval is only lowered while it is above 100 ms, which keeps it positive for the
        ' division below.
        If TimerPlayer.Interval > 100 Then TimerPlayer.Interval -= 100
        lblSpd.Text = "Speed: " & Format(Math.Round(1000 / TimerPlayer.Interval, 2), "0.00") & " / sec"
    End Sub

    ''' <summary>
    ''' Unlike a pause, Stop clears IsPause and rewinds to the range start, so the next Play begins
    ''' from there. It is public, so other code can call it.
    ''' </summary>
    Public Sub btnStop_Click() Handles btnStop.Click
        btnPlay.Image = My.Resources.Play_n
        IsPause = False
        TimerPlayer.Enabled = False
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                Main.SyncTime(Me) = GridView.firstselected
            Else
                Main.SyncTime(Me) = 0
            End If
        End If
    End Sub

    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                Main.SyncTime(Me) = GridView.firstselected
            Else
                Main.SyncTime(Me) = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the range end without touching the timer, so a running player then wraps or stops
    ''' on its next tick.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLast.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                Main.SyncTime(Me) = GridView.lastselected
            Else
                Main.SyncTime(Me) = Main.MKGPX.trk.trkseg.trkpt.Length - 1
            End If
        End If
    End Sub

    Private Sub btn10min_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn10min.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                ' A 10-point step happens only if it fits entirely within the range. There is no
                ' clamping: at index 7 with no selection, 7 - 10 = -3 < 0, so the position stays
                ' at 7.
                If (Main.SyncTime(Me) - 10) >= GridView.firstselected Then
                    Main.SyncTime(Me) -= 10
                End If
            Else
                If (Main.SyncTime(Me) - 10) >= 0 Then
                    Main.SyncTime(Me) -= 10
                End If
            End If
        End If
    End Sub

    Private Sub btn10plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn10plus.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                If (Main.SyncTime(Me) + 10) <= GridView.lastselected Then
                    Main.SyncTime(Me) += 10
                End If
            Else
                If (Main.SyncTime(Me) + 10) <= Main.MKGPX.trk.trkseg.trkpt.Length - 1 Then
                    Main.SyncTime(Me) += 10
                End If
            End If
        End If
    End Sub

    Sub UpdatePlayer()
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                ' The + inside the & chain is evaluated first, so indices are shown 1-based.
                ' Stored indices 9 to 19 with the current index at 9 give "Trackpoint #10/10-20".
                Me.Text = "Player - Trackpoint #" & Main.SyncTime(Me) + 1 & "/" & GridView.firstselected + 1 & "-" & GridView.lastselected + 1
            Else
                ' With 120 points and index 0, the title reads "Player - Trackpoint #1/120".
                Me.Text = "Player - Trackpoint #" & Main.SyncTime(Me) + 1 & "/" & Main.MKGPX.trk.trkseg.trkpt.Length
            End If
        End If
    End Sub

    Private Sub Player_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is cancelled and the form is hidden instead, so this instance keeps its timer
        ' interval, Loop setting and position, and can be shown again.
        e.Cancel = True
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' The handler is attached to the form and to every button and the checkbox, so the shortcuts
    ''' work whichever control has focus.
    ''' </summary>
    Private Sub Player_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnStop.KeyDown, btnFirst.KeyDown, btn10plus.KeyDown, _
                                                                        btnPlus.KeyDown, btnMinus.KeyDown, btnLast.KeyDown, btn10min.KeyDown, _
                                                                        btnPlay.KeyDown, btn1plus.KeyDown, btn1minus.KeyDown, btn1.KeyDown, btn5.KeyDown, _
                                                                        btn10.KeyDown, cbLoop.KeyDown
        If e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.Add Then
            ' Shift, held alone as the only modifier, or Caps Lock turns a 1-point step into a
            ' 10-point step. PageUp or numpad plus moves forward, and PageDown or numpad minus
            ' moves back.
            If e.Modifiers = Keys.Shift Or sender.IsKeyLocked(Keys.CapsLock) Then
                btn10plus_Click(Me, Nothing)
            Else
                btn1plus_Click(Me, Nothing)
            End If
        ElseIf e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.Subtract Then
            If e.Modifiers = Keys.Shift Or sender.IsKeyLocked(Keys.CapsLock) Then
                btn10min_Click(Me, Nothing)
            Else
                btn1minus_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub Player_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ' The position is not saved while minimized, because a minimized window's Location is not
        ' where it should be restored.
        If Me.WindowState <> FormWindowState.Minimized Then
            Main.MKPlayerPos = Me.Location
        End If
    End Sub

    Private Sub btnStop_MouseDown() Handles btnStop.MouseDown
        btnStop.Image = My.Resources.Stop_s
    End Sub

    Private Sub btnStop_MouseEnter() Handles btnStop.MouseEnter, btnStop.MouseUp
        btnStop.Image = My.Resources.Stop_h
    End Sub

    Private Sub btnStop_MouseLeave() Handles btnStop.MouseLeave
        btnStop.Image = My.Resources.Stop_n
    End Sub

    Private Sub btnFirst_MouseDown() Handles btnFirst.MouseDown
        btnFirst.Image = My.Resources.RR_s
    End Sub

    Private Sub btnFirst_MouseEnter() Handles btnFirst.MouseEnter, btnFirst.MouseUp
        btnFirst.Image = My.Resources.RR_h
    End Sub

    Private Sub btnFirst_MouseLeave() Handles btnFirst.MouseLeave
        btnFirst.Image = My.Resources.RR_n
    End Sub

    Private Sub btnLast_MouseDown() Handles btnLast.MouseDown
        btnLast.Image = My.Resources.FF_s
    End Sub

    Private Sub btnLast_MouseEnter() Handles btnLast.MouseEnter, btnLast.MouseUp
        btnLast.Image = My.Resources.FF_h
    End Sub

    Private Sub btnLast_MouseLeave() Handles btnLast.MouseLeave
        btnLast.Image = My.Resources.FF_n
    End Sub

    Private Sub btn1minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1minus.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                ' Same bounds rule as the 10-point buttons: the step is skipped, not clamped, when
                ' it would leave the range.
                If (Main.SyncTime(Me) - 1) >= GridView.firstselected Then
                    Main.SyncTime(Me) -= 1
                End If
            Else
                If (Main.SyncTime(Me) - 1) >= 0 Then
                    Main.SyncTime(Me) -= 1
                End If
            End If
        End If
    End Sub

    Private Sub btn1plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1plus.Click
        If Main.MKGPX.trk.trkseg.trkpt IsNot Nothing Then
            If GridView.firstselected <> Nothing Or GridView.lastselected <> Nothing Then
                ' At the range end this does nothing, so holding the key never steps past
                ' lastselected or the last trackpoint.
                If (Main.SyncTime(Me) + 1) <= GridView.lastselected Then
                    Main.SyncTime(Me) += 1
                End If
            Else
                If (Main.SyncTime(Me) + 1) <= Main.MKGPX.trk.trkseg.trkpt.Length - 1 Then
                    Main.SyncTime(Me) += 1
                End If
            End If
        End If
    End Sub

    Private Sub btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1.Click
        ' These presets set the interval to 1000, 200 and 100 ms, which the label shows as 1.00,
        ' 5.00 and 10.00 points per second.
        TimerPlayer.Interval = 1000
        lblSpd.Text = "Speed: " & Format(Math.Round(1000 / TimerPlayer.Interval, 2), "0.00") & " / sec"
    End Sub

    Private Sub btn5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn5.Click
        TimerPlayer.Interval = 200
        lblSpd.Text = "Speed: " & Format(Math.Round(1000 / TimerPlayer.Interval, 2), "0.00") & " / sec"
    End Sub

    Private Sub btn10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn10.Click
        TimerPlayer.Interval = 100
        lblSpd.Text = "Speed: " & Format(Math.Round(1000 / TimerPlayer.Interval, 2), "0.00") & " / sec"
    End Sub
End Class
