' A passive-mode FTP client that logs in over a control connection, changes directory, lists a
' directory and downloads files with optional resume, reporting progress and log lines through
' ImportFTP. Open must run first: it sets the open flag that SetCurrentDirectory, ReceiveFile and
' the data-channel setup check. Each transfer goes through ReadyDataSocketAndSendCommand, which
' sends PASV, parses the 227 reply, connects a second TcpClient and sends the transfer command.
' The caller then reads that data stream to its end and waits for 226 on the control channel.
' Module fields such as transferdone, abort and FTPSuccess are shared between the client, its
' exception type and outside callers.
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Module FTP
  ''' <summary>
  ''' Cleared at the start of ReceiveFile and set to Not abort only once a 226 completion reply has
  ''' been seen for that download.
  ''' </summary>
  Public FTPSuccess As Boolean
  ''' <summary>
  ''' Set by ReadyDataSocketAndSendCommand when the reply to the transfer command already contained
  ''' 226, so ReceiveFile and GetFileList do not wait for a second 226.
  ''' </summary>
  Private transferdone As Boolean
  ''' <summary>
  ''' Read on each pass of the download loop; since the loop calls Application.DoEvents, UI handlers
  ''' can set it to stop a transfer midway.
  ''' </summary>
  Public abort As Boolean
  Public currentfile As String
  ''' <summary>
  ''' Written by every FtpClientException constructor, so the exception properties return the values
  ''' of the most recently constructed exception.
  ''' </summary>
  Public m_iErrorCode As Integer = 0
  Public m_ErrorMessage As String = ""
