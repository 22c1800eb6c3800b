Imports System.Reflection

''' <summary>
''' The EVBEVEL receive path short of the serial port: Mono never raises DataReceived, so the
''' frames go into the shared receive buffer and the main window's own unit parses them, as
''' DataReceived does.
''' </summary>
<Collection("App")>
Public Class TimingUnitTests
    Implements IDisposable

    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' This is the main window's own unit, so the form's settings, such as EVBEVELType, govern how
    ''' it parses.
    ''' </summary>
    Private ReadOnly unit As EVBEVELControllerClass
    ''' <summary>
    ''' The running-time event handler fills this list with each sTime, in arrival order.
    ''' </summary>
    Private ReadOnly times As New List(Of String)
    Private ReadOnly triggers As New List(Of EVBEVELTriggerEventArgs)
    ''' <summary>
    ''' These are the framing characters. SOH opens a frame header, STX separates the header from
    ''' the body, and EOT ends the frame. An ESC sequence is noise that the parser must step over.
    ''' </summary>
    Private Const SOH As String = ChrW(1), STX As String = ChrW(2), EOT As String = ChrW(4), ESC As String = ChrW(27)
    ''' <summary>
    ''' The buffer is a private shared field, so it outlives unit instances and holds whatever an
    ''' earlier test left behind.
    ''' </summary>
    Private Shared ReadOnly Buffer As FieldInfo = GetType(EVBEVELControllerClass).GetField("sDataBuffer", BindingFlags.NonPublic Or BindingFlags.Static)

    Public Sub New(app As AppFixture)
        Me.app = app
        ' The buffer is emptied so that a partial frame from another test cannot join this test's
        ' first frame.
        Buffer.SetValue(Nothing, "")
        unit = DirectCast(app.FormField("EVBEVELController"), EVBEVELControllerClass)
        ' xUnit builds a new instance of this class for each test while the unit is shared.
        ' Dispose must remove these handlers, or events from later tests would reach stale lists.
        AddHandler unit.EVBEVELRunningTime, AddressOf OnRunningTime
        AddHandler unit.EVBEVELTrigger, AddressOf OnTrigger
    End Sub

    Private Sub OnRunningTime(sender As Object, e As EVBEVELRunningTimeEventArgs)
        times.Add(e.sTime)
    End Sub

    Private Sub OnTrigger(sender As Object, e As EVBEVELTriggerEventArgs)
        triggers.Add(e)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler unit.EVBEVELRunningTime, AddressOf OnRunningTime
        RemoveHandler unit.EVBEVELTrigger, AddressOf OnTrigger
    End Sub

    Private Sub Receive(data As String)
        ' Data is appended rather than replaced, like successive serial reads. ParseBuffer then
        ' consumes only the complete frames and leaves any incomplete tail in the buffer.
        Buffer.SetValue(Nothing, CStr(Buffer.GetValue(Nothing)) & data)
        GetType(EVBEVELControllerClass).GetMethod("ParseBuffer", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(unit, Nothing)
    End Sub

    <Fact>
    Public Sub RunningTimeFromTheUnitGoesToThePageAndTheTimeLabel()
        app.WithSettings(Sub() ObneTra.My.Settings.EVBEVELType = 1,
                         Sub()
                             Using client As New PageClient
                                 ' The test waits until the page client is counted as connected,
                                 ' or the running-time message could be sent before anyone is
                                 ' listening.
                                 Assert.True(AppFixture.WaitUntil(Function() DirectCast(app.FormField("AppRalrivia"), AppRalriviaClass).ConnectionCount = 1))
                                 ' The time "00:01:23.45" is 1 min 23.45 s, which is 83,450 ms.
                                 ' The time string is padded to three decimals, and the label cuts
                                 ' it to tenths, giving "00:01:23.4".
                                 Receive(SOH & "RT" & STX & "00:01:23.45" & EOT)
                                 Dim message = client.WaitFor("runningtime")
                                 Assert.Equal(83450.0, CDbl(message("payload")("time")))
                                 Assert.Equal("00:01:23.450", CStr(message("payload")("timeString")))
                                 Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblEvbevelTime.Text) = "00:01:23.4", 1))
                             End Using
                         End Sub)
    End Sub

    <Fact>
    Public Sub FramesRaiseRunningTimesAndTriggersAndEscapesAreSkipped()
        ' The ESC sequence and the stray "x" between frames are skipped. The "@ F" frame's spaced
        ' body gives a running time padded to milliseconds. The TRIGGER body is split on
        ' semicolons into its nine fields, in order.
        Receive(ESC & "[2J" & vbCr & SOH & "@ F" & STX & "   00:01:23.45" & EOT & "x" & SOH & "RT" & STX & "00:02:00.000" & EOT &
                SOH & "TRIGGER" & STX & "12:00:00.000;3;-60;95;1;00:00:10.500;2;4;5" & EOT)

        Assert.Equal({"00:01:23.450", "00:02:00.000"}, times.ToArray())
        Dim trigger = Assert.Single(triggers)
        Assert.Equal({"12:00:00.000", "3", "-60", "95", "1", "00:00:10.500", "2", "4", "5"},
                     {trigger.sDayTime, trigger.sNode, trigger.sRSSI, trigger.sBattery, trigger.sResends, trigger.sTime, trigger.sLane, trigger.sRank, trigger.sLaps})
    End Sub

    <Fact>
    Public Sub MalformedFramesAreDroppedAndTheNextFrameIsParsed()
        ' Three malformed frames are sent: a trigger with only two fields, an RSSI frame with a
        ' non-numeric body, and an "@ F" frame whose body is not a time. None raises an event, and
        ' the valid RT frame after them is still parsed.
        Receive(SOH & "TRIGGER" & STX & "12:00:00.000;3" & EOT & SOH & "RSSI" & STX & "zz" & EOT & SOH & "@ F" & STX & "1" & EOT &
                SOH & "RT" & STX & "00:02:00.000" & EOT)
        Assert.Equal({"00:02:00.000"}, times.ToArray())
        Assert.Empty(triggers)
    End Sub

    <Fact>
    Public Sub NodeFramesNameTheNodeOnlyForEvbevel9()
        ' The settings are changed on the UI thread, and Finally restores them even if parsing
        ' throws.
        Try
            app.OnUi(Sub() ObneTra.My.Settings.EVBEVELType = 2)
            ' Under type 2, the digit before " F" in the header becomes the trigger's node. Under
            ' type 3 the node stays empty, and the trailing space in the body is tolerated.
            Receive(SOH & "4 F" & STX & "   00:00:12.34" & EOT)
            app.OnUi(Sub() ObneTra.My.Settings.EVBEVELType = 3)
            Receive(SOH & "4 F" & STX & "   00:00:56.78 " & EOT)
        Finally
            app.ResetSettings()
        End Try
        Assert.Equal({"4", ""}, triggers.Select(Function(t) t.sNode).ToArray())
        Assert.Equal({"00:00:12.340", "00:00:56.780"}, triggers.Select(Function(t) t.sTime).ToArray())
    End Sub

    <Fact>
    Public Sub FrameSplitOverTwoReadsIsParsedOnceItsEndArrives()
        ' Without EOT the frame stays buffered and nothing is raised until the second read
        ' completes it.
        Receive(SOH & "RT" & STX & "00:03")
        Assert.Empty(times)
        Receive(":00.000" & EOT)
        Assert.Equal({"00:03:00.000"}, times.ToArray())
    End Sub
End Class
