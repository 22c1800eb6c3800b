<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.ImageCollection1 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.lblEnableSITB = New DevExpress.XtraEditors.LabelControl()
        Me.tglEnableSITB = New DevExpress.XtraEditors.ToggleSwitch()
        Me.btnReloadSerialPorts2 = New DevExpress.XtraEditors.SimpleButton()
        Me.lblEvbevelXScbPort = New DevExpress.XtraEditors.LabelControl()
        Me.tglATUXSCB = New DevExpress.XtraEditors.ToggleSwitch()
        Me.cmbSCBSerialPort = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.cmbSCBType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.ImageCollection2 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.chkExtendedPrintCommands = New DevExpress.XtraEditors.CheckEdit()
        Me.btnReloadSerialPorts1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.btnSearchEVBEVEL = New DevExpress.XtraEditors.SimpleButton()
        Me.cmbEvbevelSerialPort = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.cmbEVBEVELType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.tglEnableSITB.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tglATUXSCB.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbSCBSerialPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbSCBType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.chkExtendedPrintCommands.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbEvbevelSerialPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbEVBEVELType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageCollection1
        '
        Me.ImageCollection1.ImageSize = New System.Drawing.Size(24, 24)
        Me.ImageCollection1.ImageStream = CType(resources.GetObject("ImageCollection1.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.ImageCollection1.Images.SetKeyName(0, "computer.png")
        Me.ImageCollection1.Images.SetKeyName(1, "atux.png")
        Me.ImageCollection1.Images.SetKeyName(2, "evbevel9.png")
        Me.ImageCollection1.Images.SetKeyName(3, "evbevel8.png")
        '
        'btnCancel
        '
        Me.btnCancel.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnCancel.Appearance.Options.UseFont = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Location = New System.Drawing.Point(254, 366)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(109, 37)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'btnSave
        '
        Me.btnSave.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnSave.Appearance.Options.UseFont = True
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSave.ImageOptions.Image = CType(resources.GetObject("btnSave.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSave.Location = New System.Drawing.Point(369, 366)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(109, 37)
        Me.btnSave.TabIndex = 5
        Me.btnSave.Text = "Save"
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.lblEnableSITB)
        Me.GroupControl2.Controls.Add(Me.tglEnableSITB)
        Me.GroupControl2.Controls.Add(Me.btnReloadSerialPorts2)
        Me.GroupControl2.Controls.Add(Me.lblEvbevelXScbPort)
        Me.GroupControl2.Controls.Add(Me.tglATUXSCB)
        Me.GroupControl2.Controls.Add(Me.cmbSCBSerialPort)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.cmbSCBType)
        Me.GroupControl2.Location = New System.Drawing.Point(242, 12)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(236, 348)
        Me.GroupControl2.TabIndex = 1
        Me.GroupControl2.Text = "Scoreboard Settings"
        '
        'lblEnableSITB
        '
        Me.lblEnableSITB.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lblEnableSITB.Appearance.Options.UseFont = True
        Me.lblEnableSITB.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblEnableSITB.LineVisible = True
        Me.lblEnableSITB.Location = New System.Drawing.Point(12, 281)
        Me.lblEnableSITB.Name = "lblEnableSITB"
        Me.lblEnableSITB.Size = New System.Drawing.Size(201, 23)
        Me.lblEnableSITB.TabIndex = 13
        Me.lblEnableSITB.Text = "Enable data to SITB2"
        '
        'tglEnableSITB
        '
        Me.tglEnableSITB.Location = New System.Drawing.Point(19, 310)
        Me.tglEnableSITB.Name = "tglEnableSITB"
        Me.tglEnableSITB.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.tglEnableSITB.Properties.Appearance.Options.UseFont = True
        Me.tglEnableSITB.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.tglEnableSITB.Properties.OffText = "Off"
        Me.tglEnableSITB.Properties.OnText = "On"
        Me.tglEnableSITB.Size = New System.Drawing.Size(151, 33)
        Me.tglEnableSITB.TabIndex = 12
        '
        'btnReloadSerialPorts2
        '
        Me.btnReloadSerialPorts2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnReloadSerialPorts2.Appearance.Options.UseFont = True
        Me.btnReloadSerialPorts2.ImageOptions.Image = CType(resources.GetObject("btnReloadSerialPorts2.ImageOptions.Image"), System.Drawing.Image)
        Me.btnReloadSerialPorts2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnReloadSerialPorts2.Location = New System.Drawing.Point(192, 124)
        Me.btnReloadSerialPorts2.Name = "btnReloadSerialPorts2"
        Me.btnReloadSerialPorts2.Size = New System.Drawing.Size(26, 26)
        Me.btnReloadSerialPorts2.TabIndex = 11
        '
        'lblEvbevelXScbPort
        '
        Me.lblEvbevelXScbPort.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lblEvbevelXScbPort.Appearance.Options.UseFont = True
        Me.lblEvbevelXScbPort.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblEvbevelXScbPort.LineVisible = True
        Me.lblEvbevelXScbPort.Location = New System.Drawing.Point(17, 208)
        Me.lblEvbevelXScbPort.Name = "lblEvbevelXScbPort"
        Me.lblEvbevelXScbPort.Size = New System.Drawing.Size(201, 23)
        Me.lblEvbevelXScbPort.TabIndex = 10
        Me.lblEvbevelXScbPort.Text = "Send to EVBEVEL-X SCB Port"
        '
        'tglATUXSCB
        '
        Me.tglATUXSCB.Location = New System.Drawing.Point(17, 237)
        Me.tglATUXSCB.Name = "tglATUXSCB"
        Me.tglATUXSCB.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.tglATUXSCB.Properties.Appearance.Options.UseFont = True
        Me.tglATUXSCB.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.tglATUXSCB.Properties.OffText = "Off"
        Me.tglATUXSCB.Properties.OnText = "On"
        Me.tglATUXSCB.Size = New System.Drawing.Size(151, 33)
        Me.tglATUXSCB.TabIndex = 9
        '
        'cmbSCBSerialPort
        '
        Me.cmbSCBSerialPort.EditValue = "None"
        Me.cmbSCBSerialPort.Location = New System.Drawing.Point(17, 155)
        Me.cmbSCBSerialPort.Name = "cmbSCBSerialPort"
        Me.cmbSCBSerialPort.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmbSCBSerialPort.Properties.Appearance.Options.UseFont = True
        Me.cmbSCBSerialPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbSCBSerialPort.Properties.Items.AddRange(New Object() {"Com1", "com2", "USB Com 3"})
        Me.cmbSCBSerialPort.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbSCBSerialPort.Size = New System.Drawing.Size(201, 26)
        Me.cmbSCBSerialPort.TabIndex = 7
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl3.LineVisible = True
        Me.LabelControl3.Location = New System.Drawing.Point(17, 126)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(169, 23)
        Me.LabelControl3.TabIndex = 6
        Me.LabelControl3.Text = "Select Serial Port"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl4.LineVisible = True
        Me.LabelControl4.Location = New System.Drawing.Point(17, 35)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(201, 23)
        Me.LabelControl4.TabIndex = 5
        Me.LabelControl4.Text = "Select Scoreboard Type"
        '
        'cmbSCBType
        '
        Me.cmbSCBType.Location = New System.Drawing.Point(17, 64)
        Me.cmbSCBType.Name = "cmbSCBType"
        Me.cmbSCBType.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmbSCBType.Properties.Appearance.Options.UseFont = True
        Me.cmbSCBType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbSCBType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("None", "0", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("2 Rows Scoreboard", 1, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Gemini", "2", 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Galactica", 3, -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("1 Row, 6 digit scoreboard", 5, -1)})
        Me.cmbSCBType.Properties.LargeImages = Me.ImageCollection2
        Me.cmbSCBType.Size = New System.Drawing.Size(201, 26)
        Me.cmbSCBType.TabIndex = 4
        '
        'ImageCollection2
        '
        Me.ImageCollection2.ImageSize = New System.Drawing.Size(24, 24)
        Me.ImageCollection2.ImageStream = CType(resources.GetObject("ImageCollection2.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.ImageCollection2.Images.SetKeyName(0, "18d_64.png")
        Me.ImageCollection2.Images.SetKeyName(1, "gemini_64.png")
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.chkExtendedPrintCommands)
        Me.GroupControl1.Controls.Add(Me.btnReloadSerialPorts1)
        Me.GroupControl1.Controls.Add(Me.SeparatorControl1)
        Me.GroupControl1.Controls.Add(Me.btnSearchEVBEVEL)
        Me.GroupControl1.Controls.Add(Me.cmbEvbevelSerialPort)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.cmbEVBEVELType)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(224, 348)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "EVBEVEL Timer Settings"
        '
        'chkExtendedPrintCommands
        '
        Me.chkExtendedPrintCommands.Location = New System.Drawing.Point(15, 287)
        Me.chkExtendedPrintCommands.Name = "chkExtendedPrintCommands"
        Me.chkExtendedPrintCommands.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExtendedPrintCommands.Properties.Appearance.Options.UseFont = True
        Me.chkExtendedPrintCommands.Properties.Caption = "Use extended print data"
        Me.chkExtendedPrintCommands.Size = New System.Drawing.Size(193, 23)
        Me.chkExtendedPrintCommands.TabIndex = 8
        '
        'btnReloadSerialPorts1
        '
        Me.btnReloadSerialPorts1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnReloadSerialPorts1.Appearance.Options.UseFont = True
        Me.btnReloadSerialPorts1.ImageOptions.Image = CType(resources.GetObject("btnReloadSerialPorts1.ImageOptions.Image"), System.Drawing.Image)
        Me.btnReloadSerialPorts1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnReloadSerialPorts1.Location = New System.Drawing.Point(182, 216)
        Me.btnReloadSerialPorts1.Name = "btnReloadSerialPorts1"
        Me.btnReloadSerialPorts1.Size = New System.Drawing.Size(26, 26)
        Me.btnReloadSerialPorts1.TabIndex = 7
        '
        'SeparatorControl1
        '
        Me.SeparatorControl1.AutoSizeMode = True
        Me.SeparatorControl1.LineThickness = 3
        Me.SeparatorControl1.Location = New System.Drawing.Point(15, 104)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Size = New System.Drawing.Size(193, 21)
        Me.SeparatorControl1.TabIndex = 5
        '
        'btnSearchEVBEVEL
        '
        Me.btnSearchEVBEVEL.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnSearchEVBEVEL.Appearance.Options.UseFont = True
        Me.btnSearchEVBEVEL.ImageOptions.Image = My.Resources.Resources.evbevel
        Me.btnSearchEVBEVEL.Location = New System.Drawing.Point(9, 48)
        Me.btnSearchEVBEVEL.Name = "btnSearchEVBEVEL"
        Me.btnSearchEVBEVEL.Size = New System.Drawing.Size(209, 56)
        Me.btnSearchEVBEVEL.TabIndex = 4
        Me.btnSearchEVBEVEL.Text = "Search for EVBEVEL..."
        Me.btnSearchEVBEVEL.Visible = False
        '
        'cmbEvbevelSerialPort
        '
        Me.cmbEvbevelSerialPort.EditValue = "None"
        Me.cmbEvbevelSerialPort.Location = New System.Drawing.Point(15, 245)
        Me.cmbEvbevelSerialPort.Name = "cmbEvbevelSerialPort"
        Me.cmbEvbevelSerialPort.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmbEvbevelSerialPort.Properties.Appearance.Options.UseFont = True
        Me.cmbEvbevelSerialPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbEvbevelSerialPort.Properties.Items.AddRange(New Object() {"Com1", "com2", "USB Com 3"})
        Me.cmbEvbevelSerialPort.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbEvbevelSerialPort.Size = New System.Drawing.Size(193, 26)
        Me.cmbEvbevelSerialPort.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.LineVisible = True
        Me.LabelControl2.Location = New System.Drawing.Point(15, 216)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(161, 23)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Select Serial Port"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl1.LineVisible = True
        Me.LabelControl1.Location = New System.Drawing.Point(15, 131)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(193, 23)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Select EVBEVEL Type"
        '
        'cmbEVBEVELType
        '
        Me.cmbEVBEVELType.Location = New System.Drawing.Point(15, 160)
        Me.cmbEVBEVELType.Name = "cmbEVBEVELType"
        Me.cmbEVBEVELType.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmbEVBEVELType.Properties.Appearance.Options.UseFont = True
        Me.cmbEVBEVELType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbEVBEVELType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Computer", "0", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("EVBEVEL X", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("EVBEVEL 9", 2, 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("EVBEVEL-8", 3, 3)})
        Me.cmbEVBEVELType.Properties.LargeImages = Me.ImageCollection1
        Me.cmbEVBEVELType.Size = New System.Drawing.Size(193, 26)
        Me.cmbEVBEVELType.TabIndex = 0
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 421)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSettings"
        Me.Text = "Settings"
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.tglEnableSITB.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tglATUXSCB.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbSCBSerialPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbSCBType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.chkExtendedPrintCommands.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbEvbevelSerialPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbEVBEVELType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents cmbEVBEVELType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents ImageCollection1 As DevExpress.Utils.ImageCollection
    Friend WithEvents btnSearchEVBEVEL As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmbEvbevelSerialPort As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SeparatorControl1 As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents lblEvbevelXScbPort As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tglATUXSCB As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents cmbSCBSerialPort As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbSCBType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnReloadSerialPorts1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnReloadSerialPorts2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ImageCollection2 As DevExpress.Utils.ImageCollection
    Friend WithEvents chkExtendedPrintCommands As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblEnableSITB As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tglEnableSITB As DevExpress.XtraEditors.ToggleSwitch
End Class