Public Class FtpClient
    ''' <summary>
    ''' Used for socket buffer sizes, the local FileStream buffer and the listing read size.
    ''' </summary>
    Const BUFFSIZE As Int32 = 4096
    Private strErrorCode As String = ""
    Private strErrorMessage As String = ""
    Private bConnectionOpen As Boolean = False
    Private m_LogFileDirectory As String = "C:\"
    Private m_sUsername As String = ""
    Private m_sPassword As String = ""
    Private m_sHost As String = ""
    Private m_iPort As Integer = 21
    Private m_tcpClient As TcpClient
    Private m_commandStream As NetworkStream
    ''' <summary>
    ''' File number from FreeFile, released with FileClose in CloseConnection.
    ''' </summary>
    Dim intFTPLog As Integer = FreeFile()
    ''' <summary>
    ''' Bytes received in the current download; reset by ReceiveFile, so on resume it counts only
    ''' this session's bytes.
    ''' </summary>
    Private bytescompl As Long
    ''' <summary>
    ''' Filled by ReadReply from the size text in a 150 reply.
    ''' </summary>
    Private bytestotal As Long
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Logs the command, then writes it as ASCII with CRLF; the byte count Length + 2 matches
    ''' because ASCII encodes one byte per character. Write errors are rethrown only while the
    ''' connection is marked open, so during Open or after CloseConnection clears the flag they are
    ''' swallowed.
    ''' </summary>
    Private Sub SendFTPCommand(ByVal command As String)
        ' PASS is logged without its argument so the password never reaches the log; the Length
        ' check keeps Substring from failing on short commands.
        If command.Length > 4 AndAlso command.Substring(0, 4) = "PASS" Then
            WriteToFTPLog("PASS", True)
        Else
            WriteToFTPLog(command)
        End If

        Try
            m_commandStream.Write(System.Text.Encoding.ASCII.GetBytes(command & vbCrLf), 0, command.Length + 2)
        Catch ex As Exception
            If bConnectionOpen Then
                Throw New FtpClientException(0, "SendFTPCommand" & vbCrLf & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets all three login values at once; Open reads them when connecting.
    ''' </summary>
    Friend Sub SetLogin(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String)
        m_sHost = sHost
        m_sUsername = sUser
        m_sPassword = sPassword
    End Sub
    Friend Property Username() As String
        Get
            Return m_sUsername
        End Get
        Set(ByVal Value As String)
            m_sUsername = Value
        End Set
    End Property
    Friend Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property
    Friend Property Host() As String
        Get
            Return m_sHost
        End Get
        Set(ByVal Value As String)
            m_sHost = Value
        End Set
    End Property
    Friend Property Port() As Integer
        Get
            Return m_iPort
        End Get
        Set(ByVal Value As Integer)
            m_iPort = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter appends a trailing backslash when missing, so "D:\logs" is stored as "D:\logs\".
    ''' </summary>
    Friend Property LogFileDirectory() As String
        Get
            Return m_LogFileDirectory
        End Get
        Set(ByVal Value As String)
            m_LogFileDirectory = Value
            If Not m_LogFileDirectory.EndsWith("\") Then
                m_LogFileDirectory &= "\"
            End If
        End Set
    End Property


    ''' <summary>
    ''' Login follows a fixed sequence, with each step's reply checked for its expected code:
    ''' greeting 220, USER then 331, PASS then 230. A mismatch throws with the server's code.
    ''' bConnectionOpen becomes True only after 230, so any failure leaves it False.
    ''' </summary>
    Friend Sub Open()

        'Opens an FTP connection to the host
        Dim sOut As String = ""
        If bConnectionOpen Then
            Throw New FtpClientException(0, "Open" & vbCrLf & "FTP Connection already open")
        End If
        Try
            m_tcpClient = New TcpClient
            'Open TCP Connection
            WriteToFTPLog("FTP " & m_sHost)

            ' These 5-second limits apply to blocking sends and receives on the control socket.
            m_tcpClient.SendTimeout = 5000
            m_tcpClient.ReceiveTimeout = 5000
            m_tcpClient.Connect(m_sHost, m_iPort)
            m_tcpClient.ReceiveBufferSize = BUFFSIZE
            m_tcpClient.SendBufferSize = BUFFSIZE
            m_tcpClient.NoDelay = True
        Catch ex As SocketException
            Throw New FtpClientException(ex.ErrorCode, "Open" & vbCrLf & "TCPClient cannot establish a connection to " & m_sHost & " on Port " & m_iPort.ToString & vbCrLf & ex.Message)
        End Try
        ' Reached only after Connect succeeded, since the Catch above always throws.
        m_commandStream = m_tcpClient.GetStream()

        ' With bMultiLine True and no expected code, ReadReply returns the first chunk that
        ' arrives, or "No response received" after more than 5 seconds of silence.
        sOut = ReadReply(True)
        If Not ReplyContains("220", sOut, strErrorCode, strErrorMessage) Then
            Throw New FtpClientException(CInt(strErrorCode), "Open" & vbCrLf & strErrorMessage)
        End If
        SendFTPCommand("USER " & m_sUsername)
        ' Waits specifically for 331; a reply with any other numeric code ends the wait and is
        ' then rejected below.
        sOut = ReadReply(False, "331") 'a password is required

        If Not ReplyContains("331", sOut, strErrorCode, strErrorMessage) Then
            Throw New FtpClientException(CInt(strErrorCode), "User" & vbCrLf & strErrorMessage)
        End If

        SendFTPCommand("PASS " & m_sPassword)
        sOut = ReadReply(True)

        If Not ReplyContains("230", sOut, strErrorCode, strErrorMessage) Then
            Throw New FtpClientException(CInt(strErrorCode), "Password" & vbCrLf & strErrorMessage)
        End If

        bConnectionOpen = True
    End Sub
    ''' <summary>
    ''' Six attempts at reading a 250 reply; Exit For leaves cnt at most 5, while running out of
    ''' attempts leaves it at 6, which triggers the throw. Each read can wait over 5 seconds when
    ''' nothing arrives.
    ''' </summary>
    Friend Sub SetCurrentDirectory(ByVal sDirectory As String)
        'Sends an FTP command to set the current directory to the ""
        'specified in sDirectory."  
        If Not bConnectionOpen Then
            Throw New FtpClientException(0, "SetCurrentDirectory" & vbCrLf & "Connection not open")
        End If
        SendFTPCommand("CWD " & sDirectory)
        Dim cnt As Integer
        For cnt = 0 To 5
            'When changing dirs, seomtimes we wont see the 250 code,
            'so check for 250 code 6 times and notify the user if its not found
            Dim sOut As String = ReadReply(False, 250)
            If ReplyContains("250", sOut, strErrorCode, strErrorMessage) Then
                Exit For
            End If
        Next

        If cnt > 5 Then
            Throw New FtpClientException(CInt(strErrorCode), strErrorMessage)
        End If
    End Sub
    ''' <summary>
    ''' Downloads one file over a fresh passive data connection. With resum True, the existing local
    ''' length is sent as a REST offset and new bytes are appended. Otherwise the local file is
    ''' replaced.
    ''' </summary>
    Friend Sub ReceiveFile(ByVal sLocalFilename As String, ByVal sRemoteFilename As String, ByVal XferMode As TransferMode, Optional ByVal resum As Boolean = False)
        bytescompl = 0
        Dim localStream As FileStream
        Dim mTCPData As New TcpClient
        Dim mDataStream As NetworkStream = Nothing

        Dim sOut As String = ""
        currentfile = sLocalFilename
        FTPSuccess = False
        ' Without resume, any old copy is deleted. A failure to delete is ignored, as the file is
        ' then emptied when it is opened below.
        If Not resum Then
            Try
                If File.Exists(sLocalFilename) Then
                    Kill(sLocalFilename)
                End If
            Catch ex As Exception

            End Try

        End If




        ' Guarantees the file exists so FileMode.Open on resume cannot fail; a resume with no
        ' local file starts from an empty file, length 0, and sends no REST.
        If Not File.Exists(sLocalFilename) Then
            File.Create(sLocalFilename).Close()
            Application.DoEvents()
        End If
        If Not bConnectionOpen Then
            Throw New FtpClientException(0, "ReceiveFile" & vbCrLf & "Connection not open")
        End If

        Try
            ' FileMode.Create truncates any leftover content when not resuming; FileMode.Open
            ' keeps it for appending.
            localStream = New FileStream(sLocalFilename, If(resum, System.IO.FileMode.Open, System.IO.FileMode.Create), System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read, BUFFSIZE, False)
        Catch exla As System.IO.FileNotFoundException
            Throw New FtpClientException(0, "Open Local File - File Not Found" & vbCrLf & sLocalFilename & vbCrLf & exla.Message)
        Catch exld As System.IO.DirectoryNotFoundException
            Throw New FtpClientException(0, "Open Local File - Directory Not Found" & vbCrLf & sLocalFilename & vbCrLf & exld.Message)
        Catch excs As System.Security.SecurityException
            Throw New FtpClientException(0, "Open Local File" & vbCrLf & sLocalFilename & vbCrLf & excs.Message)
        Catch exUA As UnauthorizedAccessException
            Throw New FtpClientException(0, "Open Local File" & vbCrLf & sLocalFilename & vbCrLf & exUA.Message)
        Catch ex As Exception
            Throw New FtpClientException(0, "Open Local File" & vbCrLf & sLocalFilename & vbCrLf & ex.Message)
        End Try

        ' The TYPE reply is read to keep the control channel in step; its code is not tested.
        Select Case XferMode
            Case TransferMode.Ascii
                SendFTPCommand("TYPE A")
                sOut = ReadReply()
            Case TransferMode.Binary
                SendFTPCommand("TYPE I")
                sOut = ReadReply(False, "200")
        End Select

        Application.DoEvents()

        Dim restartpoint As Long = 0


        ' Example: a 1,000-byte local file sends "REST 1000"; on 350 the stream seeks to byte 1000
        ' and the download appends there. Without 350 the stream stays at 0 and the full server
        ' file is written from the start.
        If resum Then
            restartpoint = localStream.Length
            If restartpoint > 0 Then
                SendFTPCommand("REST " & restartpoint)
                sOut = ReadReply()
                If Not ReplyContains("350", sOut, strErrorCode, strErrorMessage) Then
                    restartpoint = 0
                End If
            End If
            If restartpoint > 0 Then
                localStream.Seek(restartpoint, SeekOrigin.Begin)
            End If
        End If
        ' After this call the data stream is open and transferdone tells whether 226 already
        ' arrived with the RETR reply.
        ReadyDataSocketAndSendCommand("RETR " & sRemoteFilename, "ReceiveFile", mTCPData, mDataStream)


        ImportFTP.msg("Downloading: /" & sRemoteFilename.Replace("/LOG/", "") & " (" & bytescompl & " / " & ImportFTP.currentFileSize & " bytes) @-.--kB/s", False)
        Application.DoEvents()
        ' Skips reading only when the RETR reply already carried 226 and the local file holds
        ' the whole file.
        If transferdone And localStream.Length >= ImportFTP.currentFileSize Then
        Else
            ImportFTP.pBar.Maximum = ImportFTP.currentFileSize
            ImportFTP.pBar.Value = 0
            ImportFTP.pBar.Style = ProgressBarStyle.Continuous
            Application.DoEvents()
            ' A data read that stalls for 10 seconds raises an exception.
            mDataStream.ReadTimeout = 10000
            Dim updateTick As Long
            Dim previousUpdateTick As Long
            ' A VB array bound of 1024 gives 1025 bytes.
            Dim buffer() As Byte = New [Byte](1024) {}

            Dim bytesxfer As Integer = 0

            bytesxfer = mDataStream.Read(buffer, 0, buffer.Length)
            bytescompl += bytesxfer
            Application.DoEvents()

            Try
                ' Each pass writes the bytes from the previous read before reading the next block,
                ' so the loop ends when Read returns 0 at end of stream or when abort is set.
                Do While bytesxfer > 0 And Not abort

                    localStream.Write(buffer, 0, bytesxfer)
                    Application.DoEvents()

                    bytesxfer = mDataStream.Read(buffer, 0, buffer.Length)
                    Application.DoEvents()
                    bytescompl += bytesxfer
                    ' Updates the UI at most about every 100 ms, plus once at completion. updateTick
                    ' starts at 0, so the first pass always updates.
                    If Environment.TickCount - updateTick > 99 Or bytescompl = ImportFTP.currentFileSize Then
                        updateTick = Environment.TickCount
                        ' previousUpdateTick starts at 0. The first rate uses
                        ' the whole TickCount, so it reads near zero.
                        Dim deltaT As Long = updateTick - previousUpdateTick
                        previousUpdateTick = updateTick
                        Dim bpsSincePreviousStat As Double
                        ' Declared without an initializer inside the loop, bytesPrevious keeps its
                        ' value from the previous pass, because VB block locals live for the whole
                        ' procedure.
                        Dim bytesPrevious As Long
                        ' Bytes per millisecond, which equals decimal kB/s: 51,200 bytes over 100
                        ' ms gives 512.00.
                        bpsSincePreviousStat = CType(bytescompl - bytesPrevious, Double) / deltaT
                        bytesPrevious = bytescompl
                        ImportFTP.msg("Downloading: /" & sRemoteFilename.Replace("/LOG/", "") & " (" & Math.Round(bytescompl / 1024, 2) & " / " & Math.Round(ImportFTP.currentFileSize / 1024, 2) & " KB) @" & (Math.Round(bpsSincePreviousStat, 2)).ToString("#.00") & "kB/s", False)
                        ImportFTP.pBar.Value = bytescompl
                    End If
                    Application.DoEvents()
                    ' Reset after every block received.
                    ImportFTP.FTPRetry = 0

                Loop

            Catch ex As Exception
                ' Closes all three streams before rethrowing so neither the file nor the data
                ' socket is left open.
                localStream.Close()
                mDataStream.Close()
                mTCPData.Close()
                Throw New FtpClientException(0, "Transfer" & vbCrLf & sLocalFilename & vbCrLf & ex.Message)
            End Try
            Application.DoEvents()
        End If
        localStream.Close()
        localStream = Nothing


        mDataStream.Close()
        mDataStream = Nothing
        mTCPData.Close()

        mTCPData = Nothing
        ' The 226 was already consumed with the RETR reply, so no further read is made.
        If transferdone Then
            FTPSuccess = Not abort
            Exit Sub
        End If
        ' The server sends 226 after the data connection closes. FTPSuccess stays False without
        ' it, and when the download was aborted.
        sOut = ReadReply(False, "226")
        If ReplyContains("226", sOut, strErrorCode, strErrorMessage) Then
            FTPSuccess = Not abort
        End If

    End Sub

    ''' <summary>
    ''' Clears the open flag before QUIT so a write failure on a dead connection is swallowed by
    ''' SendFTPCommand. The 221 reply is awaited but does not change the outcome.
    ''' </summary>
    Friend Sub CloseConnection()

        Dim sOut As String = ""
        If bConnectionOpen Then
            bConnectionOpen = False
            SendFTPCommand("QUIT")

            sOut = ReadReply(False, "221")

            If Not ReplyContains("221", sOut, strErrorCode, strErrorMessage) Then
                FileClose(intFTPLog)
            End If
        End If
        ' The control connection is closed as well, also one that a failed Open left open.
        If m_tcpClient IsNot Nothing Then m_tcpClient.Close()
        FileClose(intFTPLog)
    End Sub
    ''' <summary>
    ''' Reads the whole LIST output into one string before closing the data connection. No
    ''' ReadTimeout is set, so each Read waits until data arrives or the server closes the stream.
    ''' </summary>
    Friend Function GetFileList(ByVal mask As String) As FTPdirectory
        Dim mTCPData As New TcpClient
        Dim mDataStream As NetworkStream = Nothing

        Dim encode As Encoding = Encoding.ASCII
        ReadyDataSocketAndSendCommand("LIST " & mask, "GetFileListDetails", mTCPData, mDataStream)
        Dim buffer() As Byte = New [Byte](BUFFSIZE) {}

        Dim bytesxfer As Integer = 0
        Dim thisdirlisting As String = ""

        bytesxfer = mDataStream.Read(buffer, 0, BUFFSIZE)
        Do While bytesxfer > 0
            ' Encoding.ASCII turns bytes above 127 into "?".
            thisdirlisting &= encode.GetString(buffer, 0, bytesxfer)
            bytesxfer = mDataStream.Read(buffer, 0, BUFFSIZE)
            Application.DoEvents()
        Loop
        mDataStream.Close()
        mDataStream = Nothing
        mTCPData.Close()
        mTCPData = Nothing

        ' Gives the server time to send 226 before the control channel is read. A 226 that came
        ' with the 125 or 150 was read already.
        System.Threading.Thread.Sleep(100)
        If Not transferdone Then ReadReply(False, "226")
        ' Example: "a.txt" CRLF "b.txt" CRLF becomes "a.txt" CR "b.txt" after these two steps.
        thisdirlisting = thisdirlisting.Replace(vbCrLf, vbCr)
        thisdirlisting = thisdirlisting.TrimEnd(vbCr)
        Return New FTPdirectory(thisdirlisting, "")
    End Function

    ''' <summary>
    ''' Polls the control stream without blocking, reading only when DataAvailable. With an expected
    ''' code it returns as soon as a line starts with that code. With no expected code it returns
    ''' the first chunk. Otherwise the accumulated text is returned once a numeric reply arrives or
    ''' after more than 5 seconds. Text that arrives is also logged.
    ''' </summary>
    Private Function ReadReply(Optional ByVal bMultiLine As Boolean = False, Optional ByVal expecting As String = "") As String
        Dim ret As String = ""
        Dim chunk As String = ""
        Dim startTime As System.DateTime = Now

        Dim timeout As Boolean
        Dim gotReplyCode As Boolean = False
        Do
            Application.DoEvents()
            If m_commandStream.CanRead Then
                Dim buffer() As Byte = New [Byte](1024) {}
                Dim bytesxfer As Integer = 0
                Do
                    Application.DoEvents()
                    Try
                        bytesxfer = 0
                        If m_commandStream.DataAvailable Then
                            bytesxfer = m_commandStream.Read(buffer, 0, buffer.Length)
                        End If
                    Catch ex As Exception
                        Throw New FtpClientException(0, "ReadReply" & vbCrLf & ex.Message)
                    End Try
                    If bytesxfer > 0 Then
                        chunk = System.Text.Encoding.ASCII.GetString(buffer, 0, bytesxfer)

                        If chunk.Contains(vbCrLf) And Not bMultiLine Then
                            Dim lns() As String
                            ' Splitting on CR alone leaves each line after the first starting with
                            ' LF. The whole chunk is returned, so a reply that came with the matched
                            ' line (the 226 after a 125 or 150) is not lost.
                            lns = chunk.Split(New Char() {ControlChars.Cr})
                            For Each l As String In lns
                                If l.StartsWith(expecting) Then
                                    WriteToFTPLog(chunk, False)
                                    Return chunk
                                End If
                            Next
                        End If
                        If chunk.StartsWith("230") Then
                            ImportFTP.msg(" successfully!", True)
                        End If
                        If chunk.StartsWith("220") Then
                            ImportFTP.msg("Connection succeeded! Logging in...", False)
                        End If
                        If chunk.StartsWith("150") Then
                            If chunk.EndsWith("bytes).") Then
                                ' InStr is 1-based, so Substring starts just after "(". Example:
                                ' "150 Opening (5120 bytes)." yields "5120", and Val gives 5120.
                                bytestotal = Val(Replace(chunk.Substring(InStr(chunk, "(")), " bytes).", ""))
                            Else
                                bytestotal = Val(Replace(chunk.Substring(InStr(chunk, "(")), " bytes)." & vbCrLf & "226 Transfer ok", ""))
                            End If
                        End If


                        WriteToFTPLog(chunk, False)
                        ret &= chunk
                        ' Any string starts with "", so a call with no expected code returns on
                        ' the first chunk received.
                        If ret.StartsWith(expecting) Then Return ret
                    End If
                    ' The short pause gives the rest of a reply time to arrive before
                    ' DataAvailable is checked again.
                    If expecting <> "" Then
                        System.Threading.Thread.Sleep(50)
                    End If
                Loop While m_commandStream.DataAvailable
            End If
            timeout = (DateDiff(DateInterval.Second, startTime, Now) > 5)
            ' Only in single-line mode does a chunk beginning with three digits end the wait, even
            ' if it is not the expected code.
            gotReplyCode = (Not bMultiLine And chunk.Length > 2 AndAlso IsNumeric(chunk.Substring(0, 3)))
        Loop Until (timeout Or gotReplyCode)

        If ret.Length = 0 Then ret = "No response received"
        Return ret

    End Function
    ''' <summary>
    ''' Tests whether the code appears anywhere in the reply, including later lines. The code and
    ''' message are always taken from the first three characters. Example: "331 Password required"
    ''' gives True, code "331", message "Password required". Non-numeric text such as "No response
    ''' received" leaves code "0", so CInt on it never fails.
    ''' </summary>
    Private Function ReplyContains(ByVal strCode As String, ByVal sOut As String, ByRef strErrorCode As String, ByRef strErrorMessage As String) As Boolean

        Dim bReplyOK As Boolean = (sOut.IndexOf(strCode) > -1)

        strErrorMessage = ""
        strErrorCode = "0"
        If sOut.Length > 3 Then
            If IsNumeric(sOut.Substring(0, 3)) Then
                strErrorCode = sOut.Substring(0, 3)
                strErrorMessage = sOut.Substring(3).Trim
            End If
        End If

        Return bReplyOK
    End Function

    Private Sub ParsePASVResult(ByVal sOut As String, ByRef strIPAddress As String, ByRef intPortNumber As Integer)
        Dim sIPAddress_and_Port As String
        Dim ParenStart As Integer
        Dim ParenEnd As Integer
        Dim pieces() As String
        Try

            ParenStart = sOut.IndexOf("(")
            ParenEnd = sOut.IndexOf(")", ParenStart)
            sIPAddress_and_Port = sOut.Substring(ParenStart + 1, ParenEnd - ParenStart - 1)
            pieces = sIPAddress_and_Port.Split(","c)
            strIPAddress = pieces(0) & "." & pieces(1) & "." & pieces(2) & "." & pieces(3)
            intPortNumber = CInt(pieces(4)) * 256 + CInt(pieces(5))
        Catch ex As Exception
            Throw New FtpClientException(0, "Malformed PASV result." & vbCrLf & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Exceptions from ImportFTP.updatelog are ignored so logging cannot interrupt a command or
    ''' transfer; replies pass False and commands the default True.
    ''' </summary>
    Private Sub WriteToFTPLog(ByVal strMessage As String, Optional ByVal directionOut As Boolean = True)
        Try
            ImportFTP.updatelog(strMessage, directionOut)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The data connection is opened before the transfer command is sent. The command is accepted
    ''' on 150, on 125, or when no reply arrives at all. A 226 in that same reply sets transferdone
    ''' for the caller. The caller owns and must close mTCPData and mDataStream.
    ''' </summary>
    Public Sub ReadyDataSocketAndSendCommand(ByVal strCommand As String, ByVal strMethodName As String, ByRef mTCPData As TcpClient, ByRef mDataStream As NetworkStream)

        'Read reply will return the socket response.  We're expecting, for this example,
        'a port in the response.  ParsePASV result will take the 227 (227 Entering Passive Mode(xx,xx,xx,xx,xx,xx))
        'and return us the Port and IP Address to use.  We'll then use that port and IP
        'to create a data channel
        Dim sLine As String
        Dim strServerIPAddress As String = Nothing
        Dim intPortNumber As Integer

        If Not bConnectionOpen Then
            Throw New FtpClientException(0, strMethodName & vbCrLf & "Connection not open")
        End If

        SendFTPCommand("PASV")
        sLine = ReadReply(False, "227")
        If Not ReplyContains("227", sLine, strErrorCode, strErrorMessage) Then
            Throw New FtpClientException(CInt(strErrorCode), "PASV" & vbCrLf & strErrorMessage)
        End If
        ' The parsed address and port come from the 227 reply, not from m_sHost.
        ParsePASVResult(sLine, strServerIPAddress, intPortNumber)

        Application.DoEvents()

        Try
            mTCPData = New TcpClient(strServerIPAddress, intPortNumber)

        Catch ex As Exception
            Throw New FtpClientException(0, "Open Socket" & vbCrLf & strServerIPAddress & " " & intPortNumber.ToString & vbCrLf & ex.Message)

        End Try
        mTCPData.ReceiveBufferSize = BUFFSIZE
        mTCPData.SendBufferSize = BUFFSIZE

        Try

            mDataStream = mTCPData.GetStream()

        Catch ex As Exception
            Throw New FtpClientException(0, "GetStream" & vbCrLf & strServerIPAddress & " " & intPortNumber.ToString & vbCrLf & ex.Message)

        End Try

        SendFTPCommand(strCommand)
        Application.DoEvents()

        ' The first chunk is returned, so a 226 sent together with 150 shows up in sLine here.
        sLine = ReadReply()
        If Not ReplyContains("150", sLine, strErrorCode, strErrorMessage) AndAlso Not ReplyContains("125", sLine, strErrorCode, strErrorMessage) AndAlso sLine <> "No response received" Then
            Throw New FtpClientException(CInt(strErrorCode), strCommand & vbCrLf & strErrorMessage)
        End If

        ' Reset on every call so an earlier transfer's state never carries over.
        transferdone = False
        If ReplyContains("226", sLine, strErrorCode, strErrorMessage) Then

            transferdone = True
        End If

    End Sub
End Class
''' <summary>
''' Constructing the exception also records its code and message in the module fields and shows them
''' through ImportFTP.msg. Failures of that UI call are ignored so construction itself cannot throw.
''' </summary>
Friend Class FtpClientException : Inherits Exception

    Friend Sub New(ByVal code As Integer, ByVal message As String)
        MyBase.New(message)
        Try
            m_iErrorCode = code
            m_ErrorMessage = message
            ImportFTP.msg("FTP Error: " & code & " / " & message, False)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns the module field, which may come from a later exception than this one.
    ''' </summary>
    Friend ReadOnly Property ErrorCode() As Integer
        Get
            Return m_iErrorCode
        End Get
    End Property
    Friend ReadOnly Property ErrorMessage() As String
        Get
            Return m_ErrorMessage
        End Get
    End Property
End Class
''' <summary>
''' Ascii makes ReceiveFile send "TYPE A", Binary "TYPE I".
''' </summary>
Public Enum TransferMode As Integer
    Ascii = 0
    Binary = 1
End Enum
End Module
