' PLACEHOLDER: replaced by the real dialog (issue 7).
Public Class AutoMoveLogs
    Inherits Form
    Public lblText As New Label
End Class
