Public Class LoadOptions

    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        ' The form is only hidden, not closed: LoadGPX reads the three values from this default
        ' instance while it loads, and they are kept for the next Load with Options.
        Me.Hide()
        Main.LoadGPXFileWithOptions()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
