''' <summary>The Player window stepping through the log, the open views following it.</summary>
Public Class PlayerTests
    Public Sub New()
        ' No ini is passed here, because the player tests do not use the log folder.
        AppHost.Start()
        LoadFlight()
        Ui(Sub()
               ' The player and the grid are opened only if they are hidden, since the menu items
               ' may toggle them.
               If Not Forms.Player.Visible Then Forms.Main.OpenPlayerToolStripMenuItem.PerformClick()
               If Not Forms.GridView.Visible Then Forms.Main.ShowGridViewToolStripMenuItem.PerformClick()
           End Sub)
        ' Selecting one row clears any range, so the player spans the whole track.
        SelectRows(0, 0)
        ' Stop puts the player at the first point of its span.
        Ui(Sub() Forms.Player.btnStop.PerformClick())
    End Sub

    Private Shared Function Point() As Integer
        Return Ui(Function() Forms.Main(Forms.Main))
    End Function

    ''' <summary>Rows first to last selected in the grid as with the mouse; one row is no range.</summary>
    Private Shared Sub SelectRows(first As Integer, last As Integer)
        Ui(Sub()
               ' Rows are selected one by one, then the grid's OnMouseUp is raised, because the
               ' player takes the range when a left mouse button is released.
               Forms.GridView.gView.ClearSelection()
               For i = first To last
                   Forms.GridView.gView.Rows(i).Selected = True
               Next
               Call_(Forms.GridView.gView, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
           End Sub)
    End Sub

    <Fact>
    Public Sub PlayerPlaysPausesStopsAndStepsWithTheViewsFollowing()
        ' btn10 sets the fastest speed shown, 10 points a second.
        Ui(Sub() Forms.Player.btn10.PerformClick())
        Ui(Sub() Forms.Player.btnPlay.PerformClick())
        ' Play moves one step at once, before the timer first fires.
        Assert.Equal(1, Point())
        WaitUntil(Function() Point() >= 5)
        Ui(Sub() Forms.Player.btnPlay.PerformClick())
        Dim paused As Integer = Point()
        Thread.Sleep(300)
        Assert.Equal(paused, Point())
        ' Pausing leaves the grid's selected row on the player's point.
        Assert.Equal(paused, Ui(Function() Forms.GridView.gView.SelectedRows(0).Index))
        ' The caption counts from 1, so point n shows as n + 1 of 40.
        Assert.Equal("Player - Trackpoint #" & paused + 1 & "/40", Ui(Function() Forms.Player.Text))
        Ui(Sub() Forms.Player.btnPlay.PerformClick())
        WaitUntil(Function() Point() > paused)
        Ui(Sub() Forms.Player.btnStop.PerformClick())
        Assert.Equal(0, Point())
        Assert.False(Ui(Function() Forms.Player.TimerPlayer.Enabled))

        Dim steps As New List(Of Integer)
        For Each b In Ui(Function() New Button() {Forms.Player.btnLast, Forms.Player.btn10min, Forms.Player.btn1minus, Forms.Player.btn10plus, Forms.Player.btn1plus, Forms.Player.btnFirst})
            Ui(Sub() b.PerformClick())
            steps.Add(Point())
        Next
        ' Starting at 0: Last gives 39, −10 gives 29, −1 gives 28, +10 gives 38, +1 gives 39, and
        ' First gives 0.
        Assert.Equal({39, 29, 28, 38, 39, 0}, steps)
        Ui(Sub() Forms.Player.btnMinus.PerformClick())
        ' btnMinus halves the speed, from 10 to 5 a second.
        Assert.Equal("Speed: 5.00 / sec", Ui(Function() Forms.Player.lblSpd.Text))
        Ui(Sub() Forms.Player.btn1.PerformClick())
        ' btn1 sets one point a second, an interval of 1000 ms.
        Assert.Equal(1000, Ui(Function() Forms.Player.TimerPlayer.Interval))
    End Sub

    <Fact>
    Public Sub PlayerStaysInsideTheTrackOrRangeAndLoopsOnlyWhenAsked()
        ' Steps that would leave the track are skipped, not clamped; speed tops out at 10 / sec.
        Ui(Sub()
               Forms.Player.btn10.PerformClick()
               Forms.Player.btnPlus.PerformClick()
               Forms.Player.btn10min.PerformClick()
               Forms.Player.btn1minus.PerformClick()
           End Sub)
        ' At 0, the −10 and −1 steps would leave the track, so the point stays at 0.
        Assert.Equal(0, Point())
        Assert.Equal("Speed: 10.00 / sec", Ui(Function() Forms.Player.lblSpd.Text))
        Ui(Sub()
               Forms.Player.btnLast.PerformClick()
               Forms.Player.btn1minus.PerformClick()
               Forms.Player.btn10plus.PerformClick()
           End Sub)
        ' Last gives 39 and −1 gives 38; +10 would reach 48, past the end, so the point stays at
        ' 38.
        Assert.Equal(38, Point())
        Ui(Sub()
               Forms.Player.cbLoop.Checked = False
               Forms.Player.btnPlay.PerformClick()
           End Sub)
        WaitUntil(Function() Not Ui(Function() Forms.Player.TimerPlayer.Enabled))
        ' Without Loop, playing stops the timer on the last point.
        Assert.Equal(39, Point())
        ' Play at the last point starts again from the first.
        Ui(Sub() Forms.Player.btnPlay.PerformClick())
        ' Play moves to 0 and steps once, giving 1.
        Assert.Equal(1, Point())
        Ui(Sub()
               Forms.Player.btnLast.PerformClick()
               Forms.Player.cbLoop.Checked = True
           End Sub)
        ' With Loop on, playing past 39 wraps back to the start, and the timer keeps running.
        WaitUntil(Function() Point() < 39)
        Assert.True(Ui(Function() Forms.Player.TimerPlayer.Enabled))

        ' A range selected in the grid bounds every button and the loop.
        Ui(Sub() Forms.Player.btnStop.PerformClick())
        SelectRows(10, 15)
        Ui(Sub() Forms.Player.btnStop.PerformClick())
        ' Stop goes to the range's start at 10, shown 1-based as point 11 of the range 11–16.
        Assert.Equal("Player - Trackpoint #11/11-16", Ui(Function() Forms.Player.Text))
        Ui(Sub()
               Forms.Player.btn1minus.PerformClick()
               Forms.Player.btn10plus.PerformClick()
           End Sub)
        ' −1 would give 9 and +10 would give 20, both outside the range 10–15, so both steps are
        ' skipped.
        Assert.Equal(10, Point())
        Ui(Sub() Forms.Player.btnLast.PerformClick())
        Assert.Equal(15, Point())
        Ui(Sub()
               Forms.Player.btn5.PerformClick()
               Forms.Player.btnPlay.PerformClick()
           End Sub)
        ' Play at the range's start moves straight to 11.
        Assert.Equal(11, Point())
        Dim highest As Integer
        WaitUntil(Function()
                      highest = Math.Max(highest, Point())
                      Return Point() = 10
                  End Function)
        ' The highest point seen before wrapping to 10 is 15, so the loop stays inside the range.
        Assert.Equal(15, highest)
        Ui(Sub() Forms.Player.btnStop.PerformClick())
    End Sub
End Class
