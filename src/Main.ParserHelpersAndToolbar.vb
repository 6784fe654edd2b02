Imports System.IO


Partial Public Class Main
    Inherits System.Windows.Forms.Form


#Region "Properties"

    ' <gpx creator="multicopter 2.0 SN:2.4371" version="1.1" xmlns:xsd="http://www.w3.org/2001/XMLSchema" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns="http://www.topografix.com/GPX/1/1"><metadata><time>2014-06-19T15:47:02Z</time></metadata>
    ' <trk><trkseg>
    ' <type>FlightCtrl INFO</type> <trkpt lat="..." lon="..."><time>2014-06-19T15:47:02Z</time></trkpt>

    'record of flight data
    'for each point listed in the GPX
    'starts with the high level metada like time and creator
    'then the trk object with individual trkpts representing one record each
    ' <extensions>
    '      <gps_speed unit="KmH">0</gps_speed>
    '</extensions>
    '</trkpt>
    '</trkseg></trk></gpx>

#End Region

#Region "Fields"

#End Region

#Region "Privates"

    ''' <summary>
    ''' Adds the FC mounting offset to the heading and wraps the result back into 0..359, e.g. 350 +
    ''' 20 = 370 becomes 10. Only one wrap is applied in each direction, so the result stays in
    ''' range only while the offset lies within -360..360.
    ''' </summary>
    Private Function CorrectFCOrientation(heading As Decimal)
        If MKGPX.metatata.extensions.FCOrientation = 0 Then
            Return heading 'ignore
        Else 'consider FC mounting orientation
            heading = heading + CInt(MKGPX.metatata.extensions.FCOrientation)
            If heading >= 360 Then heading = heading - 360
            If heading < 0 Then heading = heading + 360 'recalc
            Return heading
        End If
    End Function

    ''' <summary>
    ''' Returns the text between sstart and the next send, with all quotes removed. mpos2 is always
    ''' 0 here, so the search always starts at the beginning of gpxLine and finds the first match.
    ''' Returns novalue if either marker is missing or the text is empty.
    ''' </summary>
    Private Function gStrHeader(ByRef sstart As String, ByRef send As String, Optional novalue As String = "") As String
        Dim mpos As Integer
        Dim mpos2 As Integer

        mpos = gpxLine.IndexOf(sstart, mpos2) 'pos of start
        If mpos = -1 Then Return novalue
        Dim epos As Integer = gpxLine.IndexOf(send, mpos) 'pos of end
        If epos = -1 Then Return novalue
        mpos2 = epos

        Dim s As String = gpxLine.Substring(mpos + Len(sstart), mpos2 - mpos - Len(sstart)).Replace("""", "")
        'strip all " because in some versions the time attributes have ""
        If s = "" Then Return novalue
        Return s

    End Function

    ''' <summary>
    ''' isolates a value from the corresponding element as needed
    ''' </summary>
    Private Function gStr(ByRef sstart As String, ByRef send As String, Optional novalue As String = "") As String
        ' Returns the text between sstart and the next send, e.g. "0" of
        ' "<gps_speed>0</gps_speed>", and novalue if either is missing. gpxLine is left unchanged.
        If gpxLine = "" Then Return novalue
        Dim mpos As Integer = gpxLine.IndexOf(sstart)
        If mpos = -1 Then Return novalue
        Dim epos As Integer = gpxLine.IndexOf(send, mpos + Len(sstart))
        If epos = -1 Then Return novalue
        Return gpxLine.Substring(mpos + Len(sstart), epos - mpos - Len(sstart))
    End Function


#End Region

#Region "Publics"

    ''' <summary>
    ''' Turns decimal commas into dots so "12,5" parses as 12.5 under the invariant culture. Because
    ''' the argument is ByRef, the caller's string is also changed. An empty string gives 0.
    ''' </summary>
    Public Shared Function ToDouble(ByRef [In] As String) As Double
        If [In] = "" Then Return 0
        [In] = [In].Replace(",", ".")
        Return Double.Parse([In], System.Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "ToolBar"


    Private Sub tsbOpenGridView_Click(sender As System.Object, e As System.EventArgs) Handles tsbOpenGridView.Click
        If CurrentGPXFile <> "" Then GridView.UpdateGrid()
        GridView.Show()
        ' Setting TopMost on and then off brings the window to the front without leaving it always
        ' on top.
        GridView.TopMost = True
        GridView.TopMost = False
    End Sub


    Private Sub tsbOpenGraphView_Click(sender As System.Object, e As System.EventArgs) Handles tsbOpenGraphView.Click
        GraphViewsMst.Show(Control.MousePosition.X, Control.MousePosition.Y)
    End Sub

    Private Sub ToolStripMenuItemGWx_Click(sender As System.Object, e As System.EventArgs) Handles _
    ToolStripMenuItemGW1.Click, ToolStripMenuItemGW2.Click, ToolStripMenuItemGW3.Click, ToolStripMenuItemGW4.Click, _
    ToolStripMenuItemGW5.Click, ToolStripMenuItemGW6.Click, ToolStripMenuItemGW7.Click, ToolStripMenuItemGW8.Click, _
    ToolStripMenuItemGW9.Click, ToolStripMenuItemGW10.Click
        ' The menu item's Tag is the index into _graphView, so it must be 0..9.
        Dim i As Integer = sender.Tag
        If _graphView(i).Visible Then
            _graphView(i).Visible = False
        Else
            _graphView(i).Visible = True
            _graphView(i).TopMost = True
            _graphView(i).TopMost = False
            _graphView(i).UpdateGraph(True, True, False)
        End If
        UpdateOpenGraphsIndicator()
        Me.Focus()
    End Sub

    Private Sub ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles _
       ToolStripMenuItem1.Click, ToolStripMenuItem2.Click, ToolStripMenuItem3.Click, ToolStripMenuItem4.Click, _
       ToolStripMenuItem5.Click, ToolStripMenuItem6.Click, ToolStripMenuItem7.Click, ToolStripMenuItem8.Click, _
       ToolStripMenuItem9.Click, ToolStripMenuItem10.Click
        Dim i As Integer = sender.Tag
        _graphView(i).Visible = True
        _graphView(i).TopMost = True
        _graphView(i).TopMost = False
        _graphView(i).UpdateGraph(True, True, False)
        UpdateOpenGraphsIndicator()
    End Sub

    Private Sub tsbGoogleEarth_Click(sender As System.Object, e As System.EventArgs) Handles tsbGoogleEarth.Click
        ' Derives the KML path by replacing every case-sensitive "GPX" in the node's full name,
        ' e.g. "Log\GPX\0001.GPX" becomes "Log\KML\0001.KML". If that file is missing, nothing
        ' happens.
        Dim s As String = TVLog.SelectedNode.Name.Replace("GPX", "KML")
        If File.Exists(s) Then
            Try
                ' Opens the file with whatever application is associated with .kml.
                Process.Start(s)
            Catch ex As Exception
                MsgBox("An error occured:" & vbCrLf & ex.Message, MsgBoxStyle.Information, "MK GPXTool - Error")
            End Try
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutDialog.Text = Me.Text
        If Not AboutDialog.Visible Then AboutDialog.Show(Me)
    End Sub

    Private Sub ShowGridViewToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowGridViewToolStripMenuItem.Click

        ' Refreshes the grid whenever a file is loaded, even when the click hides it.
        If CurrentGPXFile <> "" Then GridView.UpdateGrid()
        If GridView.Visible Then
            GridView.Visible = False
        Else
            GridView.Visible = True
            GridView.TopMost = True
            GridView.TopMost = False
        End If

    End Sub

    Private Sub OpenOSDToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenOSDToolStripMenuItem.Click
        If VirtualOSD.Visible Then
            VirtualOSD.Visible = False
            OSD.Visible = False
        Else
            VirtualOSD.Visible = True
            VirtualOSD.TopMost = True
            VirtualOSD.TopMost = False
            OSD.Visible = True
            OSD.TopMost = True
            OSD.TopMost = False
            ' Draws the OSD at the player's current position so it matches the video.
            OSD.UpdateOSD(SyncTime(Me), False, 0)
        End If
    End Sub
    Private Sub tsbOSD_Click(sender As System.Object, e As System.EventArgs) Handles tsbOSD.Click
        VirtualOSD.Visible = True
        VirtualOSD.TopMost = True
        VirtualOSD.TopMost = False
        OSD.Visible = True
        OSD.TopMost = True
        OSD.TopMost = False
        OSD.UpdateOSD(SyncTime(Me), False, 0)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        GridView.Visible = False
        VirtualOSD.Visible = False
        OSD.Visible = False
        OSDSync.Visible = False
        Player.Visible = False
        Map.Visible = False
        SticksPotis.Visible = False
        GraphViewFlags.Visible = False

        ' Assumes exactly ten graph views, one for each menu item.
        For i As Integer = 0 To _graphView.Length - 1
            _graphView(i).Visible = False
        Next
        UpdateOpenGraphsIndicator()
    End Sub
#End Region

End Class
