' Main window of a connector that relays timing data between a timing unit on a serial port (or
' the PC clock), a websocket link to a web page, a serial scoreboard and an optional data feed.
' Handlers attached in Load and Shown route the data. Web-page triggers go to the unit or are
' stamped with local time. Unit running times and triggers are parsed and pushed out through
' AppRalrivia. On each tick, TimerRT calls SendToSCB, which builds two 12-character rows from the
' selected mode (Online, Daytime or Black) and the latest output record, then sends them in the
' format of the configured board. Change-tracking fields such as the old* values, StatusTimerTick
' and CountDownMode carry state from one tick to the next, and the Exiting flag stops the
' pool-thread timers during shutdown.
Imports System.IO
Imports System.IO.Ports
Imports ObneTra.GlobalEventHandler
Imports ObneTra.frmMain
Imports System.Timers
Imports System.Xml.Linq

Public Class frmMain

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Private AppRalrivia As New AppRalriviaClass
    Private EVBEVELController As New EVBEVELControllerClass
    Private SCBController As New ScbControllerClass


    Dim scb As New ScbControllerClass
    Dim EvbevelRT As String = "No Time"
    Dim OpeningEVBEVEL As Boolean = False
    Dim OpeningSCB As Boolean = False

    ''' <summary>
    ''' Scoreboard mode used by SendToSCB. It starts as Daytime and is changed only through
    ''' setSelectedSCB from the three check boxes.
    ''' </summary>
    Dim SCBOutputSelected As Integer = SCB_DAYTIME
    ''' <summary>
    ''' Client count seen on the previous TimerStatus tick. It is compared with the current count to
    ''' detect the moment the last client disconnects.
    ''' </summary>
    Dim AppRalriviaClients As Integer = 0
    Dim OldOutputID As String = ""
    ''' <summary>
    ''' Cycle counter shared by the Galactica and Gemini text paths in SendToSCB. It paces how often
    ''' the name or rider text is resent or cleared.
    ''' </summary>
    Dim StatusTimerTick As Integer = 0

    ''' <summary>
    ''' Selects which row goes to the EVBEVEL-X scoreboard port on the next SendToSCB call. It
    ''' alternates between 1 and 2.
    ''' </summary>
    Dim ATUXScbRow As Integer = 1

    ''' <summary>
    ''' Latched countdown flag. It turns on when an output reports countDown and stays on until an
    ''' output reports running. Both GetOnlineSCBRow on the UI thread and SITBTimerElapsed on a pool
    ''' thread update it.
    ''' </summary>
    Dim CountDownMode As Boolean = False

    Dim SITBTimer As System.Timers.Timer = Nothing
    Dim TimerPing As System.Timers.Timer = Nothing
    ''' <summary>
    ''' Repeat timers for the last row 1 and row 2 sent to the serial scoreboard. They are restarted
    ''' whenever that row changes.
    ''' </summary>
    Dim timerResendScb1, timerResendScb2 As System.Timers.Timer
    Dim udpSender As New UdpBroadcaster

    ''' <summary>
    ''' Set first thing in FormClosing. Pool-thread timer handlers check it so they do no work and
    ''' do not re-enable themselves once shutdown starts.
    ''' </summary>
    Dim Exiting As Boolean = False

    Const EnableRego As Boolean = False
    Public IpDiscoverer As New IpDiscovery

    ''' <summary>
    ''' The board modes that the Online, Daytime and Black buttons select.
    ''' </summary>
    Private Const SCB_ONLINE As Integer = 1
    Private Const SCB_DAYTIME As Integer = 2
    Private Const SCB_BLACK As Integer = 3

    Public Sub New()
        InitializeComponent()

        ' Logs go to a folder under the user's Documents folder. The folder is created before the
        ' appenders are pointed at it, so the log files have a directory to be written into.
        Dim LogFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Contoso Timing\Ralrivia EVBEVEL Connector"
        If Not My.Computer.FileSystem.DirectoryExists(LogFolder) Then
            My.Computer.FileSystem.CreateDirectory(LogFolder)
        End If
        ChangeLogFileName("ErrorRollingLogFileAppender", LogFolder & "\RalriviaEVBEVELConnectorError.log")
        ChangeLogFileName("InfoRollingLogFileAppender", LogFolder & "\RalriviaEVBEVELConnectorInfo.log")
        ChangeLogFileName("TimekeepingRollingLogFileAppender", LogFolder & "\Timekeeping.log")
    End Sub

    Private Sub NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As System.Net.NetworkInformation.NetworkAvailabilityEventArgs)
        udpSender.PopulateBroadcastAddresses()
    End Sub

    Private Sub NetworkAddressChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        udpSender.PopulateBroadcastAddresses()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag is true only when settings are at their defaults. Upgrade copies the user
        ' settings kept from the earlier install, and clearing and saving the flag keeps this to
        ' one run.
        If My.Settings.UpdateRequired = True Then
            My.Settings.Upgrade()
            My.Settings.UpdateRequired = False
            My.Settings.Save()
        End If

        lblVersion.Text = "Version: " & My.Application.Info.Version.ToString

        lblVersion.ToolTip = "Build date: " & GetBuildDate()

        ' Every handler except Output is attached here. Output is attached in frmMain_Shown
        ' instead.
        AddHandler GlobalEventManager.Trigger, AddressOf HandleRalriviaTrigger
        AddHandler GlobalEventManager.NewRider, AddressOf NewRider
        AddHandler GlobalEventManager.RiderConfirmed, AddressOf RiderConfirmed
        AddHandler GlobalEventManager.Print, AddressOf HandlePrint
        AddHandler EVBEVELController.EVBEVELRunningTime, AddressOf HandleEVBEVEL_RT
        AddHandler EVBEVELController.EVBEVELTrigger, AddressOf HandleEVBEVEL_Trigger

        ' Start the Watchdog
        WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow
        ' The UI timestamp set just above is refreshed by timerWatchdog_Tick. It therefore
        ' advances only while that timer keeps ticking.
        WatchdogModule.StartWatchdog()
        timerWatchdog.Start()

        ' The discoverer starts listening for pings and is set to answer them. Listening is
        ' stopped again in FormClosing.
        IpDiscoverer.StartListeningPing()
        IpDiscoverer.Answering = True

        ' Both resend timers must exist before frmMain_Shown calls InitSCB, which stops
        ' timerResendScb2. They are created here, and Load runs before Shown.
        timerResendScb1 = New System.Timers.Timer
        ' Each timer repeats the last row sent every 3 seconds after that row's most recent
        ' change, until it is stopped or restarted.
        timerResendScb1.Interval = 3000
        AddHandler timerResendScb1.Elapsed, AddressOf timerResendScb1_Elapsed

        timerResendScb2 = New System.Timers.Timer
        timerResendScb2.Interval = 3000
        AddHandler timerResendScb2.Elapsed, AddressOf timerResendScb2_Elapsed


    End Sub


    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ' Both units are opened only after the form is visible, so their status labels can show
        ' the result.
        InitEVBEVEL()
        InitSCB()

        ' Output handling is attached only after the form is shown, when the window handle exists
        ' for the Invoke in HandleRalriviaOutput.
        AddHandler GlobalEventManager.Output, AddressOf HandleRalriviaOutput
        Try
            ' If the websocket server fails to start, the user is told the port is taken and the
            ' application exits.
            AppRalrivia.StartWebSocket()
        Catch ex As Exception

            MsgBox("Port 21000 is used by another program. " & Chr(13) & Chr(10) & "Close this program and start Ralrivia Web Connector again!")
            ilog.Error("Port 21000 is used by another program. ", ex)
            Application.Exit()
        End Try


    End Sub

    Private Sub TimerPingElapsed(sender As Object, e As ElapsedEventArgs)
        If Not Exiting Then
            Try

                ' The timer is disabled during the send so calls cannot overlap. It exists only
                ' while SITB is enabled, firing every 5 s. Finally starts it again even after a
                ' failed send.
                TimerPing.Enabled = False
                IpDiscoverer?.SendMyAddress()
            Catch ex As Exception

            Finally
                TimerPing?.Start()
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Opens or closes the timing unit according to EVBEVELType and shows the result. It is called
    ''' at start-up, after the settings dialog closes, and from TimerStatus_Tick whenever the unit
    ''' is disconnected or has not yet reported a time.
    ''' </summary>
    Private Sub InitEVBEVEL()

        EvbevelRT = "No Time"
        ' OpeningEVBEVEL is set while the port is being opened. TimerStatus_Tick skips its no-time
        ' retry while it is set.
        If My.Settings.EVBEVELType <> 0 Then
            OpeningEVBEVEL = True
            If My.Settings.EVBEVELSerialPort = "None" Then
                lblEvbevelStatus.Text = "Error: No serial port selected"
            Else
                If EVBEVELController.OpenSerialPort Then
                    ' The unit's clock is synchronised to the PC as soon as the port opens, before
                    ' any running time is read.
                    EVBEVELController.SyncComputerTime()
                    lblEvbevelStatus.Text = "Connected: " & My.Settings.EVBEVELSerialPort
                Else
                    lblEvbevelStatus.Text = "Can't open: " & My.Settings.EVBEVELSerialPort
                    EvbevelRT = "No Time"
                End If
            End If
            OpeningEVBEVEL = False
        Else
            ' Type 0 is computer mode. Any open port is closed and Timer1 supplies the running
            ' time from the PC clock instead.
            EVBEVELController.CloseSerialPort()
        End If

        Select Case (My.Settings.EVBEVELType)
            Case 0
                lblEvbevelType.Text = "Computer"
                ' In computer mode this overwrites whatever status text the branch above wrote.
                lblEvbevelStatus.Text = "Active"

                Timer1.Enabled = True

            Case 1
                lblEvbevelType.Text = "EVBEVEL-X"
                Timer1.Enabled = False
            Case 2
                lblEvbevelType.Text = "EVBEVEL 9"
                Timer1.Enabled = False
            Case 3
                lblEvbevelType.Text = "EVBEVEL 8"
                Timer1.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Opens the scoreboard port when a board type is set, labels the type, and creates or removes
    ''' the two feed timers according to EnableSITB2. TimerStatus_Tick calls it again on every tick
    ''' while the port is not connected.
    ''' </summary>
    Private Sub InitSCB()
        If My.Settings.SCBType <> ScbControllerClass.SCB_None Then
            OpeningSCB = True

            If My.Settings.SCBSerialPort = "None" Then
                lblSCBStatus.Text = "Error: No serial port selected"
            Else

                If SCBController.OpenSerialPort Then
                    lblSCBStatus.Text = "Connected: " & My.Settings.SCBSerialPort

                    ' After a successful open the board is switched to Daytime through the check
                    ' box, so its CheckedChanged handler sets the mode.
                    chkSCBDaytime.Checked = True
                Else
                    lblSCBStatus.Text = "Can't open: " & My.Settings.SCBSerialPort
                End If
            End If
            OpeningSCB = False

        Else
            lblSCBStatus.Text = "Error: No SCB Type selected"
        End If

        Select Case (My.Settings.SCBType)
            Case ScbControllerClass.SCB_None
                lblSCBType.Text = "None"
            Case ScbControllerClass.SCB_2Rows
                lblSCBType.Text = "2 Rows SCB"
            Case ScbControllerClass.SCB_Gemini
                lblSCBType.Text = "Gemini"
                ' The row-2 resend timer is stopped for these board types. This halts repeats left
                ' over from a previously selected type.
                timerResendScb2.Stop()
            Case ScbControllerClass.SCB_Galactica
                lblSCBType.Text = "Galactica"
            Case ScbControllerClass.SCB_Alge
                lblSCBType.Text = "None"
            Case ScbControllerClass.SCB_1Row6Digits
                lblSCBType.Text = "1 Row 6D"
                timerResendScb2.Stop()

        End Select

        ' The feed timer (every 100 ms) and the ping timer (every 5 s) are created only once. When
        ' the setting is turned off they are stopped, unhooked and released, so calling InitSCB
        ' again never stacks handlers.
        If My.Settings.EnableSITB2 = True Then
            If SITBTimer Is Nothing Then
                SITBTimer = New System.Timers.Timer(100)
                AddHandler SITBTimer.Elapsed, AddressOf SITBTimerElapsed
                SITBTimer.Start()
            End If
            If TimerPing Is Nothing Then
                TimerPing = New Timers.Timer(5000)
                AddHandler TimerPing.Elapsed, AddressOf TimerPingElapsed

                TimerPing.Start()
            End If
        Else
            If SITBTimer IsNot Nothing Then
                SITBTimer.Stop()
                RemoveHandler SITBTimer.Elapsed, AddressOf SITBTimerElapsed
                SITBTimer = Nothing
            End If
            If TimerPing IsNot Nothing Then
                TimerPing.Stop()
                RemoveHandler TimerPing.Elapsed, AddressOf TimerPingElapsed
                TimerPing = Nothing
            End If

        End If

    End Sub


    ''' <summary>
    ''' The settings dialog is modal. Once it closes, both units are re-initialised and the
    ''' broadcast list is rebuilt, so new settings take effect at once.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        Dim SettingsForm As New frmSettings
        SettingsForm.ShowDialog()

        InitEVBEVEL()
        InitSCB()

        udpSender.PopulateBroadcastAddresses()

    End Sub

    Sub HandleRalriviaTrigger(ByVal sender As Object, ByVal e As TriggerEventArgs)
        ilogTimekeeping.Info($"Trigger from Ralrivia web page, Node: {e.node}")
        ' In computer mode the pulse is stamped here with the local time of day. The last three
        ' arguments fill the positions that HandleEVBEVEL_Trigger uses for resends, battery and RSSI.
        If My.Settings.EVBEVELType = 0 Then
            Dim ts = GetTimeStampNow()
            AppRalrivia.SendPulse(ts.TotalMilliseconds, e.node, 3, 2, 79)
        Else
            EVBEVELController.TrigInput(e.node)
        End If

    End Sub

    ''' <summary>
    ''' Handles a running time from the unit. The unit may send "hh:mm:ss.ff"; this is padded to
    ''' three decimals for the parser. For example, "10:15:30.25" becomes "10:15:30.250", which is
    ''' 36,930,250 ms. If the parse fails, RT stays zero and that zero is sent.
    ''' </summary>
    Sub HandleEVBEVEL_RT(ByVal sender As Object, ByVal e As EVBEVELRunningTimeEventArgs)

        If e.sTime.Length = 11 Then e.sTime = e.sTime + "0"

        Dim RT As TimeSpan
        TimeSpan.TryParseExact(e.sTime, "hh\:mm\:ss\.fff", Nothing, RT)

        AppRalrivia.SendRunningTime(RT.TotalMilliseconds, RT.ToString("hh\:mm\:ss\.fff"))
        Try
            ' Keeps "hh:mm:ss.f", the same 10-character form Timer1_Tick writes. A string shorter
            ' than 10 characters is logged and leaves EvbevelRT unchanged.
            EvbevelRT = e.sTime.Substring(0, 10)
        Catch ex As Exception
            ilog.Error("Runningtimestring error:" & e.sTime)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards a unit trigger as a pulse, with its time of day in milliseconds plus the unit's
    ''' resend, battery and RSSI values, then logs it.
    ''' </summary>
    Sub HandleEVBEVEL_Trigger(ByVal sender As Object, ByVal e As EVBEVELTriggerEventArgs)

        ' Uses the same padding as HandleEVBEVEL_RT. A failed parse sends the pulse with time zero.
        If e.sTime.Length = 11 Then e.sTime = e.sTime + "0"

        Dim RT As TimeSpan
        TimeSpan.TryParseExact(e.sTime, "hh\:mm\:ss\.fff", Nothing, RT)

        AppRalrivia.SendPulse(RT.TotalMilliseconds, e.sNode, e.sResends, e.sBattery, e.sRSSI)
        ilogTimekeeping.Info($"Trigger from EVBEVEL unit, Node: {e.sNode}, EVBEVEL Time: {e.sTime}, RSSI: {e.sRSSI}, Battery: {e.sBattery}")


    End Sub


    ''' <summary>
    ''' In computer mode, Timer1 sends the PC's time of day as the running time and stores a
    ''' tenths-precision copy in EvbevelRT for the Daytime row.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' https://docs.microsoft.com/en-us/dotnet/standard/base-types/standard-timespan-format-strings
        If My.Settings.EVBEVELType = 0 Then
            Dim ts = GetTimeStampNow()

            AppRalrivia.SendRunningTime(ts.TotalMilliseconds, ts.ToString("hh\:mm\:ss\.fff"))
            EvbevelRT = ts.ToString("hh\:mm\:ss\.f")
        End If



    End Sub

    ''' <summary>
    ''' Builds the local time of day at millisecond precision. For example, 14:03:07.250 gives
    ''' 50,400,000 + 180,000 + 7,000 + 250 = 50,587,250 ms.
    ''' </summary>
    Private Function GetTimeStampNow() As TimeSpan
        Dim ts As TimeSpan
        Dim nw = Now
        ts = ts.Add(TimeSpan.FromHours(nw.Hour))
        ts = ts.Add(TimeSpan.FromMinutes(nw.Minute))
        ts = ts.Add(TimeSpan.FromSeconds(nw.Second))
        ts = ts.Add(TimeSpan.FromMilliseconds(nw.Millisecond))
        Return ts
    End Function

    Private Sub TimerStatus_Tick(sender As Object, e As EventArgs) Handles TimerStatus.Tick

        ' Reopens the unit each second while it is disconnected or while no running time has
        ' arrived yet. InitEVBEVEL resets EvbevelRT to "No Time" first, so this repeats until the unit
        ' reports a time.
        If My.Settings.EVBEVELType <> 0 Then
            ' A disconnected unit is reopened on every tick. OpeningEVBEVEL is not checked on this
            ' path.
            If Not EVBEVELController.Connected Then
                InitEVBEVEL()
            Else
                If EvbevelRT = "No Time" And OpeningEVBEVEL = False Then
                    InitEVBEVEL()
                End If
            End If
        End If

        ' ImageCollection1 keys are in EVBEVELType order: computer, EVBEVEL-X, EVBEVEL 9, EVBEVEL 8.
        panelEvbevelType.ContentImage = ImageCollection1.Images.Item(My.Settings.EVBEVELType)

        Try
            Select Case (My.Settings.SCBType)
                Case ScbControllerClass.SCB_None
                Case ScbControllerClass.SCB_2Rows
                Case ScbControllerClass.SCB_Gemini
                Case ScbControllerClass.SCB_Galactica
                Case ScbControllerClass.SCB_Alge

            End Select
            panelScbType.ContentImage = ImageCollection2.Images.Item(2)
        Catch ex As Exception

        End Try


        ' The scoreboard is reopened on every tick only when a type is set and a real port name is
        ' configured. Otherwise InitSCB would just keep writing its error text.
        If My.Settings.SCBType <> ScbControllerClass.SCB_None Then

            If String.IsNullOrWhiteSpace(My.Settings.SCBSerialPort) = False Then

                If My.Settings.SCBSerialPort <> "None" Then

                    If Not SCBController.Connected Then
                        InitSCB()
                    End If


                End If

            End If
        End If

        ' The label shows "client" or "clients" depending on whether the count is 1.
        If AppRalrivia.ConnectionCount > 0 Then


            If AppRalrivia.ConnectionCount = 1 Then
                lblRalriviaStatus.Text = "Connected (" & AppRalrivia.ConnectionCount & " client)"
            Else
                lblRalriviaStatus.Text = "Connected (" & AppRalrivia.ConnectionCount & " clients)"
            End If

        Else
            lblRalriviaStatus.Text = "Disconnected"
        End If

        If AppRalrivia.SITBConnectionCount > 0 Then


            If AppRalrivia.SITBConnectionCount = 1 Then
                lblSITBStatus.Text = "SIB Connected (" & AppRalrivia.SITBConnectionCount & " client)"
            Else
                lblSITBStatus.Text = "SIB Connected (" & AppRalrivia.SITBConnectionCount & " clients)"
            End If

        Else
            lblSITBStatus.Text = ""
        End If

        ' When the client count changes to zero, the board falls back to Daytime through the check
        ' box. It stays there until the next output event checks Online again.
        If AppRalriviaClients <> AppRalrivia.ConnectionCount Then
            If AppRalrivia.ConnectionCount = 0 Then
                chkSCBDaytime.Checked = True
            End If
        End If

        AppRalriviaClients = AppRalrivia.ConnectionCount

        ' The EVBEVEL-X scoreboard-port line appears only for type 1, the only type that SendToSCB
        ' forwards rows to.
        If My.Settings.EVBEVELType = 1 Then
            If My.Settings.ATUXSCB Then
                lblSCBEvbevelXStatus.Text = "@EVBEVEL-X SCB-Port: Active"
            Else
                lblSCBEvbevelXStatus.Text = "@EVBEVEL-X SCB-Port: Inactive"
            End If
        Else
            lblSCBEvbevelXStatus.Text = ""
        End If

        If AppRalrivia.Output.id <> OldOutputID Then

        End If
        OldOutputID = AppRalrivia.Output.id

    End Sub

    ''' <summary>
    ''' Display tick. It copies the latest running time to the label, updates the output time, and
    ''' then pushes the scoreboard rows built from them.
    ''' </summary>
    Private Sub TimerRT_Tick(sender As Object, e As EventArgs) Handles TimerRT.Tick
        lblEvbevelTime.Text = EvbevelRT
        AppRalrivia.UpdateOutputTime()
        SendToSCB()

    End Sub

    ''' <summary>
    ''' Builds row 1 and row 2 for the selected mode and sends them in the format of the configured
    ''' board. Most outputs are sent only when the value differs from the last one sent. The
    ''' exceptions are Galactica Daytime and Gemini text, which go out on every call. The finished
    ''' rows are also mirrored to the on-screen labels.
    ''' </summary>
    Private Sub SendToSCB()

        Dim scb1 As String = ""
        Dim scb2 As String = ""

        Select Case (SCBOutputSelected)

            Case SCB_ONLINE
                scb1 = GetOnlineSCBRow(1)
                scb2 = GetOnlineSCBRow(2)
            Case SCB_DAYTIME
                ' The Daytime row is the first eight characters of EvbevelRT, so "14:03:07.2" gives "
                ' 14:03:07 ". Until a time arrives, EvbevelRT is "No Time" and that text is shown.
                scb1 = "   " & Mid(EvbevelRT, 1, 8) & " "
                ' Rows are twelve characters wide. The blank rows keep that width, so a row change
                ' always overwrites the whole display line.
                scb2 = "            "
            Case SCB_BLACK
                scb1 = "            "
                scb2 = "            "
        End Select

        Select Case (My.Settings.SCBType)

            Case ScbControllerClass.SCB_Galactica
                ' For Galactica, time, faults, rank and name are sent as separate fields, so each
                ' field is tracked on its own in the old* fields.
                Select Case SCBOutputSelected
                    Case SCB_ONLINE
                        Dim trimmedString As String = ""
                        ' Each listed fault code clears the time field once, latched by
                        ' isTimeClear, and shows a fixed text in the faults field instead. Any
                        ' other value shows the faults and a live time.
                        Select Case AppRalrivia.Output.faults
                            Case "555"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "NS"
                            Case "666"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "RET"
                            Case "777"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "RESET"
                            Case "888"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "WDN"
                            Case "889"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "NO-SHOW"
                            Case "998"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "DSQ"
                            Case "999"
                                If Not isTimeClear Then
                                    SCBController.ClearGalacticaTime()
                                    isTimeClear = True
                                    oldTime = ""
                                End If
                                trimmedString = "ELI"
                            Case Else

                                ' Total faults take precedence over the round faults, matching the
                                ' choice GetOnlineSCBRow makes.
                                If AppRalrivia.Output.totalFaults IsNot Nothing Then
                                    trimmedString = Trim(AppRalrivia.Output.totalFaults)
                                ElseIf AppRalrivia.Output.faults IsNot Nothing Then
                                    trimmedString = Trim(AppRalrivia.Output.faults)
                                End If

                                Dim cTime = GetTimeGalactica()

                                ' The time goes out only when its text changes. Resetting oldTime
                                ' to empty on a clear forces the next real time to be sent.
                                If oldTime <> cTime Then
                                    oldTime = cTime
                                    SCBController.SendGalacticaTime(oldTime)

                                End If

                                ' Clearing the latch lets the next fault code clear the time field
                                ' again.
                                isTimeClear = False
                        End Select

                        ' Faults are sent only when their text changes. A fault code that shows a
                        ' fixed text changes this text, so the fixed text is sent once.
                        If oldFaults <> trimmedString Then
                            oldFaults = trimmedString
                            SCBController.SendGalacticaFaults(oldFaults, 1)
                        End If


                        ' A usable rank (not "999" or "0") is sent once and then skipped while
                        ' unchanged. In both cases Exit Select leaves the mode Select, so the rank
                        ' clear below is skipped. Any other rank clears the field once.
                        If AppRalrivia IsNot Nothing Then
                            If AppRalrivia.Output IsNot Nothing Then
                                If AppRalrivia.Output.rank IsNot Nothing Then
                                    If AppRalrivia?.Output?.rank <> "999" Then
                                        If AppRalrivia?.Output?.rank <> "0" Then
                                            If oldRank = AppRalrivia.Output.rank.ToString Then
                                                Exit Select 'Finns redan i SCB:n
                                            End If

                                            oldRank = AppRalrivia.Output.rank.ToString
                                            SCBController.SendGalacticaRank(oldRank, 2)
                                            isRankClear = False
                                            Exit Select
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If Not isRankClear Then
                            SCBController.ClearGalacticaRank()
                            isRankClear = True
                            oldRank = ""
                        End If


                        Exit Select

                    Case SCB_DAYTIME
                        SCBController.SendGalacticaTime(Mid(EvbevelRT, 1, 8) & " ")
                    Case SCB_BLACK
                        ' In Black mode a full reset goes out on the first call and then every
                        ' 20th call, since clearinterval counts 0 to 19.
                        If clearinterval = 0 Then 'Galactica gets stuck with some text. Send a SCB Reset every x second
                            SCBController.ClearGalacticaScb()
                            isRankClear = True
                        End If
                        clearinterval += 1

                        If clearinterval = 20 Then clearinterval = 0
                        Exit Select

                End Select

                Exit Select

            Case ScbControllerClass.SCB_2Rows, ScbControllerClass.SCB_Gemini
                ' Each row is sent only when it changes. Restarting its resend timer postpones the
                ' 3-second repeat until 3 seconds after the newest row.
                If oldScbRow1 <> scb1 Then
                    SCBController.SendScoreboard(scb1, 1)
                    oldScbRow1 = scb1
                    timerResendScb1.Stop()
                    timerResendScb1.Start()
                End If
                If oldScbRow2 <> scb2 Then
                    SCBController.SendScoreboard(scb2, 2)
                    oldScbRow2 = scb2
                    timerResendScb2.Stop()
                    timerResendScb2.Start()
                End If

            Case ScbControllerClass.SCB_1Row6Digits
                If oldScbRow1 <> scb1 Then
                    SCBController.SendScoreboard(scb1, 1)
                    oldScbRow1 = scb1
                    timerResendScb1.Stop()
                    timerResendScb1.Start()
                End If
        End Select

        ' When enabled for EVBEVEL-X, rows also go through the timing unit's own scoreboard port.
        If My.Settings.ATUXSCB And My.Settings.EVBEVELType = 1 Then

            ' Rows alternate on each tick, so each row reaches the EVBEVEL-X about every 190 ms.
            If ATUXScbRow = 1 Then
                EVBEVELController.SendScoreboard(scb1, 1)
                ATUXScbRow = 2
            Else
                EVBEVELController.SendScoreboard(scb2, 2)
                ATUXScbRow = 1
            End If
        End If


        If My.Settings.SCBType = ScbControllerClass.SCB_Gemini OrElse My.Settings.SCBType = ScbControllerClass.SCB_Galactica Then

            If My.Settings.SCBType = ScbControllerClass.SCB_Galactica Then
                ' Name line in the form "- startNo - horse / rider". For example, start number 12,
                ' horse "Ace" and rider "Kim" give "- 12 - Ace / Kim".
                Dim GalacticaName As String = $"- {AppRalrivia.Output.startNo} - {AppRalrivia.Output.horse} / {AppRalrivia.Output.rider}"

                Dim stringLength As Integer = GalacticaName.Length
                Dim paddedString As String = GalacticaName
                ' A shorter name is padded with spaces to the previous name's length, so
                ' characters left from a longer name are overwritten. A 30-character name followed
                ' by a 20-character one sends 30 characters.
                If oldTextLength > stringLength Then

                    paddedString = GalacticaName.PadRight(oldTextLength)
                End If

                oldTextLength = stringLength

                GroupControl2.Text = "Scoreboard - " & GalacticaName
                If SCBOutputSelected = SCB_ONLINE Then
                    ' The name is sent when it changes, or when the counter returns to 1. The
                    ' counter is set to 1 after each send and wraps back to 1 just after 51, so an
                    ' unchanged name is resent about every 51 calls. Nothing is sent while both
                    ' horse and rider are blank.
                    If StatusTimerTick = 1 Or GalacticaName <> oldName Then
                        If Not String.IsNullOrWhiteSpace(AppRalrivia.Output.horse) OrElse Not String.IsNullOrWhiteSpace(AppRalrivia.Output.rider) Then
                            SCBController.SendGalacticaText(paddedString, 0)
                            oldName = GalacticaName
                        End If
                        StatusTimerTick = 1
                    ElseIf StatusTimerTick > 50 Then
                        StatusTimerTick = 0
                    End If
                    StatusTimerTick += 1
                Else
                    ' Outside Online mode, the Galactica text is cleared about every 102 calls.
                    If StatusTimerTick > 100 Then
                        SCBController.ClearGalacticaText()

                        StatusTimerTick = 0
                    End If
                    StatusTimerTick += 1
                End If
            Else
                If SCBOutputSelected = SCB_ONLINE Then
                    ' Gemini text alternates between rider and horse. The rider shows while the
                    ' counter is at most 50, the horse after that, and the counter wraps after
                    ' passing 100.
                    If StatusTimerTick <= 50 Then
                        SCBController.SendText(AppRalrivia.Output.rider, 0)
                    ElseIf StatusTimerTick > 50 Then
                        SCBController.SendText(AppRalrivia.Output.horse, 0)
                    ElseIf StatusTimerTick > 100 Then
                        StatusTimerTick = 0
                    End If
                    If StatusTimerTick > 100 Then
                        StatusTimerTick = 0
                    End If
                    StatusTimerTick += 1

                Else
                    SCBController.SendText("", 0)
                End If
            End If
        End If

        lblSCBRow1.Text = scb1
        lblSCBRow2.Text = scb2

    End Sub

    ''' <summary>
    ''' Builds one 12-character row for Online mode from the latest output. Row 1 shows a countdown,
    ''' a running time or a final time. Row 2 shows rank and faults. Missing fields become blanks
    ''' and are logged. Any exception gives a blank row.
    ''' </summary>
    Private Function GetOnlineSCBRow(Row As Integer) As String
        Try
            Dim Output As OutputClass
            If AppRalrivia.Output IsNot Nothing Then
                Output = AppRalrivia.Output
            Else
                Output = New OutputClass
                ilog.Error("ERROR: Output was nothing")
            End If


            Dim startNo As String = ""
            If Output.startNo IsNot Nothing Then
                startNo = Trim(Output.startNo)
            Else
                ilog.Error("ERROR: startNo was nothing")
            End If

            Dim Faults As String = ""
            If Output.totalFaults IsNot Nothing Then
                Faults = Trim(Output.totalFaults)
            Else
                If Output.faults IsNot Nothing Then
                    Faults = Trim(Output.faults)
                End If
            End If

            Dim Rank As String = ""
            If Output.rank IsNot Nothing Then
                Rank = Output.rank
                If Rank = "999" Then 'Ralrivia sends rank 999 before clearing this DOM ?!?!?!
                    Rank = ""
                End If
            Else
                ilog.Error("ERROR: rank re was nothing")
            End If

            ' Output.dTime is taken as elapsed seconds and formatted by DecimalToTimeString.
            Dim Seconds As New Decimal(Output.dTime)
            Dim countDownValue As String = ""
            If Output.countDownValue IsNot Nothing Then
                countDownValue = Trim(Output.countDownValue)
            Else
                ilog.Error("ERROR: countdowvalue was nothing")
            End If

            ' Only the last three characters of the start number are kept, then padded to three.
            ' For example, "1234" gives "234" and "7" gives "  7".
            startNo = startNo.Substring(Math.Max(0, startNo.Length - 3))

            startNo = startNo.PadLeft(3, " "c)
            Rank = Rank.PadLeft(3, " "c)
            Faults = Faults.PadLeft(4, " "c)
            countDownValue = countDownValue.PadRight(2, " "c)

            Dim RowStr As String = "            "


            If Output.countDown = True Then
                CountDownMode = True
            End If
            If Output.running = True Then
                CountDownMode = False
            End If

            If CountDownMode Then 'Show countdown
                ' The countdown uses the second and third characters of the value. A trailing
                ' period is dropped and the result is padded to two, so "x5." gives " 5".
                Dim sCountdown As String = Mid(countDownValue, 2, 2)
                sCountdown = sCountdown.Trim("."c)
                sCountdown = sCountdown.PadLeft(2, " ")

                If Row = 1 Then
                    If My.Settings.SCBType = ScbControllerClass.SCB_1Row6Digits Then
                        startNo = startNo.Trim
                        startNo = startNo.PadRight(3, " ")
                        ' The single-row board splits the start number as two characters, a gap,
                        ' then the third character, followed by "- " and the countdown.
                        RowStr = "   " & startNo.Substring(0, 2) & " " & startNo.Substring(2, 1) & "- " & sCountdown & " "
                    Else
                        RowStr = startNo & " - " & sCountdown & "   "
                    End If
                Else
                    RowStr = "            "
                End If
            Else
                If Row = 1 Then
                    Dim sTimeString As String = DecimalToTimeString(Convert.ToDouble(Seconds))

                    If Output.running Then
                        If My.Settings.SCBType = ScbControllerClass.SCB_1Row6Digits Then
                            Faults = Faults.Trim
                            Faults = Faults.PadRight(3, " ")
                            RowStr = "   " & Faults & Mid(sTimeString, 1, 5) & " "
                        Else
                            ' Running time with tenths: start number (3) plus "   45.3" (7) plus
                            ' two spaces makes 12 characters for 45.3 s.
                            RowStr = startNo & Mid(sTimeString, 1, 7) & "  "
                        End If
                        ' While running, ResultTick is reset, so every stopped result starts its
                        ' cycle with the time phase.
                        ResultTick = 0
                    Else
                        If My.Settings.SCBType = ScbControllerClass.SCB_1Row6Digits Then
                            If Seconds = 0 Then
                                RowStr = "   " & startNo.Substring(0, 2) & " " & startNo.Substring(2, 1) & "0.0  "
                            Else
                                ' On the single-row board a stopped result alternates. For 25
                                ' calls it shows the time, then for 25 calls rank and faults,
                                ' repeating over 50 calls.
                                If ResultTick < 25 Then
                                    RowStr = startNo & Mid(sTimeString, 1, 8) & " "
                                Else
                                    Rank = Rank.Trim
                                    Rank = Rank.PadRight(3, " ")
                                    Faults = Faults.Trim

                                    Faults = Faults.PadLeft(3, " ")

                                    RowStr = "   " & Rank.Substring(0, 2) & " " & Rank.Substring(2, 1) & Faults.Substring(0, 1) & " " & Faults.Substring(1, 2) & " "
                                End If

                                ResultTick += 1
                                If ResultTick >= 50 Then
                                    ResultTick = 0
                                End If

                            End If
                        Else
                            ' Stopped time with hundredths: "   45.30" (8) after the start number,
                            ' plus one space, makes 12 characters.
                            RowStr = startNo & Mid(sTimeString, 1, 8) & " "
                        End If


                    End If

                Else
                    ' Row 2 is the rank padded to three, a gap, then the four-character faults
                    ' split into two halves. For example, rank "3" with faults "4" gives "  3", "
                    ' " and " 4".
                    RowStr = Rank & "   " & Mid(Faults, 1, 2) & " " & Mid(Faults, 3, 2)
                End If
            End If

            Return RowStr
        Catch ex As Exception
            ilog.Error("Error in GetOnlineSCBRow", ex)


        End Try


        Return "            "

    End Function

    ''' <summary>
    ''' Latches that make the Galactica time and rank clears go out once per change instead of on
    ''' every call.
    ''' </summary>
    Dim isTimeClear, isRankClear As Boolean

    ''' <summary>
    ''' Builds the Galactica time field. It shows the countdown only while counting down and not
    ''' running. Otherwise it shows the time: 45.3 s gives "   45.3 " while running and "   45.30"
    ''' when stopped.
    ''' </summary>
    Private Function GetTimeGalactica() As String

        Dim Output As OutputClass

        If AppRalrivia.Output IsNot Nothing Then
            Output = AppRalrivia.Output
        Else

            Return "            "
        End If

        Dim Seconds As New Decimal(Output.dTime)

        Dim countDownValue As String = ""
        If Output.countDownValue IsNot Nothing Then
            countDownValue = Trim(Output.countDownValue)
        Else
            ilog.Error("ERROR: countdowvalue was nothing")
        End If

        countDownValue = countDownValue.PadRight(2, " "c)

        Dim ReturnTime As String = "            "

        If Output.countDown = True And Not Output.running Then 'Show countdown
            ReturnTime = " - " & Mid(countDownValue, 2, 2) & "   "
        Else


            If Output.running Then
                ReturnTime = Mid(DecimalToTimeString(Convert.ToDouble(Seconds)), 1, 7) & " "
            Else
                ReturnTime = Mid(DecimalToTimeString(Convert.ToDouble(Seconds)), 1, 8)
            End If
        End If

        Return ReturnTime

    End Function


    ''' <summary>
    ''' Formats seconds in one of three forms. The default gives hundreds of seconds, a space, two
    ''' seconds digits and milliseconds. For example, 125.37 gives " 1 25.370", and 45.3 gives "
    ''' 45.300" because hundreds of zero become blank. With both flags off, it gives whole seconds
    ''' with tenths ("45.3") or with two decimals ("45.30").
    ''' </summary>
    Private Function DecimalToTimeString(dTime As Double, Optional UseSemiColon As Boolean = False,
                                         Optional UseWhitespace As Boolean = True,
                                         Optional OnlyTenths As Boolean = True) As String


        Dim HundredsOfSeconds As String = Math.Floor(dTime / 100).ToString("N0").PadLeft(2, " "c)
        Dim WholeSeconds As String = Math.Floor(dTime).ToString
        Dim SecondsBelowHundred As String

        If dTime >= 100 Then
            ' From 100 s upward the seconds below a hundred are zero-padded, so 105 s shows " 1
            ' 05" rather than " 1  5".
            SecondsBelowHundred = Math.Floor(dTime Mod (100)).ToString("N0").PadLeft(2, "0"c)
        Else
            SecondsBelowHundred = Math.Floor(dTime Mod (100)).ToString("N0").PadLeft(2, " "c)
        End If

        ' Milliseconds are printed as three digits. The tenths digit below is floored, not
        ' rounded, so 7.25 gives "7.2". It is taken in Decimal, so that 45.3 gives "45.3" and not
        ' the "45.2" that the binary fraction 0.29999 would give.
        Dim Milliseconds As String = ((dTime - Math.Floor(dTime)) * 1000).ToString("000")
        Dim Tenths As String = (Math.Floor((CDec(dTime) - Math.Floor(CDec(dTime))) * 10)).ToString("0")

        If HundredsOfSeconds = " 0" Then HundredsOfSeconds = "  "

        If UseSemiColon Then
            Return HundredsOfSeconds & ":" & SecondsBelowHundred & "." & Milliseconds
        ElseIf UseWhitespace Then
            Return HundredsOfSeconds & " " & SecondsBelowHundred & "." & Milliseconds

        Else
            If OnlyTenths Then
                Return WholeSeconds & "." & Tenths
            Else
                Return WholeSeconds & "." & Mid(Milliseconds, 1, 2)
            End If

        End If

    End Function

    Private Sub setSelectedSCB(SCBPressed As Integer)

        SCBOutputSelected = SCBPressed


    End Sub

    ''' <summary>
    ''' Any change to one of the three mode boxes resets a Galactica board, clearing leftovers from
    ''' the previous mode. The mode itself changes only for the box that became checked.
    ''' </summary>
    Private Sub chkSCBOnline_CheckedChanged(sender As Object, e As EventArgs) Handles chkSCBOnline.CheckedChanged
        If My.Settings.SCBType = ScbControllerClass.SCB_Galactica Then
            SCBController.ClearGalacticaScb()
            isRankClear = True
        End If
        If chkSCBOnline.Checked Then setSelectedSCB(SCB_ONLINE)

    End Sub

    Private Sub chkSCBDaytime_CheckedChanged(sender As Object, e As EventArgs) Handles chkSCBDaytime.CheckedChanged
        If My.Settings.SCBType = ScbControllerClass.SCB_Galactica Then
            SCBController.ClearGalacticaScb()
            isRankClear = True
        End If
        If chkSCBDaytime.Checked Then setSelectedSCB(SCB_DAYTIME)

    End Sub

    Private Sub chkSCBBlack_CheckedChanged(sender As Object, e As EventArgs) Handles chkSCBBlack.CheckedChanged

        If My.Settings.SCBType = ScbControllerClass.SCB_Galactica Then
            SCBController.ClearGalacticaScb()
            isRankClear = True
        End If

        If chkSCBBlack.Checked Then setSelectedSCB(SCB_BLACK)

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Set before the timers are torn down, so an Elapsed call already running sees it and
        ' skips its work and its re-enable.
        Exiting = True

        Try
        Catch ex As Exception

        End Try

        If SITBTimer IsNot Nothing Then
            RemoveHandler SITBTimer.Elapsed, AddressOf SITBTimerElapsed
            SITBTimer.Stop()
            SITBTimer = Nothing
        End If
        If TimerPing IsNot Nothing Then
            RemoveHandler TimerPing.Elapsed, AddressOf TimerPingElapsed
            TimerPing.Stop()
            TimerPing = Nothing
        End If

        IpDiscoverer.StopListeningPing()

        ' One final Black-mode frame is sent so the board is left dark. The Galactica reset goes
        ' out only when clearinterval is zero, so it is set to zero for this frame.
        setSelectedSCB(SCB_BLACK)
        clearinterval = 0
        SendToSCB()
    End Sub

    ''' <summary>
    ''' Output events arrive outside the UI thread. Invoke runs the check-box change on the UI
    ''' thread, and that change switches the board to Online.
    ''' </summary>
    Sub HandleRalriviaOutput(ByVal sender As Object, ByVal e As OutputEventArgs)

        Dim del As New invokeDelegate(Sub()
                                          chkSCBOnline.Checked = True
                                      End Sub)
        Invoke(del)
    End Sub

    Delegate Sub invokeDelegate()

    Private Sub RiderConfirmed(ByVal sender As Object, e As RiderConfirmedEventArgs)


    End Sub

    Private Sub NewRider(ByVal sender As Object, e As RiderEventArgs)

    End Sub
    Private Sub HandlePrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        ' Print messages go only to EVBEVEL-X units.
        If My.Settings.EVBEVELType = 1 Then
            EVBEVELController.Print(e.Message, True)
        End If
    End Sub

    Private Sub timerWatchdog_Tick(sender As Object, e As EventArgs) Handles timerWatchdog.Tick
        WatchdogModule.UIWatchdogTimestamp = DateTime.UtcNow
    End Sub

    ''' <summary>
    ''' Derives a build timestamp from the executable's file version. Build is read as a count of
    ''' days from the base date and Revision as a count of two-second units, so Revision 1800 adds
    ''' one hour.
    ''' </summary>
    Private Function GetBuildDate() As String
        Dim dt As New System.DateTime
        Dim versionInfo As System.Version = System.Version.Parse(FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion)

        dt = New System.DateTime(2000, 1, 1, 0, 0, 0)
        dt = dt.AddDays(versionInfo.Build)
        dt = dt.AddSeconds(versionInfo.Revision * 2)
        Return dt.ToString("G")
    End Function

    Private Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' by making Generator static, we preserve the same instance '
        ' (i.e., do not create new instances with the same seed over and over) '
        ' between calls '
        Static Generator As System.Random = New System.Random()
        Return Generator.Next(Min, Max)
    End Function

    ''' <summary>
    ''' Every 100 ms this builds the current rider, horse, bib, rank, faults and time into an XML
    ''' element and sends it to feed clients when any are connected. The timer is disabled while
    ''' this runs and re-enabled in Finally, so runs never overlap and a failure does not stop the
    ''' feed.
    ''' </summary>
    Private Sub SITBTimerElapsed(sender As Object, e As ElapsedEventArgs)

        If Not Exiting Then
            SITBTimer.Enabled = False

            Try
                Dim Output As OutputClass
                If AppRalrivia.Output IsNot Nothing Then
                    Output = AppRalrivia.Output
                Else
                    Output = New OutputClass
                    ilog.Error("ERROR: Output was nothing")
                End If

                Dim startNo As String = ""
                If Output.startNo IsNot Nothing Then
                    startNo = Trim(Output.startNo)
                End If
                Dim rt As String = ""
                If Output.time IsNot Nothing Then
                    rt = Output.time
                End If

                Dim Faults As String = ""
                If Output.totalFaults IsNot Nothing Then
                    Faults = Trim(Output.totalFaults)
                Else
                    If Output.faults IsNot Nothing Then
                        Faults = Trim(Output.faults)
                    End If
                End If

                Dim Rank As String = ""
                If Output.rank IsNot Nothing Then
                    Rank = Output.rank
                    If Rank = "999" Then 'Ralrivia sends rank 999 before clearing this DOM ?!?!?!
                        Rank = ""
                    End If
                End If

                Dim Seconds As New Decimal(Output.dTime)
                Dim countDownValue As String = ""
                If Output.countDownValue IsNot Nothing Then
                    countDownValue = Trim(Output.countDownValue)
                Else
                    ilog.Error("ERROR: countdowvalue was nothing")
                End If

                ' The bib keeps the last three characters without padding, unlike the scoreboard
                ' rows.
                startNo = startNo.Substring(Math.Max(0, startNo.Length - 3)).Trim()

                If Output.countDown = True Then
                    CountDownMode = True
                End If
                If Output.running = True Then
                    CountDownMode = False
                End If

                ' This uses the same latched CountDownMode as GetOnlineSCBRow. The time is shown
                ' with tenths while running and with two decimals when stopped, for example "45.3"
                ' and "45.30".
                If CountDownMode Then 'Show countdown
                    rt = Mid(countDownValue, 2, 2)
                Else
                    If Output.running Then
                        rt = DecimalToTimeString(Convert.ToDouble(Seconds), False, False, True)
                    Else
                        rt = DecimalToTimeString(Convert.ToDouble(Seconds), False, False, False)
                    End If

                End If

                Dim SITBData As New RalriviaSportInTheBoxData With {
                    .RiderName = Output.rider,
                    .HorseName = Output.horse,
                    .Bib = startNo,
                    .Competition = "",
                    .JumpClass = "",
                    .Rank = Rank,
                    .Time = rt,
                    .Faults = Faults
                }

                With SITBData
                    ' The element carries every field as an attribute. Competition and class are
                    ' always sent empty.
                    Dim Ralrivia = <Ralrivia rider=<%= .RiderName %> horse=<%= .HorseName %> bib=<%= .Bib %>
                                     competition=<%= .Competition %> jumpclass=<%= .JumpClass %>
                                     rank=<%= .Rank %> faults=<%= .Faults %> time=<%= .Time %>></Ralrivia>
                    .XmlData = Ralrivia.ToString

                End With

                If AppRalrivia.SITBConnectionCount > 0 Then
                    AppRalrivia.SendSITBData(SITBData)

                End If

            Catch ex As Exception
            Finally
                If Not Exiting Then
                    SITBTimer.Enabled = True
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Repeats the last row 1 every 3 seconds while the board is connected and a row has been sent.
    ''' This runs on a pool thread.
    ''' </summary>
    Private Sub timerResendScb1_Elapsed(sender As Object, e As ElapsedEventArgs)
        If SCBController.Connected Then
            If Not String.IsNullOrEmpty(oldScbRow1) Then
                SCBController.SendScoreboard(oldScbRow1, 1)
            End If
        End If
    End Sub

    Private Sub timerResendScb2_Elapsed(sender As Object, e As ElapsedEventArgs)
        If SCBController.Connected Then
            If Not String.IsNullOrEmpty(oldScbRow2) Then
                SCBController.SendScoreboard(oldScbRow2, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ResultTick paces the single-row board's time/result alternation over 50 calls. clearinterval
    ''' paces the Galactica reset in Black mode.
    ''' </summary>
    Private ResultTick As Integer = 0
    Private clearinterval As Integer = 0
    ''' <summary>
    ''' Last name, rank, faults and time sent to a Galactica board. They are compared so each field
    ''' is sent only when it changes.
    ''' </summary>
    Private oldName As String = ""
    Private oldRank As String = ""
    Private oldFaults As String = ""
    Private oldTime As String = ""
    ''' <summary>
    ''' Length of the last Galactica name. A shorter following name is padded to this length.
    ''' </summary>
    Private oldTextLength As Integer = 0

    ''' <summary>
    ''' Last rows sent to the serial scoreboard. SendToSCB uses them to skip unchanged rows, and the
    ''' resend timers use them to repeat rows.
    ''' </summary>
    Private oldScbRow1 As String = ""
    Private oldScbRow2 As String = ""

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
