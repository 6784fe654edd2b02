' PLACEHOLDER: replaced by the real dialog (issue 7).
Public Class LoadOptions
    Inherits Form
End Class
