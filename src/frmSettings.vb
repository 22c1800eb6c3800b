''' <summary>
''' Settings dialog that fills the port and scoreboard-type pickers, restores stored values into
''' them when shown, and writes them back to My.Settings on save. On Shown, LoadSerialPortSettings
''' runs first; restoring the EVBEVEL type then fires the type handler, which shows the X-only
''' options and disables the EVBEVEL port picker for type 0. Port names come from WMI device
''' captions and fall back to plain port names when that query throws. Save stores combo edit values
''' and the type as a list index.
''' </summary>
Public Class frmSettings
    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Both port combos get the same list with "None" at index 0. The stored setting is selected by
    ''' value, so it only matches when the saved string equals a listed entry, such as a full WMI
    ''' caption.
    ''' </summary>
    Private Sub LoadSerialPortSettings()
        Dim serialPorts As New List(Of String)
        serialPorts.AddRange(GetSerialPorts)
        cmbEvbevelSerialPort.Properties.Items.Clear()
        cmbEvbevelSerialPort.Properties.Items.AddRange(serialPorts)
        cmbEvbevelSerialPort.SelectedItem = My.Settings.EVBEVELSerialPort
        cmbSCBSerialPort.Properties.Items.Clear()
        cmbSCBSerialPort.Properties.Items.AddRange(serialPorts)
        cmbSCBSerialPort.SelectedItem = My.Settings.SCBSerialPort

        'Equipment selection
        cmbSCBType.Properties.Items.Clear()
        ' Each item's Value is the ScbControllerClass constant that cmbSCBType.EditValue yields on
        ' save and is matched against on load.
        Dim SCBType As New DevExpress.XtraEditors.Controls.ImageComboBoxItem
        SCBType.Description = "None"
        SCBType.ImageIndex = -1
        SCBType.Value = ScbControllerClass.SCB_None
        cmbSCBType.Properties.Items.Add(SCBType)
        SCBType = New DevExpress.XtraEditors.Controls.ImageComboBoxItem
        SCBType.Description = "2 Rows Scoreboard"
        SCBType.ImageIndex = 0
        SCBType.Value = ScbControllerClass.SCB_2Rows
        cmbSCBType.Properties.Items.Add(SCBType)
        SCBType = New DevExpress.XtraEditors.Controls.ImageComboBoxItem
        SCBType.Description = "Gemini"
        SCBType.ImageIndex = 1
        SCBType.Value = ScbControllerClass.SCB_Gemini
        cmbSCBType.Properties.Items.Add(SCBType)
        SCBType = New DevExpress.XtraEditors.Controls.ImageComboBoxItem
        SCBType.Description = "Galactica"
        SCBType.ImageIndex = -1
        SCBType.Value = ScbControllerClass.SCB_Galactica
        cmbSCBType.Properties.Items.Add(SCBType)
        SCBType = New DevExpress.XtraEditors.Controls.ImageComboBoxItem
        SCBType.Description = "1 Row, 6 Digit Scoreboard"
        SCBType.ImageIndex = -1
        SCBType.Value = ScbControllerClass.SCB_1Row6Digits
        cmbSCBType.Properties.Items.Add(SCBType)
    End Sub

    ''' <summary>
    ''' Any exception from the WMI query, including its own none-found error, makes the list fall
    ''' back to SerialPort.GetPortNames, still behind "None".
    ''' </summary>
    Private Function GetSerialPorts() As List(Of String)
        Dim result As New List(Of String)
        result.Add("None")
        Try
            result.AddRange(ListFriendlyCOMPOrt)
        Catch ex As Exception
            result.AddRange(System.IO.Ports.SerialPort.GetPortNames())
        End Try
        Return result
    End Function

    Public Shared Function ListFriendlyCOMPOrt() As List(Of String)
        Dim Names As New List(Of String)

        ' Matches devices whose Caption contains "(COM", e.g. "USB Serial Port (COM3)", and keeps
        ' the whole caption rather than just COM3.
        Using searcher As New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_PnPEntity WHERE Caption like '%(COM%'")

            For Each queryObj As Management.ManagementObject In searcher.Get()
                Names.Add(queryObj("Caption"))
            Next

        End Using

        If Names.Count = 0 Then Throw New Exception("No serialsports found with WMI interface")

        Return Names

    End Function

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        'Save settings and close
        My.Settings.EVBEVELSerialPort = cmbEvbevelSerialPort.EditValue
        My.Settings.SCBSerialPort = cmbSCBSerialPort.EditValue
        My.Settings.EVBEVELType = cmbEVBEVELType.SelectedIndex
        My.Settings.SCBType = cmbSCBType.EditValue

        My.Settings.ATUXSCB = tglATUXSCB.IsOn
        My.Settings.EnableSITB2 = tglEnableSITB.IsOn
        My.Settings.UseExtendedPrint = chkExtendedPrintCommands.Checked

        ' Type 0 means no EVBEVEL device, so the port is forced to "None" even if one was picked.
        If My.Settings.EVBEVELType = 0 Then My.Settings.EVBEVELSerialPort = "None"

        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Both reload buttons share this handler. Each reload clears and rebuilds both port lists and
    ''' the SCB type list, reselecting the saved ports, not unsaved choices.
    ''' </summary>
    Private Sub btnReloadSerialPorts_Click(sender As Object, e As EventArgs) Handles btnReloadSerialPorts1.Click, btnReloadSerialPorts2.Click
        LoadSerialPortSettings()
    End Sub

    Private Sub cmbEVBEVELType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEVBEVELType.SelectedIndexChanged
        ' Index 1 is EVBEVEL X, the only type with the SCB port and extended print options.
        If cmbEVBEVELType.SelectedIndex = 1 Then
            lblEvbevelXScbPort.Visible = True
            tglATUXSCB.Visible = True
            chkExtendedPrintCommands.Visible = True
        Else
            lblEvbevelXScbPort.Visible = False
            tglATUXSCB.Visible = False
            chkExtendedPrintCommands.Visible = False
        End If

        ' Index 0 resets the port picker to its first entry, which is "None" once the lists are
        ' loaded, and locks it.
        If cmbEVBEVELType.SelectedIndex = 0 Then
            cmbEvbevelSerialPort.SelectedIndex = 0
            cmbEvbevelSerialPort.Enabled = False
        Else
            cmbEvbevelSerialPort.Enabled = True
        End If

    End Sub

    Private Sub frmSettings_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        LoadSerialPortSettings()

        ' Loaded before the type is restored: this fires SelectedIndexChanged, and index 0 needs
        ' "None" already first in the port list. The type is stored as the list index, so the
        ' order of cmbEVBEVELType items is the saved value.
        cmbEVBEVELType.SelectedIndex = My.Settings.EVBEVELType
        ' Selects the SCB type item whose Value equals the stored constant.
        cmbSCBType.EditValue = My.Settings.SCBType

        tglATUXSCB.IsOn = My.Settings.ATUXSCB
        tglEnableSITB.IsOn = My.Settings.EnableSITB2
        chkExtendedPrintCommands.Checked = My.Settings.UseExtendedPrint

    End Sub
End Class
