' PLACEHOLDER: replaced by the real parser (issue 3).
Partial Public Class Main
    Public Sub LoadGPX(file As String, options As Boolean, singleLoad As Boolean, n As Integer, total As Integer, append As Boolean)
        CurrentGPXFile = file
        BadGPXFile = True
    End Sub
End Class
