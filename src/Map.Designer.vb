<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Map
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsddbAircraft = New System.Windows.Forms.ToolStripDropDownButton()
        Me.QuadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Y6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HexaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OctoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsddbPath = New System.Windows.Forms.ToolStripDropDownButton()
        Me.FullToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PaintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscbTrailLength = New System.Windows.Forms.ToolStripComboBox()
        Me.tsddbMapType = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HybrideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TerrainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentMapsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.tsbSettings = New System.Windows.Forms.ToolStripButton()
        Me.pbCourse = New System.Windows.Forms.PictureBox()
        Me.pbCopterPos = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.TimerWinSizeChanged = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        CType(Me.pbCourse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbCourse.SuspendLayout()
        CType(Me.pbCopterPos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddbAircraft, Me.tsddbPath, Me.tscbTrailLength, Me.tsddbMapType, Me.tsbZoomOut, Me.tsbZoom, Me.tsbZoomIn, Me.tsbSettings})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(520, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsddbAircraft
        '
        Me.tsddbAircraft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsddbAircraft.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuadToolStripMenuItem, Me.QuadXToolStripMenuItem, Me.Y6ToolStripMenuItem, Me.HexaToolStripMenuItem, Me.OctoToolStripMenuItem, Me.CustomToolStripMenuItem})
        Me.tsddbAircraft.Name = "tsddbAircraft"
        Me.tsddbAircraft.Size = New System.Drawing.Size(58, 22)
        Me.tsddbAircraft.Text = "Aircraft"
        Me.tsddbAircraft.ToolTipText = "Copter icon at the current point"
        '
        'QuadToolStripMenuItem
        '
        Me.QuadToolStripMenuItem.Checked = True
        Me.QuadToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.QuadToolStripMenuItem.Name = "QuadToolStripMenuItem"
        Me.QuadToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.QuadToolStripMenuItem.Text = "Quad +"
        '
        'QuadXToolStripMenuItem
        '
        Me.QuadXToolStripMenuItem.Name = "QuadXToolStripMenuItem"
        Me.QuadXToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.QuadXToolStripMenuItem.Text = "Quad X"
        '
        'Y6ToolStripMenuItem
        '
        Me.Y6ToolStripMenuItem.Name = "Y6ToolStripMenuItem"
        Me.Y6ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.Y6ToolStripMenuItem.Text = "Y6"
        '
        'HexaToolStripMenuItem
        '
        Me.HexaToolStripMenuItem.Name = "HexaToolStripMenuItem"
        Me.HexaToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.HexaToolStripMenuItem.Text = "Hexa"
        '
        'OctoToolStripMenuItem
        '
        Me.OctoToolStripMenuItem.Name = "OctoToolStripMenuItem"
        Me.OctoToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OctoToolStripMenuItem.Text = "Octo"
        '
        'CustomToolStripMenuItem
        '
        Me.CustomToolStripMenuItem.Name = "CustomToolStripMenuItem"
        Me.CustomToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CustomToolStripMenuItem.Text = "Custom"
        Me.CustomToolStripMenuItem.ToolTipText = "CustomIcon.png beside the program"
        '
        'tsddbPath
        '
        Me.tsddbPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsddbPath.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FullToolStripMenuItem, Me.NoneToolStripMenuItem, Me.PaintToolStripMenuItem, Me.TrailToolStripMenuItem})
        Me.tsddbPath.Name = "tsddbPath"
        Me.tsddbPath.Size = New System.Drawing.Size(44, 22)
        Me.tsddbPath.Text = "Path"
        Me.tsddbPath.ToolTipText = "Path mode"
        '
        'FullToolStripMenuItem
        '
        Me.FullToolStripMenuItem.Checked = True
        Me.FullToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FullToolStripMenuItem.Name = "FullToolStripMenuItem"
        Me.FullToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FullToolStripMenuItem.Text = "Full"
        Me.FullToolStripMenuItem.ToolTipText = "The whole path"
        '
        'NoneToolStripMenuItem
        '
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NoneToolStripMenuItem.Text = "None"
        Me.NoneToolStripMenuItem.ToolTipText = "No path, only the copter"
        '
        'PaintToolStripMenuItem
        '
        Me.PaintToolStripMenuItem.Name = "PaintToolStripMenuItem"
        Me.PaintToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PaintToolStripMenuItem.Text = "Paint"
        Me.PaintToolStripMenuItem.ToolTipText = "The path up to the current point"
        '
        'TrailToolStripMenuItem
        '
        Me.TrailToolStripMenuItem.Name = "TrailToolStripMenuItem"
        Me.TrailToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TrailToolStripMenuItem.Text = "Trail"
        Me.TrailToolStripMenuItem.ToolTipText = "The last points up to the current point"
        '
        'tscbTrailLength
        '
        Me.tscbTrailLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbTrailLength.Items.AddRange(New Object() {"5", "10", "20", "50", "100", "200", "500"})
        Me.tscbTrailLength.Name = "tscbTrailLength"
        Me.tscbTrailLength.Size = New System.Drawing.Size(50, 25)
        Me.tscbTrailLength.SelectedIndex = 2
        Me.tscbTrailLength.ToolTipText = "Trail length (points)"
        '
        'tsddbMapType
        '
        Me.tsddbMapType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsddbMapType.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HybrideToolStripMenuItem, Me.SatToolStripMenuItem, Me.MapToolStripMenuItem, Me.TerrainToolStripMenuItem, Me.NoMapToolStripMenuItem, Me.CustomMapToolStripMenuItem, Me.RecentMapsToolStripMenuItem})
        Me.tsddbMapType.Name = "tsddbMapType"
        Me.tsddbMapType.Size = New System.Drawing.Size(42, 22)
        Me.tsddbMapType.Text = "Map"
        Me.tsddbMapType.ToolTipText = "Map type"
        '
        'HybrideToolStripMenuItem
        '
        Me.HybrideToolStripMenuItem.Checked = True
        Me.HybrideToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HybrideToolStripMenuItem.Name = "HybrideToolStripMenuItem"
        Me.HybrideToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.HybrideToolStripMenuItem.Text = "Hybrid"
        '
        'SatToolStripMenuItem
        '
        Me.SatToolStripMenuItem.Name = "SatToolStripMenuItem"
        Me.SatToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.SatToolStripMenuItem.Text = "Satellite"
        '
        'MapToolStripMenuItem
        '
        Me.MapToolStripMenuItem.Name = "MapToolStripMenuItem"
        Me.MapToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.MapToolStripMenuItem.Text = "Map"
        '
        'TerrainToolStripMenuItem
        '
        Me.TerrainToolStripMenuItem.Name = "TerrainToolStripMenuItem"
        Me.TerrainToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.TerrainToolStripMenuItem.Text = "Terrain"
        '
        'NoMapToolStripMenuItem
        '
        Me.NoMapToolStripMenuItem.Name = "NoMapToolStripMenuItem"
        Me.NoMapToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.NoMapToolStripMenuItem.Text = "No map"
        '
        'CustomMapToolStripMenuItem
        '
        Me.CustomMapToolStripMenuItem.Name = "CustomMapToolStripMenuItem"
        Me.CustomMapToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CustomMapToolStripMenuItem.Text = "Custom map..."
        Me.CustomMapToolStripMenuItem.ToolTipText = "An image with its world file beside it"
        '
        'RecentMapsToolStripMenuItem
        '
        Me.RecentMapsToolStripMenuItem.Name = "RecentMapsToolStripMenuItem"
        Me.RecentMapsToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.RecentMapsToolStripMenuItem.Text = "Recent custom maps"
        '
        'tsbZoomOut
        '
        Me.tsbZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbZoomOut.Name = "tsbZoomOut"
        Me.tsbZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.tsbZoomOut.Text = "-"
        Me.tsbZoomOut.ToolTipText = "Zoom out"
        '
        'tsbZoom
        '
        Me.tsbZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbZoom.Name = "tsbZoom"
        Me.tsbZoom.Size = New System.Drawing.Size(70, 22)
        Me.tsbZoom.Text = "Zoom(Auto)"
        Me.tsbZoom.ToolTipText = "Click to fit the track (automatic zoom)"
        '
        'tsbZoomIn
        '
        Me.tsbZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbZoomIn.Name = "tsbZoomIn"
        Me.tsbZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.tsbZoomIn.Text = "+"
        Me.tsbZoomIn.ToolTipText = "Zoom in"
        '
        'tsbSettings
        '
        Me.tsbSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSettings.Name = "tsbSettings"
        Me.tsbSettings.Size = New System.Drawing.Size(53, 22)
        Me.tsbSettings.Text = "Settings"
        Me.tsbSettings.ToolTipText = "Path settings"
        '
        'pbCourse
        '
        Me.pbCourse.BackColor = System.Drawing.Color.Silver
        Me.pbCourse.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbCourse.Controls.Add(Me.pbCopterPos)
        Me.pbCourse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbCourse.Location = New System.Drawing.Point(0, 25)
        Me.pbCourse.Name = "pbCourse"
        Me.pbCourse.Size = New System.Drawing.Size(520, 455)
        Me.pbCourse.TabIndex = 1
        Me.pbCourse.TabStop = False
        '
        'pbCopterPos
        '
        Me.pbCopterPos.BackColor = System.Drawing.Color.Transparent
        Me.pbCopterPos.Location = New System.Drawing.Point(244, 212)
        Me.pbCopterPos.Name = "pbCopterPos"
        Me.pbCopterPos.Size = New System.Drawing.Size(32, 32)
        Me.pbCopterPos.TabIndex = 0
        Me.pbCopterPos.TabStop = False
        Me.pbCopterPos.Visible = False
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.Filter = "Map images (*.png;*.jpg;*.gif;*.bmp;*.tif)|*.png;*.jpg;*.jpeg;*.gif;*.bmp;*.tif|All files (*.*)|*.*"
        Me.OpenFileDialog2.Title = "Select a map image (its world file must be beside it)"
        '
        'TimerWinSizeChanged
        '
        Me.TimerWinSizeChanged.Interval = 300
        '
        'Map
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 480)
        Me.Controls.Add(Me.pbCourse)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(200, 150)
        Me.Name = "Map"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Map"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.pbCourse.ResumeLayout(False)
        CType(Me.pbCourse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbCopterPos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsddbAircraft As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents QuadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuadXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Y6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HexaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OctoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsddbPath As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents FullToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PaintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tscbTrailLength As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsddbMapType As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HybrideToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TerrainToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentMapsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbZoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents pbCourse As System.Windows.Forms.PictureBox
    Friend WithEvents pbCopterPos As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TimerWinSizeChanged As System.Windows.Forms.Timer
End Class
