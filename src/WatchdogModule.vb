''' <summary>
''' A background thread checks two UTC timestamps once a second, and other code must keep both
''' timestamps current. When either timestamp is more than 5 seconds old, the thread logs one
''' timeout as both Error and Info, then stays silent until a fresh timestamp rearms it.
''' </summary>
Module WatchdogModule
    ' Watchdog
    ' In UTC, so that a daylight-saving change of the local clock is no outage.
    Public UIWatchdogTimestamp As DateTime = DateTime.UtcNow
    ''' <summary>
    ''' This is public so code outside the module can refresh it. The watchdog only reads it.
    ''' </summary>
    Public EVBEVELWatchdogTimestamp As DateTime = DateTime.UtcNow

    Dim threadWatchdog As Threading.Thread

    Public Sub StartWatchdog()

        threadWatchdog = New Threading.Thread(AddressOf Watchdog)
        ' As a background thread, it does not keep the process alive at exit.
        threadWatchdog.IsBackground = True
        threadWatchdog.Start()

    End Sub

    Private Sub Watchdog()
        Dim UIWatchdogTimedOut As Boolean = False
        Dim EVBEVELWatchdogTimedOut As Boolean = False

        While True
            Dim ts As TimeSpan

            Threading.Thread.Sleep(1000)

            ts = DateTime.UtcNow - UIWatchdogTimestamp
            If ts.TotalSeconds > 5 Then
                ' The flag limits logging to once per outage. If the timestamp stops at 0 s, the
                ' check near 6 s logs, and later checks log nothing until a refresh brings the age
                ' back to 5 s or less, which clears the flag.
                If Not UIWatchdogTimedOut Then
                    GlobalEventHandler.ilog.Error("UI Watchdog timeout")
                    GlobalEventHandler.ilog.Info("UI Watchdog timeout")
                    UIWatchdogTimedOut = True
                End If
            Else
                UIWatchdogTimedOut = False
            End If

            ts = DateTime.UtcNow - EVBEVELWatchdogTimestamp
            If ts.TotalSeconds > 5 Then
                If Not EVBEVELWatchdogTimedOut Then
                    GlobalEventHandler.ilog.Error("EVBEVEL Watchdog timeout")
                    GlobalEventHandler.ilog.Info("EVBEVEL Watchdog timeout")
                    EVBEVELWatchdogTimedOut = True
                End If
            Else
                EVBEVELWatchdogTimedOut = False
            End If
        End While

    End Sub

End Module
