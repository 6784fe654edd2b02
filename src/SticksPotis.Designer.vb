Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SticksPotis
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code"
	'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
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
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SticksPotis))
        Me.tbGas = New System.Windows.Forms.TrackBar()
        Me.lblSticks = New System.Windows.Forms.Label()
        Me.tbYaw = New System.Windows.Forms.TrackBar()
        Me.tbNick = New System.Windows.Forms.TrackBar()
        Me.tbRoll = New System.Windows.Forms.TrackBar()
        Me.PanelP1 = New System.Windows.Forms.Panel()
        Me.pnP1 = New System.Windows.Forms.Panel()
        Me.PanelP2 = New System.Windows.Forms.Panel()
        Me.pnP2 = New System.Windows.Forms.Panel()
        Me.PanelP3 = New System.Windows.Forms.Panel()
        Me.pnP3 = New System.Windows.Forms.Panel()
        Me.PanelP4 = New System.Windows.Forms.Panel()
        Me.pnP4 = New System.Windows.Forms.Panel()
        Me.PanelP5 = New System.Windows.Forms.Panel()
        Me.pnP5 = New System.Windows.Forms.Panel()
        Me.PanelP6 = New System.Windows.Forms.Panel()
        Me.pnP6 = New System.Windows.Forms.Panel()
        Me.PanelP7 = New System.Windows.Forms.Panel()
        Me.pnP7 = New System.Windows.Forms.Panel()
        Me.PanelP8 = New System.Windows.Forms.Panel()
        Me.pnP8 = New System.Windows.Forms.Panel()
        Me.lblPotis = New System.Windows.Forms.Label()
        Me.lblP1 = New System.Windows.Forms.Label()
        Me.lblP2 = New System.Windows.Forms.Label()
        Me.lblP3 = New System.Windows.Forms.Label()
        Me.lblP4 = New System.Windows.Forms.Label()
        Me.lblP5 = New System.Windows.Forms.Label()
        Me.lblP6 = New System.Windows.Forms.Label()
        Me.lblP7 = New System.Windows.Forms.Label()
        Me.lblP8 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblShowHide = New System.Windows.Forms.Label()
        Me.pbS2 = New System.Windows.Forms.PictureBox()
        Me.lblGPSRoll = New System.Windows.Forms.Label()
        Me.lblGPSNick = New System.Windows.Forms.Label()
        Me.lblNick = New System.Windows.Forms.Label()
        Me.lblRoll = New System.Windows.Forms.Label()
        Me.pbS1 = New System.Windows.Forms.PictureBox()
        Me.lblGPSYaw = New System.Windows.Forms.Label()
        Me.lblGPSGas = New System.Windows.Forms.Label()
        Me.lblYaw = New System.Windows.Forms.Label()
        Me.lblGas = New System.Windows.Forms.Label()
        CType(Me.tbGas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbYaw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbNick, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRoll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelP1.SuspendLayout()
        Me.PanelP2.SuspendLayout()
        Me.PanelP3.SuspendLayout()
        Me.PanelP4.SuspendLayout()
        Me.PanelP5.SuspendLayout()
        Me.PanelP6.SuspendLayout()
        Me.PanelP7.SuspendLayout()
        Me.PanelP8.SuspendLayout()
        CType(Me.pbS2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbS2.SuspendLayout()
        CType(Me.pbS1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbS1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbGas
        '
        Me.tbGas.Location = New System.Drawing.Point(208, 12)
        Me.tbGas.Maximum = 127
        Me.tbGas.Minimum = -127
        Me.tbGas.Name = "tbGas"
        Me.tbGas.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbGas.Size = New System.Drawing.Size(45, 135)
        Me.tbGas.TabIndex = 0
        Me.tbGas.TickFrequency = 16
        '
        'lblSticks
        '
        Me.lblSticks.AutoSize = True
        Me.lblSticks.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSticks.Location = New System.Drawing.Point(216, 150)
        Me.lblSticks.Name = "lblSticks"
        Me.lblSticks.Size = New System.Drawing.Size(152, 13)
        Me.lblSticks.TabIndex = 1
        Me.lblSticks.Text = "Gas        Yaw     Nick      Roll"
        '
        'tbYaw
        '
        Me.tbYaw.Location = New System.Drawing.Point(249, 12)
        Me.tbYaw.Maximum = 127
        Me.tbYaw.Minimum = -127
        Me.tbYaw.Name = "tbYaw"
        Me.tbYaw.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbYaw.Size = New System.Drawing.Size(45, 135)
        Me.tbYaw.TabIndex = 3
        Me.tbYaw.TickFrequency = 16
        '
        'tbNick
        '
        Me.tbNick.Location = New System.Drawing.Point(290, 12)
        Me.tbNick.Maximum = 127
        Me.tbNick.Minimum = -127
        Me.tbNick.Name = "tbNick"
        Me.tbNick.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbNick.Size = New System.Drawing.Size(45, 135)
        Me.tbNick.TabIndex = 5
        Me.tbNick.TickFrequency = 16
        '
        'tbRoll
        '
        Me.tbRoll.Location = New System.Drawing.Point(331, 12)
        Me.tbRoll.Maximum = 127
        Me.tbRoll.Minimum = -127
        Me.tbRoll.Name = "tbRoll"
        Me.tbRoll.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRoll.Size = New System.Drawing.Size(45, 135)
        Me.tbRoll.TabIndex = 7
        Me.tbRoll.TickFrequency = 16
        '
        'PanelP1
        '
        Me.PanelP1.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP1.Controls.Add(Me.pnP1)
        Me.PanelP1.Location = New System.Drawing.Point(11, 117)
        Me.PanelP1.Name = "PanelP1"
        Me.PanelP1.Size = New System.Drawing.Size(15, 32)
        Me.PanelP1.TabIndex = 8
        '
        'pnP1
        '
        Me.pnP1.BackColor = System.Drawing.Color.Lime
        Me.pnP1.Location = New System.Drawing.Point(1, 31)
        Me.pnP1.Name = "pnP1"
        Me.pnP1.Size = New System.Drawing.Size(13, 1)
        Me.pnP1.TabIndex = 0
        '
        'PanelP2
        '
        Me.PanelP2.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP2.Controls.Add(Me.pnP2)
        Me.PanelP2.Location = New System.Drawing.Point(36, 117)
        Me.PanelP2.Name = "PanelP2"
        Me.PanelP2.Size = New System.Drawing.Size(15, 32)
        Me.PanelP2.TabIndex = 9
        '
        'pnP2
        '
        Me.pnP2.BackColor = System.Drawing.Color.Lime
        Me.pnP2.Location = New System.Drawing.Point(1, 31)
        Me.pnP2.Name = "pnP2"
        Me.pnP2.Size = New System.Drawing.Size(13, 1)
        Me.pnP2.TabIndex = 1
        '
        'PanelP3
        '
        Me.PanelP3.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP3.Controls.Add(Me.pnP3)
        Me.PanelP3.Location = New System.Drawing.Point(60, 117)
        Me.PanelP3.Name = "PanelP3"
        Me.PanelP3.Size = New System.Drawing.Size(15, 32)
        Me.PanelP3.TabIndex = 10
        '
        'pnP3
        '
        Me.pnP3.BackColor = System.Drawing.Color.Lime
        Me.pnP3.Location = New System.Drawing.Point(1, 31)
        Me.pnP3.Name = "pnP3"
        Me.pnP3.Size = New System.Drawing.Size(13, 1)
        Me.pnP3.TabIndex = 1
        '
        'PanelP4
        '
        Me.PanelP4.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP4.Controls.Add(Me.pnP4)
        Me.PanelP4.Location = New System.Drawing.Point(84, 117)
        Me.PanelP4.Name = "PanelP4"
        Me.PanelP4.Size = New System.Drawing.Size(15, 32)
        Me.PanelP4.TabIndex = 11
        '
        'pnP4
        '
        Me.pnP4.BackColor = System.Drawing.Color.Lime
        Me.pnP4.Location = New System.Drawing.Point(1, 31)
        Me.pnP4.Name = "pnP4"
        Me.pnP4.Size = New System.Drawing.Size(13, 1)
        Me.pnP4.TabIndex = 1
        '
        'PanelP5
        '
        Me.PanelP5.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP5.Controls.Add(Me.pnP5)
        Me.PanelP5.Location = New System.Drawing.Point(108, 117)
        Me.PanelP5.Name = "PanelP5"
        Me.PanelP5.Size = New System.Drawing.Size(15, 32)
        Me.PanelP5.TabIndex = 12
        '
        'pnP5
        '
        Me.pnP5.BackColor = System.Drawing.Color.Lime
        Me.pnP5.Location = New System.Drawing.Point(1, 31)
        Me.pnP5.Name = "pnP5"
        Me.pnP5.Size = New System.Drawing.Size(13, 1)
        Me.pnP5.TabIndex = 1
        '
        'PanelP6
        '
        Me.PanelP6.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP6.Controls.Add(Me.pnP6)
        Me.PanelP6.Location = New System.Drawing.Point(132, 117)
        Me.PanelP6.Name = "PanelP6"
        Me.PanelP6.Size = New System.Drawing.Size(15, 32)
        Me.PanelP6.TabIndex = 13
        '
        'pnP6
        '
        Me.pnP6.BackColor = System.Drawing.Color.Lime
        Me.pnP6.Location = New System.Drawing.Point(1, 31)
        Me.pnP6.Name = "pnP6"
        Me.pnP6.Size = New System.Drawing.Size(13, 1)
        Me.pnP6.TabIndex = 1
        '
        'PanelP7
        '
        Me.PanelP7.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP7.Controls.Add(Me.pnP7)
        Me.PanelP7.Location = New System.Drawing.Point(156, 117)
        Me.PanelP7.Name = "PanelP7"
        Me.PanelP7.Size = New System.Drawing.Size(15, 32)
        Me.PanelP7.TabIndex = 14
        '
        'pnP7
        '
        Me.pnP7.BackColor = System.Drawing.Color.Lime
        Me.pnP7.Location = New System.Drawing.Point(1, 31)
        Me.pnP7.Name = "pnP7"
        Me.pnP7.Size = New System.Drawing.Size(13, 1)
        Me.pnP7.TabIndex = 1
        '
        'PanelP8
        '
        Me.PanelP8.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.PanelP8.Controls.Add(Me.pnP8)
        Me.PanelP8.Location = New System.Drawing.Point(180, 117)
        Me.PanelP8.Name = "PanelP8"
        Me.PanelP8.Size = New System.Drawing.Size(15, 32)
        Me.PanelP8.TabIndex = 15
        '
        'pnP8
        '
        Me.pnP8.BackColor = System.Drawing.Color.Lime
        Me.pnP8.Location = New System.Drawing.Point(1, 31)
        Me.pnP8.Name = "pnP8"
        Me.pnP8.Size = New System.Drawing.Size(13, 1)
        Me.pnP8.TabIndex = 1
        '
        'lblPotis
        '
        Me.lblPotis.AutoSize = True
        Me.lblPotis.Location = New System.Drawing.Point(11, 150)
        Me.lblPotis.Name = "lblPotis"
        Me.lblPotis.Size = New System.Drawing.Size(187, 13)
        Me.lblPotis.TabIndex = 16
        Me.lblPotis.Text = "P1    P2    P3    P4    P5    P6    P7    P8"
        '
        'lblP1
        '
        Me.lblP1.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP1.Location = New System.Drawing.Point(8, 107)
        Me.lblP1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP1.Name = "lblP1"
        Me.lblP1.Size = New System.Drawing.Size(21, 10)
        Me.lblP1.TabIndex = 19
        Me.lblP1.Text = "0"
        Me.lblP1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP2
        '
        Me.lblP2.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP2.Location = New System.Drawing.Point(33, 107)
        Me.lblP2.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP2.Name = "lblP2"
        Me.lblP2.Size = New System.Drawing.Size(21, 10)
        Me.lblP2.TabIndex = 20
        Me.lblP2.Text = "0"
        Me.lblP2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP3
        '
        Me.lblP3.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP3.Location = New System.Drawing.Point(57, 107)
        Me.lblP3.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP3.Name = "lblP3"
        Me.lblP3.Size = New System.Drawing.Size(21, 10)
        Me.lblP3.TabIndex = 21
        Me.lblP3.Text = "0"
        Me.lblP3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP4
        '
        Me.lblP4.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP4.Location = New System.Drawing.Point(81, 107)
        Me.lblP4.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP4.Name = "lblP4"
        Me.lblP4.Size = New System.Drawing.Size(21, 10)
        Me.lblP4.TabIndex = 22
        Me.lblP4.Text = "0"
        Me.lblP4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP5
        '
        Me.lblP5.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP5.Location = New System.Drawing.Point(105, 107)
        Me.lblP5.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP5.Name = "lblP5"
        Me.lblP5.Size = New System.Drawing.Size(21, 10)
        Me.lblP5.TabIndex = 23
        Me.lblP5.Text = "0"
        Me.lblP5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP6
        '
        Me.lblP6.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP6.Location = New System.Drawing.Point(129, 107)
        Me.lblP6.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP6.Name = "lblP6"
        Me.lblP6.Size = New System.Drawing.Size(21, 10)
        Me.lblP6.TabIndex = 24
        Me.lblP6.Text = "0"
        Me.lblP6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP7
        '
        Me.lblP7.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP7.Location = New System.Drawing.Point(153, 107)
        Me.lblP7.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP7.Name = "lblP7"
        Me.lblP7.Size = New System.Drawing.Size(21, 10)
        Me.lblP7.TabIndex = 25
        Me.lblP7.Text = "0"
        Me.lblP7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblP8
        '
        Me.lblP8.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblP8.Location = New System.Drawing.Point(177, 107)
        Me.lblP8.Margin = New System.Windows.Forms.Padding(0)
        Me.lblP8.Name = "lblP8"
        Me.lblP8.Size = New System.Drawing.Size(21, 10)
        Me.lblP8.TabIndex = 26
        Me.lblP8.Text = "0"
        Me.lblP8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ToolTip1
        '
        '
        'lblShowHide
        '
        Me.lblShowHide.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShowHide.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblShowHide.Font = New System.Drawing.Font("Wingdings", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.lblShowHide.ForeColor = System.Drawing.Color.Gray
        Me.lblShowHide.Location = New System.Drawing.Point(368, 165)
        Me.lblShowHide.Name = "lblShowHide"
        Me.lblShowHide.Size = New System.Drawing.Size(12, 12)
        Me.lblShowHide.TabIndex = 27
        Me.lblShowHide.Text = "ß"
        Me.ToolTip1.SetToolTip(Me.lblShowHide, "Show/Hide Gas, Yaw, Nick, Roll")
        '
        'pbS2
        '
        Me.pbS2.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.pbS2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbS2.Controls.Add(Me.lblGPSRoll)
        Me.pbS2.Controls.Add(Me.lblGPSNick)
        Me.pbS2.Controls.Add(Me.lblNick)
        Me.pbS2.Controls.Add(Me.lblRoll)
        Me.pbS2.Image = My.Resources.Resources.SticksPotisForeg_tr
        Me.pbS2.Location = New System.Drawing.Point(105, 12)
        Me.pbS2.Name = "pbS2"
        Me.pbS2.Size = New System.Drawing.Size(90, 90)
        Me.pbS2.TabIndex = 18
        Me.pbS2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbS2, "Orange= RC, Blue= GPS, Mode= 2 (click to change)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: GPS max. value is +-500 which is a t" & _
                "ilt of approx. +-45°")
        '
        'lblGPSRoll
        '
        Me.lblGPSRoll.BackColor = System.Drawing.Color.Transparent
        Me.lblGPSRoll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSRoll.ForeColor = System.Drawing.Color.Turquoise
        Me.lblGPSRoll.Location = New System.Drawing.Point(32, -2)
        Me.lblGPSRoll.Name = "lblGPSRoll"
        Me.lblGPSRoll.Size = New System.Drawing.Size(30, 11)
        Me.lblGPSRoll.TabIndex = 6
        Me.lblGPSRoll.Text = "0"
        Me.lblGPSRoll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblGPSNick
        '
        Me.lblGPSNick.BackColor = System.Drawing.Color.Transparent
        Me.lblGPSNick.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSNick.ForeColor = System.Drawing.Color.Turquoise
        Me.lblGPSNick.Location = New System.Drawing.Point(64, 39)
        Me.lblGPSNick.Name = "lblGPSNick"
        Me.lblGPSNick.Size = New System.Drawing.Size(30, 11)
        Me.lblGPSNick.TabIndex = 5
        Me.lblGPSNick.Text = "0"
        Me.lblGPSNick.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNick
        '
        Me.lblNick.AutoSize = True
        Me.lblNick.BackColor = System.Drawing.Color.Transparent
        Me.lblNick.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNick.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblNick.Location = New System.Drawing.Point(-2, 39)
        Me.lblNick.Name = "lblNick"
        Me.lblNick.Size = New System.Drawing.Size(13, 13)
        Me.lblNick.TabIndex = 4
        Me.lblNick.Text = "0"
        '
        'lblRoll
        '
        Me.lblRoll.BackColor = System.Drawing.Color.Transparent
        Me.lblRoll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRoll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblRoll.Location = New System.Drawing.Point(32, 78)
        Me.lblRoll.Name = "lblRoll"
        Me.lblRoll.Size = New System.Drawing.Size(30, 13)
        Me.lblRoll.TabIndex = 3
        Me.lblRoll.Text = "0"
        Me.lblRoll.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbS1
        '
        Me.pbS1.BackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(14, Byte), Integer), CType(CType(34, Byte), Integer))
        Me.pbS1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbS1.Controls.Add(Me.lblGPSYaw)
        Me.pbS1.Controls.Add(Me.lblGPSGas)
        Me.pbS1.Controls.Add(Me.lblYaw)
        Me.pbS1.Controls.Add(Me.lblGas)
        Me.pbS1.Image = My.Resources.Resources.SticksPotisForeg_tr
        Me.pbS1.ImageLocation = ""
        Me.pbS1.Location = New System.Drawing.Point(11, 12)
        Me.pbS1.Name = "pbS1"
        Me.pbS1.Size = New System.Drawing.Size(90, 90)
        Me.pbS1.TabIndex = 17
        Me.pbS1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbS1, "Orange= RC, Blue= GPS, Mode= 2 (click to change)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: GPS max. value is +-500 which is a t" & _
                "ilt of approx. +-45°")
        '
        'lblGPSYaw
        '
        Me.lblGPSYaw.BackColor = System.Drawing.Color.Transparent
        Me.lblGPSYaw.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSYaw.ForeColor = System.Drawing.Color.Turquoise
        Me.lblGPSYaw.Location = New System.Drawing.Point(32, -2)
        Me.lblGPSYaw.Name = "lblGPSYaw"
        Me.lblGPSYaw.Size = New System.Drawing.Size(30, 11)
        Me.lblGPSYaw.TabIndex = 6
        Me.lblGPSYaw.Text = "0"
        Me.lblGPSYaw.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblGPSGas
        '
        Me.lblGPSGas.BackColor = System.Drawing.Color.Transparent
        Me.lblGPSGas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSGas.ForeColor = System.Drawing.Color.Turquoise
        Me.lblGPSGas.Location = New System.Drawing.Point(64, 39)
        Me.lblGPSGas.Name = "lblGPSGas"
        Me.lblGPSGas.Size = New System.Drawing.Size(30, 11)
        Me.lblGPSGas.TabIndex = 28
        Me.lblGPSGas.Text = "0"
        Me.lblGPSGas.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblYaw
        '
        Me.lblYaw.BackColor = System.Drawing.Color.Transparent
        Me.lblYaw.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYaw.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblYaw.Location = New System.Drawing.Point(32, 78)
        Me.lblYaw.Name = "lblYaw"
        Me.lblYaw.Size = New System.Drawing.Size(30, 11)
        Me.lblYaw.TabIndex = 5
        Me.lblYaw.Text = "0"
        Me.lblYaw.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblGas
        '
        Me.lblGas.AutoSize = True
        Me.lblGas.BackColor = System.Drawing.Color.Transparent
        Me.lblGas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblGas.Location = New System.Drawing.Point(-2, 39)
        Me.lblGas.Name = "lblGas"
        Me.lblGas.Size = New System.Drawing.Size(13, 13)
        Me.lblGas.TabIndex = 2
        Me.lblGas.Text = "0"
        '
        'SticksPotis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(378, 175)
        Me.Controls.Add(Me.lblShowHide)
        Me.Controls.Add(Me.lblP8)
        Me.Controls.Add(Me.lblP7)
        Me.Controls.Add(Me.lblP6)
        Me.Controls.Add(Me.lblP5)
        Me.Controls.Add(Me.lblP4)
        Me.Controls.Add(Me.lblP3)
        Me.Controls.Add(Me.lblP2)
        Me.Controls.Add(Me.lblP1)
        Me.Controls.Add(Me.pbS2)
        Me.Controls.Add(Me.pbS1)
        Me.Controls.Add(Me.PanelP8)
        Me.Controls.Add(Me.PanelP7)
        Me.Controls.Add(Me.PanelP6)
        Me.Controls.Add(Me.PanelP5)
        Me.Controls.Add(Me.PanelP4)
        Me.Controls.Add(Me.PanelP3)
        Me.Controls.Add(Me.PanelP2)
        Me.Controls.Add(Me.PanelP1)
        Me.Controls.Add(Me.tbRoll)
        Me.Controls.Add(Me.tbNick)
        Me.Controls.Add(Me.tbYaw)
        Me.Controls.Add(Me.tbGas)
        Me.Controls.Add(Me.lblSticks)
        Me.Controls.Add(Me.lblPotis)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SticksPotis"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Sticks/Potis"
        CType(Me.tbGas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbYaw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbNick, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRoll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelP1.ResumeLayout(False)
        Me.PanelP2.ResumeLayout(False)
        Me.PanelP3.ResumeLayout(False)
        Me.PanelP4.ResumeLayout(False)
        Me.PanelP5.ResumeLayout(False)
        Me.PanelP6.ResumeLayout(False)
        Me.PanelP7.ResumeLayout(False)
        Me.PanelP8.ResumeLayout(False)
        CType(Me.pbS2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pbS2.ResumeLayout(False)
        Me.pbS2.PerformLayout()
        CType(Me.pbS1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pbS1.ResumeLayout(False)
        Me.pbS1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbGas As System.Windows.Forms.TrackBar
    Friend WithEvents lblSticks As System.Windows.Forms.Label
    Friend WithEvents tbYaw As System.Windows.Forms.TrackBar
    Friend WithEvents tbNick As System.Windows.Forms.TrackBar
    Friend WithEvents tbRoll As System.Windows.Forms.TrackBar
    Friend WithEvents PanelP1 As System.Windows.Forms.Panel
    Friend WithEvents PanelP2 As System.Windows.Forms.Panel
    Friend WithEvents PanelP3 As System.Windows.Forms.Panel
    Friend WithEvents PanelP4 As System.Windows.Forms.Panel
    Friend WithEvents PanelP5 As System.Windows.Forms.Panel
    Friend WithEvents PanelP6 As System.Windows.Forms.Panel
    Friend WithEvents PanelP7 As System.Windows.Forms.Panel
    Friend WithEvents PanelP8 As System.Windows.Forms.Panel
    Friend WithEvents lblPotis As System.Windows.Forms.Label
    Friend WithEvents pbS2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblP1 As System.Windows.Forms.Label
    Friend WithEvents lblP2 As System.Windows.Forms.Label
    Friend WithEvents lblP3 As System.Windows.Forms.Label
    Friend WithEvents lblP4 As System.Windows.Forms.Label
    Friend WithEvents lblP5 As System.Windows.Forms.Label
    Friend WithEvents lblP6 As System.Windows.Forms.Label
    Friend WithEvents lblP7 As System.Windows.Forms.Label
    Friend WithEvents lblP8 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pnP1 As System.Windows.Forms.Panel
    Friend WithEvents pnP2 As System.Windows.Forms.Panel
    Friend WithEvents pnP3 As System.Windows.Forms.Panel
    Friend WithEvents pnP4 As System.Windows.Forms.Panel
    Friend WithEvents pnP5 As System.Windows.Forms.Panel
    Friend WithEvents pnP6 As System.Windows.Forms.Panel
    Friend WithEvents pnP7 As System.Windows.Forms.Panel
    Friend WithEvents pnP8 As System.Windows.Forms.Panel
    Friend WithEvents lblNick As System.Windows.Forms.Label
    Friend WithEvents lblRoll As System.Windows.Forms.Label
    Friend WithEvents lblGPSRoll As System.Windows.Forms.Label
    Friend WithEvents lblGPSNick As System.Windows.Forms.Label
    Friend WithEvents lblGas As System.Windows.Forms.Label
    Friend WithEvents lblYaw As System.Windows.Forms.Label
    Friend WithEvents lblGPSYaw As System.Windows.Forms.Label
    Friend WithEvents pbS1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblShowHide As System.Windows.Forms.Label
    Friend WithEvents lblGPSGas As System.Windows.Forms.Label
#End Region
End Class
