''' <summary>
''' Lets the user pick which values a graph view plots, or which status flags the flags view shows,
''' by moving items between the lwAvail and lwSel lists. Index chooses the target: below
''' Main._graphView.Length it is a value graph view, and at that length it is the flags view. Items
''' move by buttons or double-clicks, while btnDefault and btnNone rebuild both lists from a preset
''' or an empty selection. OK, and any ordinary close, hides the form and refreshes the target view;
''' for a value view it also stores the name and renames the window and both menu entries.
''' </summary>
Public Class GraphValues
    Public Index As Integer
    Private Sub OK_Button_Click() Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Value graph views are indexed from 0, so the window title and the menus show Index + 1.
        If Index < Main._graphView.Length Then
            Main._graphView(Index).GVName = txtGraphName.Text
            Main._graphView(Index).Text = "GraphView " & Index + 1 & " (" & txtGraphName.Text & ")"
            Main._graphView(Index).UpdateGraph(True, True, False)
            ' Menu texts carry an access key: Index 0 to 8 give "&1" to "&9", and every higher
            ' Index gets "1&0", so that entry's key is 0 (Index 9 shows "1&0: name").
            If Index < 9 Then
                Main.GraphViewsMst.Items(Index).Text = "&" & Index + 1 & ": " & Main._graphView(Index).GVName
                Main.OpenNewGraphViewToolStripMenuItem.DropDownItems(Index).Text = "&" & Index + 1 & ": " & Main._graphView(Index).GVName
            Else
                Main.GraphViewsMst.Items(Index).Text = "1&0: " & Main._graphView(Index).GVName
                Main.OpenNewGraphViewToolStripMenuItem.DropDownItems(Index).Text = "1&0: " & Main._graphView(Index).GVName
            End If
        Else
            ' The flags view has no name box, so only a redraw is requested.
            GraphViewFlags.UpdateGraph(False, False, False)
        End If
        ' The form is hidden rather than closed, so both lists keep their items for the next time
        ' it is shown.
        Me.Visible = False
    End Sub
    Public Sub InitValues()
        If Index < Main._graphView.Length Then
            ' The list is not cleared first, so callers clear it with ClearItems beforehand to
            ' avoid duplicates. Value items are keyed by their index as a string and use image 0,
            ' while flag items are keyed by name and use image i.
            For i = 0 To Main.GraphValuesNames.Length - 1
                lwSel.Items.Add(i.ToString, Main.GraphValuesNames(i), 0)
            Next
        Else
            For i = 0 To Main.GraphFlagsNames.Length - 1
                lwSel.Items.Add(Main.GraphFlagsNames(i), Main.GraphFlagsNames(i), i)
            Next
        End If
    End Sub
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        For Each itm As ListViewItem In lwAvail.SelectedItems
            ' A value view takes at most 12 selected items: the check runs before each add, so a
            ' 12th item is accepted and a 13th stops the loop. Flags have no limit.
            If lwSel.Items.Count > 11 And Index < Main._graphView.Length Then Exit Sub
            lwSel.Items.Add(itm.Clone)
            ' The moved item's Name and Text are set from the source item, so it keeps the key and
            ' label it had in the other list.
            lwSel.Items(lwSel.Items.Count - 1).Name = itm.Name
            lwSel.Items(lwSel.Items.Count - 1).Text = itm.Text
            itm.Remove()
        Next
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        For Each itm As ListViewItem In lwSel.SelectedItems
            lwAvail.Items.Add(itm.Clone)
            lwAvail.Items(lwAvail.Items.Count - 1).Name = itm.Name
            lwAvail.Items(lwAvail.Items.Count - 1).Text = itm.Text
            itm.Remove()
        Next
    End Sub

    ''' <summary>
    ''' Closing is cancelled and routed through OK, so the form is only hidden and kept for reuse,
    ''' and the X button applies the settings just as OK does; application exit and Windows
    ''' shutdown close it.
    ''' </summary>
    Private Sub GraphValues_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Or e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        e.Cancel = True
        OK_Button_Click()
    End Sub

    Public Sub ClearItems()
        lwAvail.Items.Clear()
        lwSel.Items.Clear()
    End Sub

    Public Sub btnDefault_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        lwAvail.Items.Clear()
        lwSel.Items.Clear()
        ' Empty defaults make the preset loops run zero times for any Index without a case, so
        ' every name then lands in lwAvail.
        Dim valuePreset As Integer() = New Integer() {}
        Dim flagPreset As String() = New String() {}
        Select Case Index
            Case 0
                ' Value presets are indexes into Main.GraphValuesNames, which also serve as key
                ' and image index. For example, Index 1 selects names 3 and 4.
                valuePreset = New Integer() {4, 12, 62}
            Case 1
                valuePreset = New Integer() {3, 4}
            Case 2
                valuePreset = New Integer() {15, 16, 17, 18}
            Case 3
                valuePreset = New Integer() {9, 10}
            Case 4
                valuePreset = New Integer() {11}
            Case 5
                valuePreset = New Integer() {7}
            Case 6
                valuePreset = New Integer() {5, 4}
            Case 7
                valuePreset = New Integer() {59, 60, 61}
            Case 8
                valuePreset = New Integer() {24, 25, 26, 27}
            Case 9
                valuePreset = New Integer() {36, 37, 38, 39}
            Case 10
                flagPreset = New String() {"Start", "Motor Run", "Fly", "Free", "Manual Control", "Carefree", "Alt Hold", "Position Hold", "Coming Home", "Target Reached", "GPS OK", "Calibrate", "Vario trim up", "Vario trim down", "ErrorCode", "LowBat", "Failsafe", "Emerg. Landing", "Range Limit", "No Serial Link"}
        End Select
        Dim inPreset As Boolean = False
        ClearItems()
        If Index < Main._graphView.Length Then
            For i = 0 To valuePreset.Length - 1
                lwSel.Items.Add(valuePreset(i).ToString, Main.GraphValuesNames(valuePreset(i)), valuePreset(i))
            Next
            ' Every name not in the preset goes to lwAvail in ascending order. For example, with
            ' preset {7} every index except 7 is listed.
            For i = 0 To Main.GraphValuesNames.Length - 1
                For Each item In valuePreset
                    If item = i Then
                        inPreset = True
                        Exit For
                    End If
                Next
                If inPreset = False Then
                    lwAvail.Items.Add(i.ToString, Main.GraphValuesNames(i), i)
                End If
                inPreset = False
            Next
        Else
            For i = 0 To flagPreset.Length - 1
                ' Flag presets are matched by exact text against GraphFlagsNames, so a preset
                ' string that differs in spelling shows up in lwSel but not in the exclusion
                ' check.
                lwSel.Items.Add(flagPreset(i), flagPreset(i), 0).Text = flagPreset(i)
            Next
            For i = 0 To Main.GraphFlagsNames.Length - 1
                For Each item In flagPreset
                    If item = Main.GraphFlagsNames(i) Then
                        inPreset = True
                        Exit For
                    End If
                Next
                If inPreset = False Then
                    lwAvail.Items.Add(Main.GraphFlagsNames(i), Main.GraphFlagsNames(i), i)
                End If
                inPreset = False
            Next
        End If
    End Sub

    Public Sub btnNone_Click(sender As Object, e As EventArgs) Handles btnNone.Click
        lwSel.Items.Clear()
        lwAvail.Items.Clear()
        If Index < Main._graphView.Length Then
            For i = 0 To Main.GraphValuesNames.Length - 1
                lwAvail.Items.Add(i.ToString, Main.GraphValuesNames(i), i)
            Next
        Else
            For i = 0 To Main.GraphFlagsNames.Length - 1
                ' The key is set first to the index and then overwritten with the flag name, so it
                ' matches the name keys that InitValues and btnDefault use.
                lwAvail.Items.Add(i.ToString, Main.GraphFlagsNames(i), i)
                lwAvail.Items(lwAvail.Items.Count - 1).Name = Main.GraphFlagsNames(i)
            Next
        End If
    End Sub

    Private Sub GraphValues_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Only an Index equal to the view count means the flags view, and that view has no
        ' editable name.
        If Index = Main._graphView.Length Then
            txtGraphName.Enabled = False
            Text = "Settings for Status Flags GraphView..."
        Else
            Text = "Settings for GraphView " & Index + 1 & "..."
        End If
    End Sub

    Private Sub lwAvail_DoubleClick(sender As Object, e As EventArgs) Handles lwAvail.DoubleClick
        For Each itm As ListViewItem In lwAvail.SelectedItems
            ' This applies the same 12-item limit and move logic as btnAdd.
            If lwSel.Items.Count > 11 And Index < Main._graphView.Length Then Exit Sub
            lwSel.Items.Add(itm.Clone)
            lwSel.Items(lwSel.Items.Count - 1).Name = itm.Name
            lwSel.Items(lwSel.Items.Count - 1).Text = itm.Text
            itm.Remove()
        Next
    End Sub
    Private Sub lwSel_DoubleClick(sender As Object, e As EventArgs) Handles lwSel.DoubleClick
        For Each itm As ListViewItem In lwSel.SelectedItems
            ' This mirrors btnRemove: a double-clicked selection returns to lwAvail with its key
            ' and text intact.
            lwAvail.Items.Add(itm.Clone)
            lwAvail.Items(lwAvail.Items.Count - 1).Name = itm.Name
            lwAvail.Items(lwAvail.Items.Count - 1).Text = itm.Text
            itm.Remove()
        Next
    End Sub
End Class
