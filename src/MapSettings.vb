''' <summary>
''' Lets the user edit Map's path and background display settings on a copy held in this form's
''' controls, and writes them back only through Apply or OK. When the form is shown, Map's current
''' values are loaded into the panels, colour dialogs, slider and checkboxes. The size, swap,
''' brightness and invert controls only relabel each other until Apply copies every value back into
''' Map and calls Map.UpdatePos. OK runs the same Apply step before closing, and Cancel closes
''' without writing anything.
''' </summary>
Public Class MapSettings

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Apply ignores its arguments, so passing Nothing as the event data is harmless.
        btnApply_Click(Me, Nothing)
        Me.Close()
    End Sub

    Private Sub MapSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Activate settings
        Panel1.BackColor = Map.pathColor
        Panel2.BackColor = Map.backColorNoMap
        ColorDialog2.Color = Map.backColorNoMap
        ColorDialog1.Color = Map.pathColor
        tbSize.Value = Map.maxPathSize
        cbSwapAltSpeed.Checked = Map.swapAltSpeedSettings
        cbBrightness.Checked = Map.Brightness
        cbSwapAltSpeed.Checked = Map.swapAltSpeedSettings
        cbInvertBrightness.Checked = Map.InvertBrightness
    End Sub

    Private Sub tbSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbSize.ValueChanged
        ' Builds the same text as the swap handler, because the label has to name whichever
        ' quantity currently drives the path size.
        If cbSwapAltSpeed.Checked Then
            lblPathSize.Text = "Use altitude=path size (0=off):  " & tbSize.Value
        Else
            lblPathSize.Text = "Use speed=path size (0=off):  " & tbSize.Value
        End If
    End Sub

    Private Sub btnOpenColorDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenColorDialog.Click
        ColorDialog1.ShowDialog(Me)
        ' The dialog gives an opaque colour; the alpha set with the slider is kept.
        Panel1.BackColor = Color.FromArgb(Panel1.BackColor.A, ColorDialog1.Color)
    End Sub

    Private Sub tbAlpha_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbAlpha.ValueChanged
        ' Keeps the RGB values and replaces only the alpha; for example, alpha 128 on red
        ' (255,0,0) gives ARGB(128,255,0,0). ColorDialog1 is updated as well, so the next time it
        ' opens it starts at this colour.
        Panel1.BackColor = Color.FromArgb(tbAlpha.Value, Panel1.BackColor.R, Panel1.BackColor.G, Panel1.BackColor.B)
        ColorDialog1.Color = Panel1.BackColor
        lblAlpha.Text = "Alpha: " & tbAlpha.Value
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub cbSwapAltSpeed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSwapAltSpeed.CheckedChanged
        ' Checking swap exchanges the roles: altitude then sets the path size and speed sets the
        ' brightness.
        If cbSwapAltSpeed.Checked Then
            lblPathSize.Text = "Use altitude=path size (0=off):  " & tbSize.Value
            cbBrightness.Text = "Use speed=path brightness"
        Else
            lblPathSize.Text = "Use speed=path size (0=off):  " & tbSize.Value
            cbBrightness.Text = "Use altitude=path brightness"
        End If
        ' The invert label names the quantity chosen by the swap setting, so it is rebuilt here
        ' too.
        cbInvertBrightness_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub cbInvertBrightness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbInvertBrightness.CheckedChanged
        If cbSwapAltSpeed.Checked Then
            If cbInvertBrightness.Checked Then
                cbInvertBrightness.Text = "Invert brightness direction (Max. speed = dark)"
            Else
                cbInvertBrightness.Text = "Invert brightness direction (Max. speed = bright)"
            End If
        Else
            If cbInvertBrightness.Checked Then
                cbInvertBrightness.Text = "Invert brightness direction (Max. height = dark)"
            Else
                cbInvertBrightness.Text = "Invert brightness direction (Max. height = bright)"
            End If
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Map.maxPathSize = tbSize.Value
        Map.pathColor = Panel1.BackColor
        Map.Brightness = cbBrightness.Checked
        Map.swapAltSpeedSettings = cbSwapAltSpeed.Checked
        Map.InvertBrightness = cbInvertBrightness.Checked
        ' The flag is cleared before UpdatePos runs as the last step.
        Map.FullMapDrawn = False
        Map.backColorNoMap = Panel2.BackColor
        ' The background colour is always stored, but it is shown on pbCourse right away only
        ' while no-map mode is checked.
        If Map.NoMapToolStripMenuItem.Checked Then
            Map.pbCourse.BackColor = Panel2.BackColor
        End If
        Map.UpdatePos()
    End Sub

    Private Sub btnOpenColorDialogBackgr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenColorDialogBackgr.Click
        ' The dialog result is not checked, so after Cancel the panel takes the dialog's previous
        ' colour.
        ColorDialog2.ShowDialog(Me)
        Panel2.BackColor = ColorDialog2.Color
    End Sub
End Class
