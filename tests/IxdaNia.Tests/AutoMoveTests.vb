''' <summary>
''' Auto move new logs: Main.InsertDetected given a card folder (what SDDetect passes on a card's
''' arrival), with the AutoMoveLogs dialog answered by its own buttons.
''' </summary>
Public Class AutoMoveTests
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ixdania_automove_" & Process.GetCurrentProcess().Id)
    Private Shared ReadOnly Logs As String = Path.Combine(Root, "logs")

    ''' <summary>Writes folder/day/GPX/name holding its own path; returns that path.</summary>
    Private Shared Function PutLog(folder As String, day As String, name As String) As String
        Directory.CreateDirectory(Path.Combine(folder, day, "GPX"))
        Dim f As String = Path.Combine(folder, day, "GPX", name)
        File.WriteAllText(f, f)
        Return f
    End Function

    ''' <summary>Starts the program once with a log folder holding 20240501/GPX/GPS00001.GPX.</summary>
    Private Shared Sub StartWithLogs()
        If Not Directory.Exists(Logs) Then PutLog(Logs, "20240501", "GPS00001.GPX")
        AppHost.Start("LogsDirectory=" & Logs & vbCrLf & "AutoCopyLogs=True" & vbCrLf)
        SyncLock Messages
            Messages.Clear()
        End SyncLock
    End Sub

    ''' <summary>Runs InsertDetected and clicks the dialog's button once the dialog is up.</summary>
    Private Shared Function Insert(card As String, yes As Boolean) As String
        Dim text As String = Nothing
        Ui(Sub()
               Dim t As New Windows.Forms.Timer With {.Interval = 100}
               AddHandler t.Tick, Sub()
                                      If Not Forms.AutoMoveLogs.Visible Then Exit Sub
                                      t.Stop()
                                      text = Forms.AutoMoveLogs.lblText.Text
                                      If yes Then Forms.AutoMoveLogs.btnYes.PerformClick() Else Forms.AutoMoveLogs.btnNo.PerformClick()
                                  End Sub
               t.Start()
               Forms.Main.InsertDetected(card)
               t.Dispose()
           End Sub)
        Return text
    End Function

    <Fact>
    Public Sub CardLogsAreMovedOnYesAndLeftOnNo()
        StartWithLogs()
        ' The option shows the SDDetect window at start; it must not stay over the main window.
        Assert.True(Ui(Function() Forms.Main.AutoMoveNewLogsToolStripMenuItem.Checked AndAlso Forms.SDDetect.IsHandleCreated AndAlso Not Forms.SDDetect.Visible))

        ' Yes: the clash in 20240501 gets the next number, the new day is copied as it is, the
        ' card's date folders are gone and the tree lists the moved logs.
        Dim card As String = Path.Combine(Root, "card")
        Dim log1 As String = PutLog(card & "\log", "20240501", "GPS00001.GPX")
        Dim log2 As String = PutLog(card & "\log", "20240502", "GPS00001.GPX")
        Assert.Equal("2 new log(s) in 2 dirs found in drive " & card & vbCrLf & "Do you want me to move them to your Log-Directory?", Insert(card, True))
        Assert.Equal(log1, File.ReadAllText(Path.Combine(Logs, "20240501", "GPX", "GPS00002.GPX")))
        Assert.Equal(log2, File.ReadAllText(Path.Combine(Logs, "20240502", "GPX", "GPS00001.GPX")))
        Assert.Empty(Directory.GetDirectories(Path.Combine(card, "log")))
        Assert.Equal("00001 00002", Ui(Function() String.Join(" ", Forms.Main.TVLog.Nodes.Find("20240501", True)(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))))
        Dim stat As String = Ui(Function() Forms.Main.lblLogsStat.Text)

        ' No: card and log folder stay as they are.
        Dim log3 As String = PutLog(card & "\log", "20240503", "GPS00001.GPX")
        Assert.StartsWith("1 new log(s) in 1 dirs", Insert(card, False))
        Assert.True(File.Exists(log3))
        Assert.False(Directory.Exists(Path.Combine(Logs, "20240503")))
        Assert.Equal(stat, Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub AFailedCopyLeavesTheCardsLogs()
        StartWithLogs()
        ' The day's GPX folder cannot be made in the log folder, where a file has that name.
        Dim card As String = Path.Combine(Root, "card2")
        Dim log1 As String = PutLog(card & "\log", "20240504", "GPS00001.GPX")
        Directory.CreateDirectory(Path.Combine(Logs, "20240504"))
        File.WriteAllText(Path.Combine(Logs, "20240504", "GPX"), "")
        Insert(card, True)
        Assert.True(File.Exists(log1))
        Assert.StartsWith("Error trying to move logs:", Assert.Single(Messages))
    End Sub

    <Fact>
    Public Sub GetNextFileNameNumbersBoardNamesAndSuffixesOthers()
        StartWithLogs()
        Dim dst As String = Path.Combine(Root, "names") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dst)
        For Each f In {"GPS00013.GPX", "00000042.GPX", "TRACK_1.GPX"}
            File.WriteAllText(dst & f, "")
        Next
        Dim nextName = Function(name As String) CStr(Ui(Function() Call_(Forms.Main, "GetNextFileName", dst, name)))
        ' GPS + five digits and eight digits count up past taken numbers, in their own extension.
        Assert.Equal("GPS00014.GPX", nextName("GPS00012.GPX"))
        Assert.Equal("GPS00013.KML", nextName("GPS00012.KML"))
        Assert.Equal("00000043.GPX", nextName("00000041.GPX"))
        Assert.Equal("00000042.KML", nextName("00000041.KML"))
        ' Any other name gets the first free _n suffix.
        Assert.Equal("TRACK_2.GPX", nextName("TRACK.GPX"))
        Assert.Equal("GPSABCDE_1.GPX", nextName("GPSABCDE.GPX"))
        Assert.Equal("20240501_1_1.GPX", nextName("20240501_1.GPX"))
        Assert.Equal("notes_1.txt", nextName("notes.txt"))
    End Sub
End Class
