Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports WebSocketSharp

<Collection("App")>
Public Class MainWindowTests
    Private ReadOnly app As AppFixture

    Public Sub New(app As AppFixture)
        Me.app = app
    End Sub

    <Fact>
    Public Sub StartShowsTheMainWindowAndServesTheWebPage()
        Assert.Null(app.StartError)
        Assert.True(app.OnUi(Function() app.Form.Visible))
        Assert.Equal("Ralrivia EVBEVEL Connector", app.OnUi(Function() app.Form.Text))
        Assert.Equal("Computer", app.OnUi(Function() app.Form.lblEvbevelType.Text))
        Assert.StartsWith("Version: 1.0.", app.OnUi(Function() app.Form.lblVersion.Text))
        Assert.StartsWith("Build date: ", app.OnUi(Function() app.Form.lblVersion.ToolTip))
        ' PageClient connects to "/" on port 21000 in its constructor, so an Open state shows that
        ' starting the window also started the WebSocket server.
        Using client As New PageClient
            Assert.Equal(WebSocketState.Open, client.Socket.ReadyState)
        End Using
    End Sub

    <Fact>
    Public Sub BoardButtonsAreCheckedOneAtATime()
        app.RaiseOutput(New OutputClass With {.startNo = "12", .time = "61.37", .rank = "3", .totalFaults = "4"})
        app.OnUi(Sub() app.Form.chkSCBDaytime.Checked = True)
        Assert.False(app.OnUi(Function() app.Form.chkSCBOnline.Checked))
        ' Retried for up to 5 s because the clock can pass a second between building the row and
        ' reading Now; each try builds the rows again and compares them with the current time.
        Assert.True(AppFixture.WaitUntil(Function() app.BoardRows()(0) = "   " & Now.ToString("HH:mm:ss") & " "))

        ' Setting Checked in code is enough to uncheck the other board buttons, and Online shows
        ' the raised output: start number and time on row 1, rank and total faults on row 2.
        app.OnUi(Sub() app.Form.chkSCBOnline.Checked = True)
        Assert.False(app.OnUi(Function() app.Form.chkSCBDaytime.Checked OrElse app.Form.chkSCBBlack.Checked))
        Assert.Equal({" 12   61.37 ", "  3       4"}, app.BoardRows())
    End Sub

    Private Function OpenSettings() As frmSettings
        ' BeginInvoke returns without waiting for the click handler, so this thread can poll for
        ' the dialog while the handler still runs on the UI thread.
        app.Form.BeginInvoke(New Action(Sub() app.Form.btnSettings.PerformClick()))
        Dim dialog As frmSettings = Nothing
        Assert.True(AppFixture.WaitUntil(Function()
                                             dialog = app.OnUi(Function() Application.OpenForms.OfType(Of frmSettings)().FirstOrDefault())
                                             ' The dialog is used only once its SCB type list
                                             ' holds 5 entries, so the test never sets values on a
                                             ' list that is still empty.
                                             Return dialog IsNot Nothing AndAlso app.OnUi(Function() dialog.cmbSCBType.Items.Count = 5)
                                         End Function))
        Return dialog
    End Function

    <Fact>
    Public Sub SettingsDialogSavesOnSaveAndKeepsTheOldSettingsOnCancel()
        Try
            Dim dialog = OpenSettings()
            Assert.Equal("None", app.OnUi(Function() dialog.cmbEvbevelSerialPort.Items(0)))
            app.OnUi(Sub()
                         dialog.cmbEVBEVELType.SelectedIndex = 1
                         ' EditValue 3 selects the SCB type item whose Value reads as "3"; after
                         ' Save, the main window must show Galactica for it and the settings must
                         ' hold 1 and 3.
                         dialog.cmbSCBType.EditValue = 3
                         dialog.tglATUXSCB.IsOn = True
                         dialog.tglEnableSITB.IsOn = True
                         dialog.chkExtendedPrintCommands.Checked = True
                         dialog.btnSave.PerformClick()
                     End Sub)
            Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblSCBType.Text = "Galactica")))
            Assert.Equal("EVBEVEL-X", app.OnUi(Function() app.Form.lblEvbevelType.Text))
            Assert.Equal({1, 3}, {ObneTra.My.Settings.EVBEVELType, ObneTra.My.Settings.SCBType})
            Assert.True(ObneTra.My.Settings.ATUXSCB AndAlso ObneTra.My.Settings.EnableSITB2 AndAlso ObneTra.My.Settings.UseExtendedPrint)

            dialog = OpenSettings()
            ' Reopening shows the saved value again, so the dialog fills its controls from the
            ' settings.
            Assert.Equal(3, app.OnUi(Function() dialog.cmbSCBType.EditValue))
            app.OnUi(Sub()
                         dialog.cmbEVBEVELType.SelectedIndex = 0
                         dialog.cmbSCBType.EditValue = 0
                         dialog.tglATUXSCB.IsOn = False
                         dialog.btnCancel.PerformClick()
                     End Sub)
            ' Every control was changed before Cancel, yet the values from the first Save must
            ' remain.
            Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() Not dialog.Visible)))
            Assert.Equal({1, 3}, {ObneTra.My.Settings.EVBEVELType, ObneTra.My.Settings.SCBType})
            Assert.True(ObneTra.My.Settings.ATUXSCB)
        Finally
            ' The window and settings are shared by all tests of the App collection, so the
            ' defaults are restored even when an assert fails.
            app.ResetSettings()
        End Try
    End Sub

    <Fact>
    Public Sub LogFolderHoldsTheErrorInfoAndTimekeepingLogs()
        For Each name In {"RalriviaEVBEVELConnectorError.log", "RalriviaEVBEVELConnectorInfo.log", "Timekeeping.log"}
            Assert.True(File.Exists(Path.Combine(AppFixture.LogFolder, name)), name)
        Next
        Dim timekeeping = AppFixture.Unique("Timekeeping line")
        Dim info = AppFixture.Unique("Info line")
        Dim problem = AppFixture.Unique("Error line")
        ilogTimekeeping.Info(timekeeping)
        ilog.Info(info)
        ilog.Error(problem)
        ' ReadLog opens with FileShare.ReadWrite, so each log is read while the program holds it;
        ' each unique line must reach its own log, and the info line neither other log.
        Assert.Contains(timekeeping, AppFixture.ReadLog("Timekeeping.log"))
        Assert.Contains(info, AppFixture.ReadLog("RalriviaEVBEVELConnectorInfo.log"))
        Assert.Contains(problem, AppFixture.ReadLog("RalriviaEVBEVELConnectorError.log"))
        Assert.DoesNotContain(info, AppFixture.ReadLog("RalriviaEVBEVELConnectorError.log"))
        Assert.DoesNotContain(info, AppFixture.ReadLog("Timekeeping.log"))
    End Sub

    <Fact>
    Public Sub UiWatchdogLogsOnceForEachOutage()
        Const Timeout As String = "UI Watchdog timeout"
        ' The test sets UIWatchdogTimestamp itself; the timer stays stopped until the Finally
        ' block restarts it.
        app.OnUi(Sub() app.Form.timerWatchdog.Stop())
        Try
            ' Counts are taken relative to before, so timeouts logged earlier in the same file do
            ' not affect the result.
            Dim before = AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", Timeout)
            WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow.AddSeconds(-10)
            Assert.True(AppFixture.WaitUntil(Function() AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", Timeout) = before + 1, 3))
            ' A timestamp 10 s old must add exactly one line, and after 2.5 s more of the same
            ' outage the count must still be before + 1.
            Thread.Sleep(2500)
            Assert.Equal(before + 1, AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", Timeout))

            ' A fresh timestamp held for 1.5 s ends the outage, so the next stale timestamp is a
            ' new outage and adds the second line.
            WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow
            Thread.Sleep(1500)
            WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow.AddSeconds(-10)
            Assert.True(AppFixture.WaitUntil(Function() AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", Timeout) = before + 2, 3))
        Finally
            WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow
            app.OnUi(Sub() app.Form.timerWatchdog.Start())
        End Try
    End Sub

    <Fact>
    Public Sub ClosingStopsTimersAndDiscoveryAndLeavesTheBoardBlack()
        ' Cancelled after the program's own handler, so that the other tests keep the window.
        Dim keepOpen As FormClosingEventHandler = Sub(s, e) e.Cancel = True
        ' SITB is enabled and the board set to Online before closing, so the null SITBTimer and
        ' the blank rows come from Close.
        app.Apply(Sub() ObneTra.My.Settings.EnableSITB2 = True)
        app.OnUi(Sub() app.Form.chkSCBOnline.Checked = True)
        AddHandler app.Form.FormClosing, keepOpen
        Try
            app.OnUi(Sub() app.Form.Close())
            Assert.False(app.Form.IpDiscoverer.ListeningPing)
            Assert.Null(app.FormField("SITBTimer"))
            Assert.Null(app.FormField("TimerPing"))
            Assert.Equal({AppFixture.Blank, AppFixture.Blank}, app.OnUi(Function() {app.Form.lblSCBRow1.Text, app.Form.lblSCBRow2.Text}))
        Finally
            RemoveHandler app.Form.FormClosing, keepOpen
            ' The private Exiting flag is set back to False by reflection and the ping listener
            ' restarted, so later tests keep a window that is not exiting.
            GetType(frmMain).GetField("Exiting", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app.Form, False)
            app.Form.IpDiscoverer.StartListeningPing()
            app.ResetSettings()
        End Try
    End Sub
End Class
