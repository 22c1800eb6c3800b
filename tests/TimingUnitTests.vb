Imports System.Reflection

''' <summary>
''' The EVBEVEL receive path short of the serial port: Mono never raises DataReceived, so the
''' frames go into the shared receive buffer and ParseBuffer runs, as DataReceived does.
''' </summary>
<Collection("App")>
Public Class TimingUnitTests
    Private ReadOnly app As AppFixture
    Private Const SOH As String = ChrW(1), STX As String = ChrW(2), EOT As String = ChrW(4), ESC As String = ChrW(27)
    Private Shared ReadOnly Buffer As FieldInfo = GetType(EVBEVELControllerClass).GetField("sDataBuffer", BindingFlags.NonPublic Or BindingFlags.Static)

    Public Sub New(app As AppFixture)
        Me.app = app
        Buffer.SetValue(Nothing, "")
    End Sub

    Private Shared Sub Receive(unit As EVBEVELControllerClass, data As String)
        Buffer.SetValue(Nothing, CStr(Buffer.GetValue(Nothing)) & data)
        GetType(EVBEVELControllerClass).GetMethod("ParseBuffer", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(unit, Nothing)
    End Sub

    <Fact>
    Public Sub RunningTimeFromTheUnitGoesToThePageAndTheTimeLabel()
        app.WithSettings(Sub() ObneTra.My.Settings.EVBEVELType = 1,
                         Sub()
                             Using client As New PageClient
                                 Receive(DirectCast(app.FormField("EVBEVELController"), EVBEVELControllerClass), SOH & "RT" & STX & "00:01:23.45" & EOT)
                                 Dim message = client.WaitFor("runningtime")
                                 Assert.Equal(83450.0, CDbl(message("payload")("time")))
                                 Assert.Equal("00:01:23.450", CStr(message("payload")("timeString")))
                                 Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblEvbevelTime.Text) = "00:01:23.4", 1))
                             End Using
                         End Sub)
    End Sub

    <Fact>
    Public Sub FramesRaiseRunningTimesAndTriggersAndEscapesAreSkipped()
        Dim unit As New EVBEVELControllerClass
        Dim times As New List(Of String)
        Dim triggers As New List(Of EVBEVELTriggerEventArgs)
        AddHandler unit.EVBEVELRunningTime, Sub(s, e) times.Add(e.sTime)
        AddHandler unit.EVBEVELTrigger, Sub(s, e) triggers.Add(e)

        Receive(unit, ESC & "[2J" & vbCr & SOH & "@ F" & STX & "   00:01:23.45" & EOT & "x" & SOH & "RT" & STX & "00:02:00.000" & EOT &
                SOH & "TRIGGER" & STX & "12:00:00.000;3;-60;95;1;00:00:10.500;2;4;5" & EOT)

        Assert.Equal({"00:01:23.450", "00:02:00.000"}, times.ToArray())
        Dim trigger = Assert.Single(triggers)
        Assert.Equal({"12:00:00.000", "3", "-60", "95", "1", "00:00:10.500", "2", "4", "5"},
                     {trigger.sDayTime, trigger.sNode, trigger.sRSSI, trigger.sBattery, trigger.sResends, trigger.sTime, trigger.sLane, trigger.sRank, trigger.sLaps})
    End Sub

    <Fact>
    Public Sub NodeFramesNameTheNodeOnlyForEvbevel9()
        Dim unit As New EVBEVELControllerClass
        Dim triggers As New List(Of EVBEVELTriggerEventArgs)
        AddHandler unit.EVBEVELTrigger, Sub(s, e) triggers.Add(e)
        Try
            ObneTra.My.Settings.EVBEVELType = 2
            Receive(unit, SOH & "4 F" & STX & "   00:00:12.34" & EOT)
            ObneTra.My.Settings.EVBEVELType = 3
            Receive(unit, SOH & "4 F" & STX & "   00:00:56.78 " & EOT)
        Finally
            app.ResetSettings()
        End Try
        Assert.Equal({"4", ""}, triggers.Select(Function(t) t.sNode).ToArray())
        Assert.Equal({"00:00:12.340", "00:00:56.780"}, triggers.Select(Function(t) t.sTime).ToArray())
    End Sub

    <Fact>
    Public Sub FrameSplitOverTwoReadsIsParsedOnceItsEndArrives()
        Dim unit As New EVBEVELControllerClass
        Dim times As New List(Of String)
        AddHandler unit.EVBEVELRunningTime, Sub(s, e) times.Add(e.sTime)
        Receive(unit, SOH & "RT" & STX & "00:03")
        Assert.Empty(times)
        Receive(unit, ":00.000" & EOT)
        Assert.Equal({"00:03:00.000"}, times.ToArray())
    End Sub
End Class
