<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFTP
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportFTP))
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnImport = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pBar = New System.Windows.Forms.ProgressBar
        Me.teLog = New System.Windows.Forms.TextBox
        Me.lblDirs = New System.Windows.Forms.Label
        Me.lblLogs = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnClearLog = New System.Windows.Forms.Button
        Me.lblGPXKMLDirsCreated = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(84, 4)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(93, 21)
        Me.txtIP.TabIndex = 2
        Me.txtIP.Text = "127.0.0.1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "MK-FTP Host:"
        '
        'btnImport
        '
        Me.btnImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImport.Location = New System.Drawing.Point(270, 6)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(189, 44)
        Me.btnImport.TabIndex = 0
        Me.btnImport.Text = "Start synchronization"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Password:"
        Me.ToolTip1.SetToolTip(Me.Label2, "NOTE: Password is stored in plain text in config file!!")
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(84, 57)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(162, 21)
        Me.txtPassword.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.txtPassword, "NOTE: Password is stored in plain text in config file!!")
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Username:"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(84, 30)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(162, 21)
        Me.txtUserName.TabIndex = 4
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 120)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(447, 31)
        Me.lblStatus.TabIndex = 9
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(12, 144)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(447, 14)
        Me.pBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pBar.TabIndex = 8
        Me.pBar.Visible = False
        '
        'teLog
        '
        Me.teLog.BackColor = System.Drawing.Color.Black
        Me.teLog.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.teLog.ForeColor = System.Drawing.Color.Lime
        Me.teLog.Location = New System.Drawing.Point(12, 161)
        Me.teLog.Multiline = True
        Me.teLog.Name = "teLog"
        Me.teLog.ReadOnly = True
        Me.teLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.teLog.Size = New System.Drawing.Size(447, 166)
        Me.teLog.TabIndex = 10
        '
        'lblDirs
        '
        Me.lblDirs.AutoSize = True
        Me.lblDirs.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirs.Location = New System.Drawing.Point(12, 85)
        Me.lblDirs.Name = "lblDirs"
        Me.lblDirs.Size = New System.Drawing.Size(170, 14)
        Me.lblDirs.TabIndex = 11
        Me.lblDirs.Text = "Date directories created: 0"
        '
        'lblLogs
        '
        Me.lblLogs.AutoSize = True
        Me.lblLogs.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLogs.Location = New System.Drawing.Point(221, 85)
        Me.lblLogs.Name = "lblLogs"
        Me.lblLogs.Size = New System.Drawing.Size(175, 14)
        Me.lblLogs.TabIndex = 12
        Me.lblLogs.Text = "GPX/KML files copied: 0 / 0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(182, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(208, 4)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(38, 21)
        Me.txtPort.TabIndex = 3
        Me.txtPort.Text = "21"
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(321, 57)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(80, 26)
        Me.btnClearLog.TabIndex = 1
        Me.btnClearLog.Text = "Clear log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'lblGPXKMLDirsCreated
        '
        Me.lblGPXKMLDirsCreated.AutoSize = True
        Me.lblGPXKMLDirsCreated.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPXKMLDirsCreated.Location = New System.Drawing.Point(12, 103)
        Me.lblGPXKMLDirsCreated.Name = "lblGPXKMLDirsCreated"
        Me.lblGPXKMLDirsCreated.Size = New System.Drawing.Size(221, 14)
        Me.lblGPXKMLDirsCreated.TabIndex = 14
        Me.lblGPXKMLDirsCreated.Text = "GPX/KML directories created: 0 / 0"
        '
        'ImportFTP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(471, 339)
        Me.Controls.Add(Me.lblGPXKMLDirsCreated)
        Me.Controls.Add(Me.btnClearLog)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblLogs)
        Me.Controls.Add(Me.lblDirs)
        Me.Controls.Add(Me.teLog)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.Label4)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ImportFTP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import from MK-Tool (FTP)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents teLog As System.Windows.Forms.TextBox
    Friend WithEvents lblDirs As System.Windows.Forms.Label
    Friend WithEvents lblLogs As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnClearLog As System.Windows.Forms.Button
    Friend WithEvents lblGPXKMLDirsCreated As System.Windows.Forms.Label
End Class
