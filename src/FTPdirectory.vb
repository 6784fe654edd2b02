''' <summary>
''' The entries of one FTP LIST reply, read from the "ls -l" style lines that FTP servers send:
''' "drwxr-xr-x   2 owner group     4096 Apr 15 10:02 20230415" for a folder,
''' "-rw-r--r--   1 owner group   123456 Apr 15  2022 0001.GPX" for a file. Lines that are not a
''' file or a folder ("total 12", blank lines, links, notes of the server) are skipped.
''' </summary>
Public Class FTPdirectory
    Inherits List(Of FTPfileInfo)

    ' Type and permissions, links, owner, group, size, month, day, time or year, then the name,
    ' which runs to the end of the line and may hold spaces.
    Private Shared ReadOnly Entry As New System.Text.RegularExpressions.Regex("^[-d]\S{9}\S?\s+\d+\s+\S+\s+\S+\s+(\d+)\s+\S+\s+\d+\s+\S+\s(.+)$")

    ''' <param name="listing">The reply's lines, separated by CR (as GetFileList gives them).</param>
    ''' <param name="path">The folder listed; "" for the current one. The entries keep bare names.</param>
    Sub New(ByVal listing As String, ByVal path As String)
        For Each line As String In listing.Split(New Char() {ControlChars.Cr, ControlChars.Lf})
            Dim m As System.Text.RegularExpressions.Match = Entry.Match(line)
            If m.Success Then
                Add(New FTPfileInfo With {.Filename = m.Groups(2).Value, .Size = CLng(m.Groups(1).Value)})
            End If
        Next
    End Sub
End Class

''' <summary>One entry of an FTPdirectory: its bare name and its size in bytes (0 or the server's
''' block size for a folder).</summary>
Public Class FTPfileInfo
    Public Filename As String
    Public Size As Long
End Class
