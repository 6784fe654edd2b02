Public Class StartTests
    <Fact>
    Public Sub FirstRunShowsAboutAndCloseWritesTheIni()
        AppHost.Start()
        Assert.True(Ui(Function() Forms.Main.Visible AndAlso Forms.AboutDialog.Visible))
        AppHost.Stop()
        Assert.Contains("MKToolWindowX/Y/W/H=", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
    End Sub
End Class

Public Class StartWithIniTests
    <Fact>
    Public Sub StartAppliesTheIniAndCloseWritesItBack()
        AppHost.Start("LogsDirectory=" & vbCrLf & "MKToolWindowX/Y/W/H=40,30,900,700" & vbCrLf & "MKToolWindowSplitDist=222" & vbCrLf)
        Assert.False(Ui(Function() Forms.AboutDialog.Visible))
        Assert.Equal(New Size(900, 700), Ui(Function() Forms.Main.Size))
        Assert.Contains(Messages, Function(m) m.StartsWith("Can not access or find directory"))
        Ui(Sub() Forms.Main.Size = New Size(800, 600))
        AppHost.Stop()
        Assert.Contains("MKToolWindowX/Y/W/H=40,30,800,600", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
    End Sub
End Class
