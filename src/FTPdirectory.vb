' PLACEHOLDER: replaced by the real listing classes (issue 5).
Public Class FTPdirectory
    Inherits List(Of FTPfileInfo)
    Sub New(listing As String, path As String)
    End Sub
End Class
Public Class FTPfileInfo
    Public Filename As String
    Public Size As Long
End Class
