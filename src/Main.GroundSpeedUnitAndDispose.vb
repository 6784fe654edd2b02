' Switching the ground speed unit from the menu clears and refreshes the grid view, then redraws
' each graph whose selection list holds "GroundSpeed"; disposal frees the component container
' before the base form.
Option Explicit On
Option Infer Off
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Windows
Imports Ionic.Zip
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Math

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.

#Region " "

    Private Sub UseAlternateGroundSpeedUnitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseAlternateGroundSpeedUnitToolStripMenuItem.Click
        GridView.gView.Columns.Clear() ' reset gridview
        GridView.UpdateGrid()

        ' _graphValues is indexed with the same p as _graphView, so it needs at least as many
        ' entries.
        For p As Integer = 0 To _graphView.Length - 1
            For i As Integer = 0 To _graphValues(p).lwSel.Items.Count - 1
                If _graphValues(p).lwSel.Items(i).Text = "GroundSpeed" Then ' update groundspeed line in all grapic controls
                    ' Called once per matching item, so duplicate "GroundSpeed" entries redraw
                    ' that graph repeatedly.
                    _graphView(p).UpdateGraph(True, False, False)
                End If
            Next
        Next
    End Sub

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally, the base form is disposed even if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
