<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridView
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridView))
        Me.gView = New System.Windows.Forms.DataGridView()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbGridViewProperties = New System.Windows.Forms.ToolStripButton()
        Me.tsbExportCSV = New System.Windows.Forms.ToolStripButton()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TimerRedrawViews = New System.Windows.Forms.Timer(Me.components)
        CType(Me.gView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gView
        '
        Me.gView.AllowUserToAddRows = False
        Me.gView.AllowUserToDeleteRows = False
        Me.gView.AllowUserToOrderColumns = True
        Me.gView.AllowUserToResizeColumns = False
        Me.gView.AllowUserToResizeRows = False
        Me.gView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.gView.Location = New System.Drawing.Point(0, 26)
        Me.gView.Name = "gView"
        Me.gView.RowHeadersVisible = False
        Me.gView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gView.ShowEditingIcon = False
        Me.gView.Size = New System.Drawing.Size(624, 422)
        Me.gView.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbGridViewProperties, Me.tsbExportCSV})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(624, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbGridViewProperties
        '
        Me.tsbGridViewProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridViewProperties.Image = My.Resources.Resources.Properties
        Me.tsbGridViewProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGridViewProperties.Name = "tsbGridViewProperties"
        Me.tsbGridViewProperties.Size = New System.Drawing.Size(23, 22)
        Me.tsbGridViewProperties.Text = "Select rows/order"
        Me.tsbGridViewProperties.ToolTipText = "Select columns values"
        '
        'tsbExportCSV
        '
        Me.tsbExportCSV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbExportCSV.Enabled = False
        Me.tsbExportCSV.Image = CType(resources.GetObject("tsbExportCSV.Image"), System.Drawing.Image)
        Me.tsbExportCSV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExportCSV.Name = "tsbExportCSV"
        Me.tsbExportCSV.Size = New System.Drawing.Size(66, 22)
        Me.tsbExportCSV.Text = "Export .csv"
        Me.tsbExportCSV.ToolTipText = "Export current values and selection to .csv-File"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "csv"
        Me.SaveFileDialog1.Filter = "CSV-files|*.csv|All files|*.*"
        Me.SaveFileDialog1.Title = "Please choose a location to save .csv file"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'TimerRedrawViews
        '
        Me.TimerRedrawViews.Interval = 200
        '
        'GridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 448)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.gView)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(200, 100)
        Me.Name = "GridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "GridView"

        CType(Me.gView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gView As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbGridViewProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbExportCSV As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TimerRedrawViews As System.Windows.Forms.Timer
End Class
