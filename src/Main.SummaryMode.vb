' Switches the log tree between single-flight and multi-flight summary modes from a menu check
' item. Turning the mode on shows checkboxes and the calculate button, then hides the root node's
' checkbox through a native tree message. Turning it off hides them again and keeps the tree's
' expanded nodes as they were.
Option Explicit On
Option Infer On

Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Windows.Forms


Partial Public Class Main
    Inherits System.Windows.Forms.Form



    Private Sub SummaryModeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SummaryModeToolStripMenuItem.Click
        If SummaryModeToolStripMenuItem.Checked Then
            ' With fewer than two top-level nodes the check is undone at once, so the mode stays
            ' off.
            If TVLog.Nodes.Count < 2 Then
                MsgBox("There are currently no logs to select!" & vbCrLf & "Please add a log 'root' directory", MsgBoxStyle.Information, "MK GPXTool - Information")
                SummaryModeToolStripMenuItem.Checked = False
            Else
                TVLog.CheckBoxes = True
                TabControl1.TabPages(0).Text = "Multi Flight Summary"
                btnCalcSumm.Visible = True


                ' A state image index of zero under TVIS_STATEIMAGEMASK removes the checkbox image
                ' from the root node only, so the root itself cannot be ticked.
                Dim rootItem As New TVITEM
                rootItem.hItem = TVLog.Nodes(0).Handle
                rootItem.mask = TVIF_STATE
                rootItem.stateMask = TVIS_STATEIMAGEMASK
                rootItem.state = 0

                ' pointer to the struct
                Dim _ptr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(rootItem))

                ' marshal it to the pointer
                Marshal.StructureToPtr(rootItem, _ptr, False)

                ' send the message..
                Call SendMessage(TVLog.Handle, TVM_SETITEM, IntPtr.Zero, _ptr)
                ' SendMessage returns only after the tree has handled the message, so the
                ' unmanaged copy can be freed straight away.
                Marshal.FreeHGlobal(_ptr)
                Call ClearAllViews(True)
            End If
        Else
            TVLog.SuspendLayout()
            ' The expanded state of the first three levels is stored in each node's Tag, replacing
            ' any earlier Tag. It is reapplied after CheckBoxes is switched off, and deeper levels
            ' are not saved.
            For n = 0 To TVLog.Nodes.Count - 1
                TVLog.Nodes(n).Tag = TVLog.Nodes(n).IsExpanded

                For r = 0 To TVLog.Nodes(n).Nodes.Count - 1
                    TVLog.Nodes(n).Nodes(r).Tag = TVLog.Nodes(n).Nodes(r).IsExpanded

                    For p = 0 To TVLog.Nodes(n).Nodes(r).Nodes.Count - 1
                        TVLog.Nodes(n).Nodes(r).Nodes(p).Tag = TVLog.Nodes(n).Nodes(r).Nodes(p).IsExpanded

                    Next

                Next
            Next

            TVLog.SelectedNode = TVLog.Nodes(0)
            TVLog.CheckBoxes = False


            TabControl1.TabPages(0).Text = "Flight Summary"
            TimerRedrawFlightSummary.Enabled = False
            btnCalcSumm.Visible = False

            ' Nodes saved as expanded are expanded again, and all others are left as they are.
            For n = 0 To TVLog.Nodes.Count - 1
                If TVLog.Nodes(n).Tag = True Then
                    TVLog.Nodes(n).Expand()
                End If

                For r = 0 To TVLog.Nodes(n).Nodes.Count - 1
                    If TVLog.Nodes(n).Nodes(r).Tag = True Then
                        TVLog.Nodes(n).Nodes(r).Expand()
                    End If

                    For p = 0 To TVLog.Nodes(n).Nodes(r).Nodes.Count - 1
                        If TVLog.Nodes(n).Nodes(r).Nodes(p).Tag = True Then
                            TVLog.Nodes(n).Nodes(r).Nodes(p).Expand()
                        End If
                    Next
                Next
            Next

            TVLog.ResumeLayout()

        End If

    End Sub

End Class
