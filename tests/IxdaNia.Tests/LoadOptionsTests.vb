''' <summary>Program > Load with Options: the LoadOptions dialog and its Load button.</summary>
Public Class LoadOptionsTests
    Public Sub New()
        AppHost.Start("LogsDirectory=" & vbCrLf)
    End Sub

    <Fact>
    Public Sub LoadButtonShowsOnlyTheChosenTracks()
        Ui(Sub()
               Forms.Main.ShowGridViewToolStripMenuItem.PerformClick()
               Forms.Main.ToolStripMenuItemGW1.PerformClick()
               Forms.Main.LoadWithOptionsToolStripMenuItem.PerformClick()
           End Sub)
        Ui(Sub()
               Forms.LoadOptions.nudStartTrack.Value = 3
               Forms.LoadOptions.nudEndTrack.Value = 20
               Forms.LoadOptions.nudEveryTrack.Value = 4
               AnswerFileDialog(Sample("flight.GPX"))
               Forms.LoadOptions.btnLoad.PerformClick()
           End Sub)
        Assert.False(Ui(Function() Forms.LoadOptions.Visible))
        ' Tracks 3, 7, 11, 15 and 19 of the file (its flight time is the track number + 4).
        Assert.Equal({7, 11, 15, 19, 23}, Ui(Function() Forms.Main.MKGPX.trk.trkseg.trkpt.Select(Function(p) CInt(p.ext.FlightTime)).ToArray))
        Assert.Contains("Duration   : 16 secs", Summary())
        Assert.Equal(5, Ui(Function() Forms.GridView.gView.Rows.Count))
        Assert.Equal(4, Ui(Function() CInt(Call_(Forms.Main._graphView(0), "lastSeg"))))
    End Sub

    <Fact>
    Public Sub TrackBoxesTakeOnlyWholeNumbersInRange()
        Dim typed = Function(text As String) Ui(Function()
                                                     Forms.LoadOptions.nudEveryTrack.Text = text
                                                     Return Forms.LoadOptions.nudEveryTrack.Value
                                                 End Function)
        ' A step of 0 would keep no track; numbers past the end are the box's maximum.
        Assert.Equal(1D, typed("0"))
        Assert.Equal(999999D, typed("1000000"))
        ' No decimal point is taken (a typed 2.5 was shown as 3 but loaded from track 2).
        Dim taken = Function(c As Char) Ui(Function()
                                                Dim e As New KeyPressEventArgs(c)
                                                Call_(Forms.LoadOptions.nudStartTrack, "OnKeyPress", e)
                                                Return Not e.Handled
                                            End Function)
        Assert.Equal({False, False, True, True}, {taken("."c), taken(","c), taken("5"c), taken(ChrW(8))})
    End Sub
End Class
