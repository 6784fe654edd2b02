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

    Private Sub nud_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles nudStartTrack.KeyPress, nudEndTrack.KeyPress, nudEveryTrack.KeyPress
        ' Track numbers are whole: a typed 2.5 would be shown as 3 but read by LoadGPX as 2, so
        ' only digits and editing keys are taken.
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub
End Class
