<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadOptions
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
        Me.lblStartTrack = New System.Windows.Forms.Label()
        Me.nudStartTrack = New System.Windows.Forms.NumericUpDown()
        Me.lblEndTrack = New System.Windows.Forms.Label()
        Me.nudEndTrack = New System.Windows.Forms.NumericUpDown()
        Me.lblEveryTrack = New System.Windows.Forms.Label()
        Me.nudEveryTrack = New System.Windows.Forms.NumericUpDown()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.nudStartTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEndTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEveryTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStartTrack
        '
        Me.lblStartTrack.AutoSize = True
        Me.lblStartTrack.Location = New System.Drawing.Point(12, 16)
        Me.lblStartTrack.Name = "lblStartTrack"
        Me.lblStartTrack.Size = New System.Drawing.Size(61, 13)
        Me.lblStartTrack.TabIndex = 0
        Me.lblStartTrack.Text = "Start track:"
        '
        'nudStartTrack
        '
        Me.nudStartTrack.Location = New System.Drawing.Point(130, 12)
        Me.nudStartTrack.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.nudStartTrack.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStartTrack.Name = "nudStartTrack"
        Me.nudStartTrack.Size = New System.Drawing.Size(80, 21)
        Me.nudStartTrack.TabIndex = 1
        Me.nudStartTrack.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblEndTrack
        '
        Me.lblEndTrack.AutoSize = True
        Me.lblEndTrack.Location = New System.Drawing.Point(12, 43)
        Me.lblEndTrack.Name = "lblEndTrack"
        Me.lblEndTrack.Size = New System.Drawing.Size(55, 13)
        Me.lblEndTrack.TabIndex = 2
        Me.lblEndTrack.Text = "End track:"
        '
        'nudEndTrack
        '
        Me.nudEndTrack.Location = New System.Drawing.Point(130, 39)
        Me.nudEndTrack.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.nudEndTrack.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEndTrack.Name = "nudEndTrack"
        Me.nudEndTrack.Size = New System.Drawing.Size(80, 21)
        Me.nudEndTrack.TabIndex = 3
        Me.nudEndTrack.Value = New Decimal(New Integer() {999999, 0, 0, 0})
        '
        'lblEveryTrack
        '
        Me.lblEveryTrack.AutoSize = True
        Me.lblEveryTrack.Location = New System.Drawing.Point(12, 70)
        Me.lblEveryTrack.Name = "lblEveryTrack"
        Me.lblEveryTrack.Size = New System.Drawing.Size(88, 13)
        Me.lblEveryTrack.TabIndex = 4
        Me.lblEveryTrack.Text = "Every x-th track, x:"
        '
        'nudEveryTrack
        '
        Me.nudEveryTrack.Location = New System.Drawing.Point(130, 66)
        Me.nudEveryTrack.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.nudEveryTrack.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEveryTrack.Name = "nudEveryTrack"
        Me.nudEveryTrack.Size = New System.Drawing.Size(80, 21)
        Me.nudEveryTrack.TabIndex = 5
        Me.nudEveryTrack.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(12, 101)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(120, 26)
        Me.btnLoad.TabIndex = 6
        Me.btnLoad.Text = "Load GPX file..."
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(138, 101)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 26)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'LoadOptions
        '
        Me.AcceptButton = Me.btnLoad
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(222, 139)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnLoad)
        Me.Controls.Add(Me.nudEveryTrack)
        Me.Controls.Add(Me.lblEveryTrack)
        Me.Controls.Add(Me.nudEndTrack)
        Me.Controls.Add(Me.lblEndTrack)
        Me.Controls.Add(Me.nudStartTrack)
        Me.Controls.Add(Me.lblStartTrack)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoadOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Load with options"
        CType(Me.nudStartTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEndTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEveryTrack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStartTrack As System.Windows.Forms.Label
    Friend WithEvents nudStartTrack As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblEndTrack As System.Windows.Forms.Label
    Friend WithEvents nudEndTrack As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblEveryTrack As System.Windows.Forms.Label
    Friend WithEvents nudEveryTrack As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
