<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPortEVBEVEL = New System.IO.Ports.SerialPort(Me.components)
        Me.SerialPortSCB = New System.IO.Ports.SerialPort(Me.components)
        Me.TimerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRT = New System.Windows.Forms.Timer(Me.components)
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblRalriviaStatus = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.lblSITBStatus = New DevExpress.XtraEditors.LabelControl()
        Me.lblSCBEvbevelXStatus = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.panelScbType = New DevExpress.XtraEditors.PanelControl()
        Me.chkSCBBlack = New DevExpress.XtraEditors.CheckButton()
        Me.chkSCBDaytime = New DevExpress.XtraEditors.CheckButton()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.chkSCBOnline = New DevExpress.XtraEditors.CheckButton()
        Me.lblSCBStatus = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.lblSCBType = New DevExpress.XtraEditors.LabelControl()
        Me.lblSCBRow2 = New DevExpress.XtraEditors.LabelControl()
        Me.lblSCBRow1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.lblEvbevelStatus = New DevExpress.XtraEditors.LabelControl()
        Me.lblEvbevelTime = New DevExpress.XtraEditors.LabelControl()
        Me.lblEvbevelType = New DevExpress.XtraEditors.LabelControl()
        Me.panelEvbevelType = New DevExpress.XtraEditors.PanelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.btnSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl4 = New DevExpress.XtraEditors.PanelControl()
        Me.lblVersion = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.ImageCollection1 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.ImageCollection2 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.timerWatchdog = New System.Windows.Forms.Timer(Me.components)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.panelScbType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.panelEvbevelType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl4.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        '
        'SerialPortEVBEVEL
        '
        '
        'SerialPortSCB
        '
        '
        'TimerStatus
        '
        Me.TimerStatus.Enabled = True
        Me.TimerStatus.Interval = 1000
        '
        'TimerRT
        '
        Me.TimerRT.Enabled = True
        Me.TimerRT.Interval = 95
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.LabelControl4)
        Me.GroupControl3.Controls.Add(Me.LabelControl1)
        Me.GroupControl3.Controls.Add(Me.lblRalriviaStatus)
        Me.GroupControl3.Controls.Add(Me.PanelControl3)
        Me.GroupControl3.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(338, 99)
        Me.GroupControl3.TabIndex = 10
        Me.GroupControl3.Text = "Ralrivia Web Connection"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(156, 77)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(139, 13)
        Me.LabelControl4.TabIndex = 4
        Me.LabelControl4.Text = "wss://evbevel.ralrivia.com:21001" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(112, 64)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(150, 13)
        Me.LabelControl1.TabIndex = 3
        Me.LabelControl1.Text = "Server@: ws://localhost:21000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblRalriviaStatus
        '
        Me.lblRalriviaStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.lblRalriviaStatus.Appearance.Options.UseFont = True
        Me.lblRalriviaStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblRalriviaStatus.Location = New System.Drawing.Point(112, 38)
        Me.lblRalriviaStatus.Name = "lblRalriviaStatus"
        Me.lblRalriviaStatus.Size = New System.Drawing.Size(196, 23)
        Me.lblRalriviaStatus.TabIndex = 1
        Me.lblRalriviaStatus.Text = "Disconnected"
        '
        'PanelControl3
        '
        Me.PanelControl3.ContentImage = CType(resources.GetObject("PanelControl3.ContentImage"), System.Drawing.Image)
        Me.PanelControl3.Location = New System.Drawing.Point(6, 28)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(100, 64)
        Me.PanelControl3.TabIndex = 0
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.lblSITBStatus)
        Me.GroupControl2.Controls.Add(Me.lblSCBEvbevelXStatus)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.panelScbType)
        Me.GroupControl2.Controls.Add(Me.chkSCBBlack)
        Me.GroupControl2.Controls.Add(Me.chkSCBDaytime)
        Me.GroupControl2.Controls.Add(Me.LabelControl10)
        Me.GroupControl2.Controls.Add(Me.chkSCBOnline)
        Me.GroupControl2.Controls.Add(Me.lblSCBStatus)
        Me.GroupControl2.Controls.Add(Me.LabelControl9)
        Me.GroupControl2.Controls.Add(Me.lblSCBType)
        Me.GroupControl2.Controls.Add(Me.lblSCBRow2)
        Me.GroupControl2.Controls.Add(Me.lblSCBRow1)
        Me.GroupControl2.Location = New System.Drawing.Point(12, 230)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(338, 203)
        Me.GroupControl2.TabIndex = 9
        Me.GroupControl2.Text = "Scoreboard"
        '
        'lblSITBStatus
        '
        Me.lblSITBStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.lblSITBStatus.Appearance.Options.UseFont = True
        Me.lblSITBStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblSITBStatus.Location = New System.Drawing.Point(6, 98)
        Me.lblSITBStatus.Name = "lblSITBStatus"
        Me.lblSITBStatus.Size = New System.Drawing.Size(316, 23)
        Me.lblSITBStatus.TabIndex = 19
        '
        'lblSCBEvbevelXStatus
        '
        Me.lblSCBEvbevelXStatus.Location = New System.Drawing.Point(112, 77)
        Me.lblSCBEvbevelXStatus.Name = "lblSCBEvbevelXStatus"
        Me.lblSCBEvbevelXStatus.Size = New System.Drawing.Size(126, 13)
        Me.lblSCBEvbevelXStatus.TabIndex = 18
        Me.lblSCBEvbevelXStatus.Text = "Online: EVBEVEL-X SCB Output"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        Me.LabelControl2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl2.LineLocation = DevExpress.XtraEditors.LineLocation.Center
        Me.LabelControl2.Location = New System.Drawing.Point(36, 146)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(76, 43)
        Me.LabelControl2.TabIndex = 17
        Me.LabelControl2.Text = "Show on" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "scoreboard:"
        '
        'panelScbType
        '
        Me.panelScbType.ContentImage = My.Resources.Resources._18d_64
        Me.panelScbType.Location = New System.Drawing.Point(6, 28)
        Me.panelScbType.Name = "panelScbType"
        Me.panelScbType.Size = New System.Drawing.Size(100, 64)
        Me.panelScbType.TabIndex = 16
        '
        'chkSCBBlack
        '
        Me.chkSCBBlack.GroupIndex = 1
        Me.chkSCBBlack.ImageOptions.Image = CType(resources.GetObject("chkSCBBlack.ImageOptions.Image"), System.Drawing.Image)
        Me.chkSCBBlack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.chkSCBBlack.Location = New System.Drawing.Point(258, 134)
        Me.chkSCBBlack.Name = "chkSCBBlack"
        Me.chkSCBBlack.Size = New System.Drawing.Size(64, 64)
        Me.chkSCBBlack.TabIndex = 15
        Me.chkSCBBlack.TabStop = False
        Me.chkSCBBlack.Text = "Black"
        '
        'chkSCBDaytime
        '
        Me.chkSCBDaytime.GroupIndex = 1
        Me.chkSCBDaytime.ImageOptions.Image = CType(resources.GetObject("chkSCBDaytime.ImageOptions.Image"), System.Drawing.Image)
        Me.chkSCBDaytime.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.chkSCBDaytime.Location = New System.Drawing.Point(188, 134)
        Me.chkSCBDaytime.Name = "chkSCBDaytime"
        Me.chkSCBDaytime.Size = New System.Drawing.Size(64, 64)
        Me.chkSCBDaytime.TabIndex = 14
        Me.chkSCBDaytime.TabStop = False
        Me.chkSCBDaytime.Text = "Daytime"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(203, 40)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl10.TabIndex = 13
        Me.LabelControl10.Text = "Row 2:"
        '
        'chkSCBOnline
        '
        Me.chkSCBOnline.GroupIndex = 1
        Me.chkSCBOnline.ImageOptions.Image = CType(resources.GetObject("chkSCBOnline.ImageOptions.Image"), System.Drawing.Image)
        Me.chkSCBOnline.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.chkSCBOnline.Location = New System.Drawing.Point(118, 134)
        Me.chkSCBOnline.Name = "chkSCBOnline"
        Me.chkSCBOnline.Size = New System.Drawing.Size(64, 64)
        Me.chkSCBOnline.TabIndex = 11
        Me.chkSCBOnline.TabStop = False
        Me.chkSCBOnline.Text = "Online"
        '
        'lblSCBStatus
        '
        Me.lblSCBStatus.Location = New System.Drawing.Point(112, 58)
        Me.lblSCBStatus.Name = "lblSCBStatus"
        Me.lblSCBStatus.Size = New System.Drawing.Size(148, 13)
        Me.lblSCBStatus.TabIndex = 3
        Me.lblSCBStatus.Text = "Online: USB Serial Port (COM4)"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(203, 25)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl9.TabIndex = 12
        Me.LabelControl9.Text = "Row 1:"
        '
        'lblSCBType
        '
        Me.lblSCBType.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSCBType.Appearance.Options.UseFont = True
        Me.lblSCBType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblSCBType.Location = New System.Drawing.Point(112, 28)
        Me.lblSCBType.Name = "lblSCBType"
        Me.lblSCBType.Size = New System.Drawing.Size(85, 23)
        Me.lblSCBType.TabIndex = 1
        Me.lblSCBType.Text = "18D"
        '
        'lblSCBRow2
        '
        Me.lblSCBRow2.Location = New System.Drawing.Point(243, 40)
        Me.lblSCBRow2.Name = "lblSCBRow2"
        Me.lblSCBRow2.Size = New System.Drawing.Size(65, 13)
        Me.lblSCBRow2.TabIndex = 11
        Me.lblSCBRow2.Text = "888 88:88.88"
        '
        'lblSCBRow1
        '
        Me.lblSCBRow1.Location = New System.Drawing.Point(243, 25)
        Me.lblSCBRow1.Name = "lblSCBRow1"
        Me.lblSCBRow1.Size = New System.Drawing.Size(65, 13)
        Me.lblSCBRow1.TabIndex = 10
        Me.lblSCBRow1.Text = "888 88:88.88"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.lblEvbevelStatus)
        Me.GroupControl1.Controls.Add(Me.lblEvbevelTime)
        Me.GroupControl1.Controls.Add(Me.lblEvbevelType)
        Me.GroupControl1.Controls.Add(Me.panelEvbevelType)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 117)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(338, 107)
        Me.GroupControl1.TabIndex = 8
        Me.GroupControl1.Text = "Timekeeping Device"
        '
        'lblEvbevelStatus
        '
        Me.lblEvbevelStatus.Location = New System.Drawing.Point(112, 67)
        Me.lblEvbevelStatus.Name = "lblEvbevelStatus"
        Me.lblEvbevelStatus.Size = New System.Drawing.Size(148, 13)
        Me.lblEvbevelStatus.TabIndex = 3
        Me.lblEvbevelStatus.Text = "Online: USB Serial Port (COM4)"
        '
        'lblEvbevelTime
        '
        Me.lblEvbevelTime.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.lblEvbevelTime.Appearance.Options.UseFont = True
        Me.lblEvbevelTime.Location = New System.Drawing.Point(219, 38)
        Me.lblEvbevelTime.Name = "lblEvbevelTime"
        Me.lblEvbevelTime.Size = New System.Drawing.Size(89, 23)
        Me.lblEvbevelTime.TabIndex = 2
        Me.lblEvbevelTime.Text = "88:88.88.8"
        '
        'lblEvbevelType
        '
        Me.lblEvbevelType.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.lblEvbevelType.Appearance.Options.UseFont = True
        Me.lblEvbevelType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblEvbevelType.Location = New System.Drawing.Point(112, 38)
        Me.lblEvbevelType.Name = "lblEvbevelType"
        Me.lblEvbevelType.Size = New System.Drawing.Size(117, 23)
        Me.lblEvbevelType.TabIndex = 1
        Me.lblEvbevelType.Text = "Computer"
        '
        'panelEvbevelType
        '
        Me.panelEvbevelType.ContentImage = My.Resources.Resources.evbevel
        Me.panelEvbevelType.Location = New System.Drawing.Point(6, 28)
        Me.panelEvbevelType.Name = "panelEvbevelType"
        Me.panelEvbevelType.Size = New System.Drawing.Size(100, 64)
        Me.panelEvbevelType.TabIndex = 0
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(102, 60)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(141, 48)
        Me.LabelControl3.TabIndex = 12
        Me.LabelControl3.Text = "www.contoso-timing.example" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "info@contoso-timing.example" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Tel: +00 (0) 000 000 00"
        '
        'btnSettings
        '
        Me.btnSettings.ImageOptions.Image = CType(resources.GetObject("btnSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSettings.Location = New System.Drawing.Point(240, 439)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(110, 37)
        Me.btnSettings.TabIndex = 0
        Me.btnSettings.Text = "Edit Settings"
        '
        'PanelControl4
        '
        Me.PanelControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl4.ContentImage = My.Resources.Resources.banner_botten3
        Me.PanelControl4.Controls.Add(Me.lblVersion)
        Me.PanelControl4.Controls.Add(Me.LabelControl3)
        Me.PanelControl4.Controls.Add(Me.PanelControl1)
        Me.PanelControl4.Location = New System.Drawing.Point(-7, 439)
        Me.PanelControl4.Name = "PanelControl4"
        Me.PanelControl4.Size = New System.Drawing.Size(375, 148)
        Me.PanelControl4.TabIndex = 11
        '
        'lblVersion
        '
        Me.lblVersion.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblVersion.Appearance.Options.UseFont = True
        Me.lblVersion.Location = New System.Drawing.Point(102, 107)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(81, 16)
        Me.lblVersion.TabIndex = 18
        Me.lblVersion.Text = "Version: 1.0.0"
        '
        'PanelControl1
        '
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.ContentImage = My.Resources.Resources.evbevel_connector_64
        Me.PanelControl1.Location = New System.Drawing.Point(18, 59)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(70, 64)
        Me.PanelControl1.TabIndex = 17
        '
        'ImageCollection1
        '
        Me.ImageCollection1.ImageSize = New System.Drawing.Size(64, 64)
        Me.ImageCollection1.ImageStream = CType(resources.GetObject("ImageCollection1.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.ImageCollection1.Images.SetKeyName(0, "computer.png")
        Me.ImageCollection1.Images.SetKeyName(1, "atux.png")
        Me.ImageCollection1.Images.SetKeyName(2, "evbevel9.png")
        Me.ImageCollection1.Images.SetKeyName(3, "evbevel8.png")
        '
        'ImageCollection2
        '
        Me.ImageCollection2.ImageSize = New System.Drawing.Size(64, 64)
        Me.ImageCollection2.ImageStream = CType(resources.GetObject("ImageCollection2.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.ImageCollection2.Images.SetKeyName(0, "computer.png")
        Me.ImageCollection2.Images.SetKeyName(1, "18d_64.png")
        Me.ImageCollection2.Images.SetKeyName(2, "gemini_64.png")
        '
        'timerWatchdog
        '
        Me.timerWatchdog.Interval = 1000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 573)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.PanelControl4)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.IconOptions.Icon = CType(resources.GetObject("frmMain.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ralrivia EVBEVEL Connector"
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.panelScbType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.panelEvbevelType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl4.ResumeLayout(False)
        Me.PanelControl4.PerformLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSettings As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SerialPortEVBEVEL As System.IO.Ports.SerialPort
    Friend WithEvents SerialPortSCB As System.IO.Ports.SerialPort
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents panelEvbevelType As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblEvbevelType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblEvbevelStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblEvbevelTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSCBStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSCBType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSCBRow2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSCBRow1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimerStatus As System.Windows.Forms.Timer
    Friend WithEvents TimerRT As System.Windows.Forms.Timer
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblRalriviaStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControl3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkSCBBlack As DevExpress.XtraEditors.CheckButton
    Friend WithEvents chkSCBDaytime As DevExpress.XtraEditors.CheckButton
    Friend WithEvents chkSCBOnline As DevExpress.XtraEditors.CheckButton
    Friend WithEvents panelScbType As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSCBEvbevelXStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControl4 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ImageCollection1 As DevExpress.Utils.ImageCollection
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ImageCollection2 As DevExpress.Utils.ImageCollection
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents timerWatchdog As System.Windows.Forms.Timer
    Friend WithEvents lblSITBStatus As DevExpress.XtraEditors.LabelControl
End Class
