''' <summary>
''' Lets the user nudge the start and end sync offsets kept on VirtualOSD and step that form's
''' player position in small increments. Each offset change updates its label, which in turn
''' refreshes the shown difference. It also marks VirtualOSD's save button as having unsaved
''' changes.
''' </summary>
Public Class OSDSync

    Private Sub btnSynStartUp100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynStartUp100.Click
        ' Each click shifts the offset by a fixed 0.1.
        VirtualOSD.startSync += 0.1
        lblSyncStart.Text = "StartSync: " & VirtualOSD.startSync
        ' The trailing asterisk flags that the sync values differ from the last save.
        VirtualOSD.tsbSaveSync.Text = "Save sync*"
    End Sub

    Private Sub btnSynStartDown100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynStartDown100.Click
        VirtualOSD.startSync -= 0.1
        lblSyncStart.Text = "StartSync: " & VirtualOSD.startSync
        VirtualOSD.tsbSaveSync.Text = "Save sync*"
    End Sub

    Private Sub btnSynEndUp100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynEndUp100.Click
        VirtualOSD.endSync += 0.1
        lblSyncEnd.Text = "EndSync: " & VirtualOSD.endSync
        VirtualOSD.tsbSaveSync.Text = "Save sync*"
    End Sub

    Private Sub btnSynEndDown100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynEndDown100.Click
        VirtualOSD.endSync -= 0.1
        lblSyncEnd.Text = "EndSync: " & VirtualOSD.endSync
        VirtualOSD.tsbSaveSync.Text = "Save sync*"
    End Sub

    Private Sub lblSyncEnd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSyncEnd.TextChanged, lblSyncStart.TextChanged
        ' Bound to both labels, so the difference refreshes after either offset changes;
        ' subtraction binds tighter than &, so start 0.2 and end 0.5 show 0.3.
        lblSyncDiff.Text = "Sync difference: " & VirtualOSD.endSync - VirtualOSD.startSync
    End Sub

    Private Sub ButtonSeekMinus_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnSeekMinus.Click
        ' No seek happens while the play button reads Pause or when nothing is loaded.
        If VirtualOSD.tsbPlay.Text = "Pause" Or VirtualOSD.AxWMP.currentMedia Is Nothing Then Exit Sub
        ' The 0.05 step is skipped, not clamped, if it would reach zero or less; e.g. position
        ' 0.03 stays put.
        If (VirtualOSD.AxWMP.Ctlcontrols.currentPosition - 0.05) > 0 Then VirtualOSD.AxWMP.Ctlcontrols.currentPosition -= 0.05
        VirtualOSD.SyncBarText()
    End Sub

    Private Sub ButtonSeekPlus_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnSeekPlus.Click
        If VirtualOSD.tsbPlay.Text = "Pause" Or VirtualOSD.AxWMP.currentMedia Is Nothing Then Exit Sub
        ' Likewise skipped when the step would reach or pass the media duration.
        If (VirtualOSD.AxWMP.Ctlcontrols.currentPosition + 0.05) < VirtualOSD.AxWMP.currentMedia.duration Then VirtualOSD.AxWMP.Ctlcontrols.currentPosition += 0.05
        VirtualOSD.SyncBarText()
    End Sub

End Class
