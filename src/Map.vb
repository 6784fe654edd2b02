' PLACEHOLDER: replaced by the real Map form (issue 4).
Public Class Map
    Inherits Form
    Structure Waypoints
        Dim lat As Double
    End Structure
    Public _Waypoints() As Waypoints
    Public zoom As Integer, maxPathSize As Integer, Brightness As Boolean, swapAltSpeedSettings As Boolean, InvertBrightness As Boolean
    Public pathColor As Color, backColorNoMap As Color
    Public lastavglat As Double = -1, lastavglon As Double = -1, FullMapDrawn As Boolean
    Public RecentMaps(9) As String
    Public pbCourse As New PictureBox, pbCopterPos As New PictureBox, tsbZoom As New ToolStripButton, OpenFileDialog2 As New OpenFileDialog, tscbTrailLength As New ToolStripComboBox
    Public QuadToolStripMenuItem, QuadXToolStripMenuItem, Y6ToolStripMenuItem, HexaToolStripMenuItem, OctoToolStripMenuItem, CustomToolStripMenuItem, FullToolStripMenuItem, NoneToolStripMenuItem, PaintToolStripMenuItem, TrailToolStripMenuItem, HybrideToolStripMenuItem, SatToolStripMenuItem, MapToolStripMenuItem, TerrainToolStripMenuItem, NoMapToolStripMenuItem, CustomMapToolStripMenuItem As New ToolStripMenuItem
    Public Sub UpdateMap() : End Sub
    Public Sub UpdatePos() : End Sub
    Public Sub LoadCustomIcon() : End Sub
    Public Sub AddRecent(p As String) : End Sub
    Public Sub QuadToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub QuadXToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub Y6ToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub HexaToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub OctoToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub CustomToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub FullToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub NoneToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub PaintToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub TrailToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub HybrideToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub SatToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub MapToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub TerrainToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub NoMapToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
    Public Sub CustomMapToolStripMenuItem_Click(s As Object, e As EventArgs) : End Sub
End Class
