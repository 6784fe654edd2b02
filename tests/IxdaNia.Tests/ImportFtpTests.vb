''' <summary>
''' Import from MK-Tool against a real FTP server: Debian's pyftpdlib, started by each test on
''' 127.0.0.1 with a free port and stopped at its end, serving /LOG/&lt;date&gt;/GPX|KML.
''' </summary>
Public Class ImportFtpTests
    ' The local log folder, with one day already fetched: 0001.GPX as on the server (same size,
    ' other bytes) and "0002 b.GPX" of another size than the server's.
    Private Shared ReadOnly Local As String = MakeLocal()

    ''' <summary>
    ''' The folder gets a fresh Guid name, so no files from an earlier run are in it. The local
    ''' 0001.GPX is 16 characters, like the server's "&lt;gpx&gt;serve&lt;/gpx&gt;", and the test
    ''' expects it kept. "0002 b.GPX" holds 8 characters against the server's 24, and the test
    ''' expects it fetched again.
    ''' </summary>
    Private Shared Function MakeLocal() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "ixdania-ftp-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(d, "20240102", "GPX"))
        File.WriteAllText(Path.Combine(d, "20240102", "GPX", "0001.GPX"), "<gpx>local</gpx>")
        File.WriteAllText(Path.Combine(d, "20240102", "GPX", "0002 b.GPX"), "<gpx>cut")
        Return d
    End Function

    ''' <summary>
    ''' As a user does, opens Log directory > Import from MK-Tool..., fills in the server of Serve
    ''' with the given password and starts the synchronization.
    ''' </summary>
    Private Shared Sub Synchronize(password As String, ParamArray files As String())
        ' Serve kills the server as soon as this action returns, so everything the tests check
        ' afterwards must have been done within the btnImport click.
        Serve(Sub(port) Ui(Sub()
                               Forms.Main.ImportFromMKToolStripMenuItem.PerformClick()
                               Forms.ImportFTP.txtIP.Text = "127.0.0.1"
                               Forms.ImportFTP.txtPort.Text = port.ToString
                               Forms.ImportFTP.txtUserName.Text = "mk"
                               Forms.ImportFTP.txtPassword.Text = password
                               Forms.ImportFTP.btnImport.PerformClick()
                           End Sub), files)
    End Sub

    ''' <summary>
    ''' Serves files (path under /LOG, text, ...) by pyftpdlib on a free port with user mk and
    ''' password secret (Debian's own python3 has the package) while use runs with the port. The
    ''' server is stopped when it has ended.
    ''' </summary>
    Private Shared Sub Serve(use As Action(Of Integer), ParamArray files As String())
        ' AppHost.Start writes the ini only on the first call in the process; any later call
        ' returns at once with the program as it already runs.
        AppHost.Start("LogsDirectory=" & Local & vbCrLf)
        Dim root As String = Path.Combine(Path.GetTempPath(), "ixdania-ftpd-" & Guid.NewGuid.ToString("N"))
        ' The arguments come in pairs of path and text. For example, ("1.GPX", "<gpx/>") writes
        ' root/LOG/1.GPX holding "<gpx/>".
        For i As Integer = 0 To files.Length - 1 Step 2
            Dim f As String = Path.Combine(root, "LOG", files(i))
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            File.WriteAllText(f, files(i + 1))
        Next
        ' Port 0 lets the system pick a free port. The listener is stopped again so pyftpdlib can
        ' bind that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' Standard error is redirected and then read asynchronously, so the server's log cannot
        ' fill the pipe and stall the server.
        Dim psi As New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -d """ & root & """ -u mk -P secret") With {.UseShellExecute = False, .RedirectStandardError = True}
        Dim server As Process = Process.Start(psi)
        Try
            server.BeginErrorReadLine()
            Dim until As Date = Now.AddSeconds(20)
            ' Polls with plain TCP connects until the server accepts one, for up to 20 seconds;
            ' after that the last SocketException is rethrown.
            Do
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                    End Using
                    Exit Do
                Catch ex As Net.Sockets.SocketException
                    If Now > until Then Throw
                    Threading.Thread.Sleep(100)
                End Try
            Loop
            use(port)
        Finally
            ' Runs even when use throws. Waiting for the exit lets the server let go of root
            ' before the folder is deleted.
            server.Kill()
            server.WaitForExit(10000)
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ImportFetchesNewLogsIntoTheLogFolderAndTheTree()
        ' Expected counts: the GPX files are 0002 b of 20240102 plus 0001 of 20240103_1, so 2. The
        ' KML files are both of 20240102 plus both of 20240103_1, so 4. The only new date folder
        ' is 20240103_1. The new GPX folder is 20240103_1/GPX, and the new KML folders are those
        ' of 20240102 and 20240103_1.
        Synchronize("secret",
            "20240101/GPX/0001.GPX", "<gpx>older day</gpx>",
            "20240102/GPX/0001.GPX", "<gpx>serve</gpx>",
            "20240102/GPX/0002 b.GPX", "<gpx>second flight</gpx>",
            "20240102/KML/0001.KML", "<kml>1</kml>",
            "20240102/KML/0002 b.KML", "<kml>2</kml>",
            "20240103_1/GPX/0001.GPX", "<gpx>new day</gpx>",
            "20240103_1/KML/0001.KML", "<kml>3</kml>",
            "20240103_1/KML/0000.KML", "<kml>only</kml>")
        Assert.False(Directory.Exists(Path.Combine(Local, "20240101")))
        Assert.Equal("<gpx>local</gpx>", File.ReadAllText(Path.Combine(Local, "20240102", "GPX", "0001.GPX")))
        Assert.Equal("<gpx>second flight</gpx>", File.ReadAllText(Path.Combine(Local, "20240102", "GPX", "0002 b.GPX")))
        Assert.Equal("<kml>2</kml>", File.ReadAllText(Path.Combine(Local, "20240102", "KML", "0002 b.KML")))
        Assert.Equal("<gpx>new day</gpx>", File.ReadAllText(Path.Combine(Local, "20240103_1", "GPX", "0001.GPX")))
        Assert.Equal("<kml>3</kml>", File.ReadAllText(Path.Combine(Local, "20240103_1", "KML", "0001.KML")))
        Assert.Equal("<kml>only</kml>", File.ReadAllText(Path.Combine(Local, "20240103_1", "KML", "0000.KML")))
        Assert.Equal("Synchronization succsessfully completed!", Ui(Function() Forms.ImportFTP.lblStatus.Text))
        Assert.Equal("GPX/KML files copied: 2 / 4", Ui(Function() Forms.ImportFTP.lblLogs.Text))
        Assert.Equal("Date directories created: 1", Ui(Function() Forms.ImportFTP.lblDirs.Text))
        Assert.Equal("GPX/KML directories created: 1 / 2", Ui(Function() Forms.ImportFTP.lblGPXKMLDirsCreated.Text))
        Assert.Contains("→ RETR /LOG/20240102/GPX/0002 b.GPX", Ui(Function() Forms.ImportFTP.teLog.Text))
        ' Three logs matches the GPX files of the two days: two in 20240102 and one in 20240103_1.
        Assert.Equal("2 dirs / 3 logs", Ui(Function() Forms.Main.lblLogsStat.Text))
        Assert.Single(Ui(Function() Forms.Main.TVLog.Nodes.Find("20240103_1", True)))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub ResumedDownloadFetchesTheRestOfTheFile()
        ' The temp file holds "<gpx>res", the first 8 of the server's 18 characters. With its last
        ' argument True, ReceiveFile must add only the remaining 10.
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "<gpx>res")
        Serve(Sub(port) Ui(Sub()
                               Dim c As New IxdaNia.FTP.FtpClient With {.Host = "127.0.0.1", .Port = port, .Username = "mk", .Password = "secret"}
                               c.Open()
                               ' 18 is the length of "<gpx>resumed</gpx>", the file that the
                               ' server holds.
                               Forms.ImportFTP.currentFileSize = 18
                               c.ReceiveFile(f, "/LOG/1.GPX", IxdaNia.FTP.TransferMode.Binary, True)
                               c.CloseConnection()
                           End Sub), "1.GPX", "<gpx>resumed</gpx>")
        Assert.Equal("<gpx>resumed</gpx>", File.ReadAllText(f))
        Assert.True(IxdaNia.FTP.FTPSuccess)
    End Sub

    <Fact>
    Public Sub AClientOpensAgainAfterAListing()
        ' The test passes if the second Open, on the same client after a listing and a close,
        ' throws nothing.
        Serve(Sub(port) Ui(Sub()
                               Dim c As New IxdaNia.FTP.FtpClient With {.Host = "127.0.0.1", .Port = port, .Username = "mk", .Password = "secret"}
                               c.Open()
                               c.SetCurrentDirectory("/LOG")
                               Assert.Equal("1.GPX", Assert.Single(c.GetFileList("")).Filename)
                               c.CloseConnection()
                               c.Open()
                               c.CloseConnection()
                           End Sub), "1.GPX", "<gpx/>")
    End Sub

    <Fact>
    Public Sub ListingKeepsFilesAndFoldersWithTheirNamesAndSizes()
        ' As GetFileList hands it over: lines separated by CR.
        Dim d As New FTPdirectory(String.Join(vbCr,
            "total 24",
            "drwxr-xr-x   2 owner    group        4096 Apr 15 10:02 20230415",
            "-rw-r--r--   1 owner    group     3141592 Apr 15  2022 0001 second try.GPX",
            "-rw-rw-rw-   1 ftp      ftp            0 Jan  1 00:00 empty.KML",
            "lrwxrwxrwx   1 owner    group          8 Apr 15 10:02 last -> 20230415",
            "",
            "226 Transfer complete."), "")
        ' The total line, the symbolic link, the blank line and the 226 reply are expected to
        ' yield no entries. A name with spaces and a date with a year instead of a time are
        ' expected to survive whole.
        Assert.Equal({"20230415", "0001 second try.GPX", "empty.KML"}, d.Select(Function(f) f.Filename))
        Assert.Equal({4096L, 3141592L, 0L}, d.Select(Function(f) f.Size))
        Assert.Empty(New FTPdirectory("", ""))
    End Sub

    <Fact>
    Public Sub WrongPasswordOrNoServerEndsInTheClientsError()
        ' The server answers the wrong password with 530. Afterwards the form shows the client's
        ' error, and the button is back to its starting text.
        Synchronize("wrong", "20240201/GPX/0001.GPX", "<gpx/>")
        Assert.StartsWith("FTP Error: 530 / Password", Ui(Function() Forms.ImportFTP.lblStatus.Text))
        Assert.Equal("Start synchronization", Ui(Function() Forms.ImportFTP.btnImport.Text))
        ' The port is free now: the text that the Retry/Cancel box of a reconnect shows.
        Dim c As New IxdaNia.FTP.FtpClient With {.Host = "127.0.0.1", .Port = CInt(Ui(Function() Forms.ImportFTP.txtPort.Text)), .Username = "mk", .Password = "secret"}
        ' Serve has killed the server by now, so nothing listens on the port. Record.Exception
        ' catches the failure on the UI thread, so it does not come back through Invoke.
        Dim ex As Exception = Ui(Function() Record.Exception(Sub() c.Open()))
        Assert.IsType(Of IxdaNia.FTP.FtpClientException)(ex)
        Assert.Contains("TCPClient cannot establish a connection to 127.0.0.1", ex.Message)
        ' AnswerDialogs adds the text of every message box and exception dialog to Messages, so an
        ' empty list means none of them opened.
        Assert.Empty(Messages)
    End Sub
End Class
