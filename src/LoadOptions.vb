' PLACEHOLDER: replaced by the real dialog (issue 7).
Public Class LoadOptions
    Inherits Form
    ' The values LoadGPX reads (issue 3), as the real dialog names them.
    Public WithEvents nudStartTrack As New NumericUpDown With {.Minimum = 1, .Maximum = 999999, .Value = 1}
    Public WithEvents nudEndTrack As New NumericUpDown With {.Minimum = 1, .Maximum = 999999, .Value = 999999}
    Public WithEvents nudEveryTrack As New NumericUpDown With {.Minimum = 1, .Maximum = 999999, .Value = 1}
End Class
