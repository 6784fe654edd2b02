''' <summary>
''' Auto move new logs: Main.InsertDetected given a card folder (what SDDetect passes on a card's
''' arrival), with the AutoMoveLogs dialog answered by its own buttons.
''' </summary>
Public Class AutoMoveTests
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ixdania_automove_" & Process.GetCurrentProcess().Id)
    Private Shared ReadOnly Logs As String = Path.Combine(Root, "logs")
    Private Shared ReadOnly Card As String = Path.Combine(Root, "card")

    ''' <summary>Writes folder/day/GPX/name holding its own path; returns that path.</summary>
    Private Shared Function PutLog(folder As String, day As String, name As String) As String
        Directory.CreateDirectory(Path.Combine(folder, day, "GPX"))
        Dim f As String = Path.Combine(folder, day, "GPX", name)
        File.WriteAllText(f, f)
        Return f
    End Function

    ''' <summary>Runs InsertDetected and clicks the dialog's button once the dialog is up.</summary>
    Private Shared Function Insert(yes As Boolean) As String
        Dim text As String = Nothing
        Ui(Sub()
               Dim t As New Timer With {.Interval = 100}
               AddHandler t.Tick, Sub()
                                      If Not Forms.AutoMoveLogs.Visible Then Exit Sub
                                      t.Stop()
                                      text = Forms.AutoMoveLogs.lblText.Text
                                      If yes Then Forms.AutoMoveLogs.btnYes.PerformClick() Else Forms.AutoMoveLogs.btnNo.PerformClick()
                                  End Sub
               t.Start()
               Forms.Main.InsertDetected(Card)
               t.Dispose()
           End Sub)
        Return text
    End Function

    <Fact>
    Public Sub CardLogsAreMovedOnYesAndLeftOnNo()
        PutLog(Logs, "20240501", "GPS00001.GPX")
        AppHost.Start("LogsDirectory=" & Logs & vbCrLf & "AutoCopyLogs=True" & vbCrLf)
        ' The option shows the SDDetect window at start; it must not stay over the main window.
        Assert.True(Ui(Function() Forms.Main.AutoMoveNewLogsToolStripMenuItem.Checked AndAlso Forms.SDDetect.IsHandleCreated AndAlso Not Forms.SDDetect.Visible))

        ' Yes: the clash in 20240501 gets the next number, the new day is copied as it is, the
        ' card's date folders are gone and the tree lists the moved logs.
        Dim log1 As String = PutLog(Card & "\log", "20240501", "GPS00001.GPX")
        Dim log2 As String = PutLog(Card & "\log", "20240502", "GPS00001.GPX")
        Assert.Equal("2 new log(s) in 2 dirs found in drive " & Card & vbCrLf & "Do you want me to move them to your Log-Directory?", Insert(True))
        Assert.Equal(log1, File.ReadAllText(Path.Combine(Logs, "20240501", "GPX", "GPS00002.GPX")))
        Assert.Equal(log2, File.ReadAllText(Path.Combine(Logs, "20240502", "GPX", "GPS00001.GPX")))
        Assert.Empty(Directory.GetDirectories(Path.Combine(Card, "log")))
        Assert.Equal("2 dirs / 3 logs", Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Equal("00001 00002", Ui(Function() String.Join(" ", Forms.Main.TVLog.Nodes.Find("20240501", True)(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))))

        ' No: card and log folder stay as they are.
        Dim log3 As String = PutLog(Card & "\log", "20240503", "GPS00001.GPX")
        Assert.StartsWith("1 new log(s) in 1 dirs", Insert(False))
        Assert.True(File.Exists(log3))
        Assert.False(Directory.Exists(Path.Combine(Logs, "20240503")))
        Assert.Equal("2 dirs / 3 logs", Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Empty(Messages)
        Directory.Delete(Root, True)
    End Sub
End Class
