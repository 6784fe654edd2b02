''' <summary>
''' Start-up and shutdown tests of the program. Each class holds a single Fact, so the runner gives
''' it a process of its own. AppHost.Start launches the program, using the given text as IxdaNia.ini
''' when there is any. The forms are then checked through Ui, and AppHost.Stop closes the program so
''' that the ini it writes on close can be read from Dir. CommandLineTests names a log in its public
''' shared CommandLine field, which the runner reads by reflection and passes as the program's first
''' argument.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstRunShowsAboutAndCloseWritesTheIni()
        AppHost.Start()
        ' With no ini and no argument, the main window and the About dialog are both up once Start
        ' returns.
        Assert.True(Ui(Function() Forms.Main.Visible AndAlso Forms.AboutDialog.Visible))
        AppHost.Stop()
        ' The file is read only after Stop, because the program writes it while closing. The
        ' geometry key being present shows that the write happened.
        Assert.Contains("MKToolWindowX/Y/W/H=", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
    End Sub
End Class

Public Class StartWithIniTests
    <Fact>
    Public Sub StartAppliesTheIniAndCloseWritesItBack()
        ' A blank line, as hand editing leaves it, is passed over.
        AppHost.Start("LogsDirectory=" & vbCrLf & vbCrLf & "MKToolWindowX/Y/W/H=40,30,900,700" & vbCrLf & "MKToolWindowSplitDist=222" & vbCrLf & "MKGraphFlagsValues=Free," & vbCrLf)
        ' The blank lines, one after the empty LogsDirectory and one in the middle, must not make
        ' the program report the ini as broken.
        Assert.DoesNotContain("IxdaNia.ini could not be opened properly!", Messages)
        Assert.False(Ui(Function() Forms.AboutDialog.Visible))
        ' W/H=900,700 from the ini becomes the main window's size. The X/Y part is only checked on
        ' the way out.
        Assert.Equal(New Size(900, 700), Ui(Function() Forms.Main.Size))
        ' LogsDirectory is empty, so the program reports a directory it cannot find. The test
        ' expects that message rather than none.
        Assert.Contains(Messages, Function(m) m.StartsWith("Can not access or find directory"))
        ' The flags chart reads its series by item name: the flags left available are named as shown.
        Assert.All(Ui(Function() Forms.Main._graphValues(10).lwAvail.Items.Cast(Of ListViewItem).ToList()), Sub(i) Assert.Equal(i.Text, i.Name))
        ' Resizing just before Stop shows that the saved values come from the window, not from the
        ' ini read at start. 800,600 replaces 900,700, while 40,30 stays.
        Ui(Sub() Forms.Main.Size = New Size(800, 600))
        AppHost.Stop()
        Assert.Contains("MKToolWindowX/Y/W/H=40,30,800,600", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
    End Sub
End Class

Public Class ConfigTests
    ''' <summary>
    ''' Start geometry 40,30,900,700. The sizes asserted below are tracked against it through both
    ''' config slots.
    ''' </summary>
    Private Shared ReadOnly Ini As String = "LogsDirectory=" & vbCrLf & "MKToolWindowX/Y/W/H=40,30,900,700" & vbCrLf

    <Fact>
    Public Sub ConfigSlotsSaveAndExitWithoutSavingKeepsTheFile()
        AppHost.Start(Ini)
        Ui(Sub()
               Forms.Main.Size = New Size(800, 600)
               ' No grid column chosen.
               Forms.GridViewValues.lwSel.Items.Clear()
               ' Switching to slot 2 first writes slot 1, which holds the 800x600 size and the
               ' emptied grid selection set just above.
               Forms.Main.tsbmConfig2.PerformClick()
           End Sub)
        ' Leaving slot 1 saves it; slot 2 has no file yet, so it starts from IxdaNia.ini.
        Assert.Contains("MKToolWindowX/Y/W/H=40,30,800,600", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
        ' An empty grid selection is saved as the bare key with nothing after the equals sign.
        Assert.Contains("GridViewValues=" & Environment.NewLine, File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
        Assert.DoesNotContain(Messages, Function(m) m.StartsWith("Error writing") OrElse m.EndsWith("opened properly!"))
        ' Slot 2 was loaded from the IxdaNia.ini just written, so the cleared grid selection
        ' carries over.
        Assert.Equal(0, Ui(Function() Forms.GridViewValues.lwSel.Items.Count))
        ' The config drop-down's caption starts with the slot number in parentheses.
        Assert.StartsWith("(2) ", Ui(Function() Forms.Main.tsddbConfig.Text))
        Ui(Sub()
               Forms.Main.Size = New Size(700, 500)
               ' Save writes 700x500 to IxdaNia_2.ini. The 640x480 set afterwards is meant to be
               ' thrown away by Exit without saving.
               Forms.Main.SaveSettingsToolStripMenuItem.PerformClick()
               Forms.Main.Size = New Size(640, 480)
               Forms.Main.ExitWithoutSavingToolStripMenuItem.PerformClick()
           End Sub)
        AppHost.Stop()
        ' The slot 2 file keeps the saved 700,500, not the later 640,480.
        Assert.Contains("MKToolWindowX/Y/W/H=40,30,700,500", File.ReadAllText(Path.Combine(Dir, "IxdaNia_2.ini")))
        ' Nothing done in slot 2 touches slot 1's file.
        Assert.Contains("MKToolWindowX/Y/W/H=40,30,800,600", File.ReadAllText(Path.Combine(Dir, "IxdaNia.ini")))
    End Sub
End Class

Public Class CommandLineTests
    ''' <summary>
    ''' Public and shared so the runner can read it by name without an instance and start the
    ''' program with this path as its argument.
    ''' </summary>
    Public Shared ReadOnly CommandLine As String = Path.Combine(AppHost.Dir, "Data", "flight.GPX")

    <Fact>
    Public Sub FileOnTheCommandLineIsOpenedAtStartInsteadOfAbout()
        AppHost.Start()
        ' The path is kept exactly as given on the command line, so it compares equal with no
        ' normalising.
        Assert.Equal(CommandLine, Ui(Function() Forms.Main.CurrentGPXFile))
        Assert.StartsWith("Flight date:", Ui(Function() Forms.Main.txtStats.Text))
        ' The status bar names the file once its reset timer has run.
        Dim until As Date = Now.AddSeconds(10)
        ' Polls for up to 10 seconds. If the status still starts with Loading after that, the
        ' assertion below fails.
        Do While Ui(Function() Forms.Main.tslblStatus.Text).StartsWith("Loading") AndAlso Now < until
            Thread.Sleep(100)
        Loop
        ' A file given on the command line is labelled (External file) before its path.
        Assert.Equal("(External file) " & CommandLine, Ui(Function() Forms.Main.tslblStatus.Text))
        Assert.False(Ui(Function() Forms.AboutDialog.Visible))
    End Sub
End Class
