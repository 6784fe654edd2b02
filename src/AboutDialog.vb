''' <summary>
''' Closes with an OK or Cancel dialog result and passes clicked text links and the donation
''' picture's web address to Process.Start to open outside the app.
''' </summary>
Public Class AboutDialog

    ''' <summary>
    ''' Setting DialogResult lets a ShowDialog caller read OK once Close returns.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RichTextBox1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Try
            ' The link text goes to Process.Start as-is, and any launch error is caught and
            ' dropped, so the dialog stays open.
            System.Diagnostics.Process.Start(e.LinkText)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        Try
            Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_donations&business=donations@mail.example&lc=CH&item_name=MK GPXTool&currency_code=EUR&bn=PP-DonationsBF:btn_donateCC_LG.gif:NonHosted")
        Catch ex As Exception
        End Try
    End Sub
End Class
