''' <summary>
''' Moves data value entries between the lwAvail and lwSel list views, each keyed by its index into
''' Main.DataValueNames and carrying the matching Main.DataValueDesc as its tooltip. The add,
''' remove, all and none buttons reshape the two lists. OK and closing both set GridView.suspend,
''' clear GridView.gView's columns, call GridView.UpdateGrid and then hide the form, so both lists
''' keep their contents for the next opening.
''' </summary>
Public Class GridViewValues
    Private Sub OK_Button_Click() Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        GridView.suspend = True
        GridView.gView.Columns.Clear

        ' Columns are cleared first, so UpdateGrid starts from an empty column set.
        GridView.UpdateGrid()
        Me.Visible = False
    End Sub

    Sub InitValues()
        ' add all available values and do the tooltip text
        For c = 0 To Main.DataValueNames.Length - 1
            ' Key and image index are both c, so entry 3 gets Name "3" and image 3.
            lwSel.Items.Add(c.ToString, Main.DataValueNames(c), c).ToolTipText = Main.DataValueDesc(c)
        Next
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        For Each itm As ListViewItem In lwAvail.SelectedItems
            ' Name and tooltip are set again on the appended clone so the index key travels with
            ' the item.
            lwSel.Items.Add(itm.Clone)
            lwSel.Items(lwSel.Items.Count - 1).Name = itm.Name
            lwSel.Items(lwSel.Items.Count - 1).ToolTipText = itm.ToolTipText
            itm.Remove
        Next
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        For Each itm As ListViewItem In lwSel.SelectedItems
            lwAvail.Items.Add(itm.Clone)
            lwAvail.Items(lwAvail.Items.Count - 1).Name = itm.Name
            lwAvail.Items(lwAvail.Items.Count - 1).ToolTipText = itm.ToolTipText
            itm.Remove
        Next
    End Sub

    Private Sub GridViewValues_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled and routed through OK, so the form only hides, keeps both lists and
        ' still rebuilds the grid; application exit and Windows shutdown close it.
        If e.CloseReason = CloseReason.ApplicationExitCall Or e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        e.Cancel = True
        Call OK_Button_Click
    End Sub


    Private Sub btnAll_Click(sender As Object, e As EventArgs) Handles btnAll.Click
        lwAvail.Items.Clear
        lwSel.Items.Clear
        ' Rebuilds lwSel in index order, so any custom ordering of selected items is lost.
        For c = 0 To Main.DataValueNames.Length - 1
            lwSel.Items.Add(c.ToString, Main.DataValueNames(c), c).ToolTipText = Main.DataValueDesc(c)
        Next
    End Sub

    Private Sub btnNone_Click(sender As Object, e As EventArgs) Handles btnNone.Click
        lwSel.Items.Clear
        lwAvail.Items.Clear
        For c = 0 To Main.DataValueNames.Length - 1
            lwAvail.Items.Add(c.ToString, Main.DataValueNames(c), c).ToolTipText = Main.DataValueDesc(c)
        Next
    End Sub
End Class
