Imports System.Collections.Concurrent
Imports System.IO
Imports Newtonsoft.Json
Imports ProtoBuf

<Collection("App")>
Public Class WebPageTests
    ''' <summary>
    ''' This is the same shared app fixture as the other "App" tests, so these tests do not run in
    ''' parallel with them.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(app As AppFixture)
        Me.app = app
    End Sub

    ''' <summary>
    ''' The payload is wrapped in the envelope the page sends, {"type":"output","payload":…}, with
    ''' the payload serialized as given.
    ''' </summary>
    Private Shared Function OutputMessage(output As Object) As String
        Return JsonConvert.SerializeObject(New With {.type = "output", .payload = output})
    End Function

    ''' <summary>
    ''' Keeps the outputs raised while it is in use.
    ''' </summary>
    Private Class RaisedOutputs
        Implements IDisposable
        ''' <summary>
        ''' Outputs can be raised on server threads other than the test's thread, hence the
        ''' concurrent queue. It also enumerates in arrival order, which later assertions rely on.
        ''' </summary>
        Public ReadOnly Items As New ConcurrentQueue(Of OutputClass)
        ''' <summary>
        ''' The delegate is kept in a field so that RemoveHandler receives the same instance that
        ''' was added. A fresh lambda would not match and would leave the handler attached.
        ''' </summary>
        Private ReadOnly handler As GlobalEventHandler.GlobalEventMangerClass.OutputEventHandler = Sub(s, e) Items.Enqueue(e.Output)

        Public Sub New()
            AddHandler GlobalEventManager.Output, handler
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler GlobalEventManager.Output, handler
        End Sub
    End Class

    <Fact>
    Public Sub StatusLabelCountsClientsAndTheLastOneLeavingSwitchesTheBoardToDaytime()
        ' The board is switched online first, so that the last client leaving can be seen to
        ' switch it to Daytime.
        app.OnUi(Sub() app.Form.chkSCBOnline.Checked = True)
        Using client As New PageClient
            ' The label counts connected page clients and pluralizes "client" beyond one.
            Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblRalriviaStatus.Text) = "Connected (1 client)"))
            Using second As New PageClient
                Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblRalriviaStatus.Text) = "Connected (2 clients)"))
            End Using
        End Using
        ' Both Using blocks have closed their clients, so the label must fall back to
        ' "Disconnected" and Daytime must be checked.
        Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblRalriviaStatus.Text) = "Disconnected"))
        Assert.True(app.OnUi(Function() app.Form.chkSCBDaytime.Checked))
    End Sub

    <Fact>
    Public Sub ComputerModeSendsTheTimeOfDayAsRunningTime()
        ' With no timing unit configured, the server sends the time of day, in milliseconds since
        ' midnight, as the running time. The 2000 ms window allows for the delay before the
        ' message is read.
        Using client As New PageClient
            Dim message = client.WaitFor("runningtime")
            Dim timeOfDay = Now.TimeOfDay
            Assert.InRange(CDbl(message("payload")("time")), timeOfDay.TotalMilliseconds - 2000, timeOfDay.TotalMilliseconds)
            Assert.Matches("^\d\d:\d\d:\d\d\.\d\d\d$", CStr(message("payload")("timeString")))
        End Using
        ' The label shows the same clock to tenths of a second, for example "14:03:07.2", and must
        ' lie within the last two seconds.
        Dim shown = TimeSpan.ParseExact(app.OnUi(Function() app.Form.lblEvbevelTime.Text), "hh\:mm\:ss\.f", Nothing)
        Assert.InRange(shown, Now.TimeOfDay - TimeSpan.FromSeconds(2), Now.TimeOfDay)
    End Sub

    <Fact>
    Public Sub TriggerInComputerModeComesBackAsAPulseAndIsLogged()
        ' A unique node name keeps the log assertion from matching lines written by earlier runs.
        Dim node = AppFixture.Unique("node")
        Using client As New PageClient
            ' The anonymous member takes its name from the variable, so the payload is
            ' {"cmd":"trigger","node":…}.
            client.Send(JsonConvert.SerializeObject(New With {.type = "cmd", .payload = New With {.cmd = "trigger", node}}))
            Dim pulse = client.WaitFor("pulse")
            Assert.Equal(node, CStr(pulse("payload")("node")))
            Assert.InRange(CDbl(pulse("payload")("time")), Now.TimeOfDay.TotalMilliseconds - 2000, Now.TimeOfDay.TotalMilliseconds)
        End Using
        Assert.Contains("Trigger from Ralrivia web page, Node: " & node, AppFixture.ReadLog("Timekeeping.log"))
    End Sub

    <Fact>
    Public Sub OutputGivesTimekeepingLinesAndOnlineRows()
        Dim rider = AppFixture.Unique("Rider")
        ' Black is set first so that the change to Online, caused by the incoming output, can be
        ' observed.
        app.OnUi(Sub() app.Form.chkSCBBlack.Checked = True)
        Using client As New PageClient
            client.Send(OutputMessage(New With {.startNo = "12", rider, .horse = "Horse", .running = True, .time = "1.00"}))
            Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.chkSCBOnline.Checked)))
            app.BoardRows()
            ' The stopped output right-aligns start number 12 in row 1, giving " 12   61.37 ", and
            ' puts rank 3 and 4 faults in row 2.
            client.Send(OutputMessage(New With {.startNo = "12", rider, .horse = "Horse", .running = False, .time = "61.37", .faults = "4", .totalFaults = "4", .fenceFaults = "4", .timeFaults = "0", .rank = "3"}))
            Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblSCBRow1.Text) = " 12   61.37 "))
            Assert.Equal("  3       4", app.OnUi(Function() app.Form.lblSCBRow2.Text))
        End Using
        Dim log = AppFixture.ReadLog("Timekeeping.log")
        Assert.Contains($"New rider: {rider}, horse: Horse, start nr: 12", log)
        ' The results entry spans two log lines, joined by the platform newline.
        Assert.Contains($"Results (12), {rider}, Horse{Environment.NewLine}Rank: 3, Phase 1 Time: 61.37, Faults: 4, Fence faults: 4, Time faults: 0", log)
    End Sub

    <Fact>
    Public Sub ResultsRaiseOnlyTheEntryOfTheCurrentOutput()
        ' The unique id ties the expected results to this test's output only.
        Dim id = AppFixture.Unique("id")
        Dim raised As New ConcurrentQueue(Of ResultClass)
        Dim handler As GlobalEventHandler.GlobalEventMangerClass.ResultEventHandler = Sub(s, e) raised.Enqueue(e.Result)
        AddHandler GlobalEventManager.Result, handler
        Try
            Using client As New PageClient
                ' This output makes its id the current one. Results are then filtered against it.
                client.Send(OutputMessage(New With {id, .startNo = "1", .rider = "A"}))
                ' Only the entry whose id matches the current output is raised, so "First" is
                ' raised and "Other" is not.
                client.Send(JsonConvert.SerializeObject(New With {.type = "results", .payload = {New With {.id = "other", .rider_name = "Other"}, New With {id, .rider_name = "First"}}}))
                ' A results list with no matching entry raises nothing.
                client.Send(JsonConvert.SerializeObject(New With {.type = "results", .payload = {New With {.id = "other", .rider_name = "Other"}}}))
                client.Send(JsonConvert.SerializeObject(New With {.type = "results", .payload = {New With {id, .rider_name = "Second"}}}))
                ' The wait accepts two or more raised results. The exact comparison afterwards
                ' proves that no "Other" entry slipped in.
                Assert.True(AppFixture.WaitUntil(Function() raised.Count >= 2))
            End Using
            Assert.Equal({"First", "Second"}, raised.Select(Function(r) r.rider_name).ToArray())
        Finally
            RemoveHandler GlobalEventManager.Result, handler
        End Try
    End Sub

    <Fact>
    Public Sub SportInTheBoxClientsGetTheCurrentOutputAsProtobuf()
        ' With EnableSITB2 on, clients on the "/SITB" path receive binary protobuf frames instead
        ' of JSON.
        app.WithSettings(Sub() ObneTra.My.Settings.EnableSITB2 = True,
                         Sub()
                             Using client As New PageClient("/SITB")
                                 Dim rider = AppFixture.Unique("Rider")
                                 app.RaiseOutput(New OutputClass With {.startNo = "1234", .rider = rider, .horse = "Horse", .time = "61.37", .totalFaults = "4", .rank = "3"})
                                 Dim data As RalriviaSportInTheBoxData = Nothing
                                 ' The loop drains every queued frame and keeps the newest, until
                                 ' one carries this rider. Earlier frames may still describe a
                                 ' previous output.
                                 Assert.True(AppFixture.WaitUntil(Function()
                                                                      Dim bytes As Byte() = Nothing
                                                                      While client.Binaries.TryDequeue(bytes)
                                                                          data = Serializer.Deserialize(Of RalriviaSportInTheBoxData)(New MemoryStream(bytes))
                                                                      End While
                                                                      Return data?.RiderName = rider
                                                                  End Function))
                                 ' The bib keeps only the last three characters of the start
                                 ' number, so "1234" becomes "234".
                                 Assert.Equal({"Horse", "234", "3", "61.37", "4"}, {data.HorseName, data.Bib, data.Rank, data.Time, data.Faults})
                                 Assert.Contains($"rider=""{rider}"" horse=""Horse"" bib=""234""", data.XmlData)
                                 Assert.True(AppFixture.WaitUntil(Function() app.OnUi(Function() app.Form.lblSITBStatus.Text) = "SIB Connected (1 client)"))
                             End Using
                         End Sub)
    End Sub

    <Fact>
    Public Sub FenceFaultCodesStopTheRunningTime()
        Using raised As New RaisedOutputs, client As New PageClient
            ' Fence-fault codes 555 through 999 force running to False even though each message
            ' says True. An ordinary count of "4" leaves the output running.
            For Each code In {"555", "666", "777", "888", "889", "998", "999", "4"}
                client.Send(OutputMessage(New With {.startNo = "5", .rider = "A", .running = True, .fenceFaults = code}))
            Next
            Assert.True(AppFixture.WaitUntil(Function() raised.Items.Count = 8))
            ' One output is raised per message, and the queue preserves the send order.
            Assert.Equal({False, False, False, False, False, False, False, True}, raised.Items.Select(Function(o) o.running).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub BlankStartNumberKeepsTheLastRider()
        Dim rider = AppFixture.Unique("Rider")
        Dim other = AppFixture.Unique("Other")
        Using raised As New RaisedOutputs, client As New PageClient
            client.Send(OutputMessage(New With {.startNo = "7", rider, .horse = "Horse"}))
            ' An output with a blank start number is raised with the previous rider's start
            ' number, rider and horse. The other rider never reaches the log.
            client.Send(OutputMessage(New With {.startNo = "", .rider = other, .horse = "Other horse"}))
            Assert.True(AppFixture.WaitUntil(Function() raised.Items.Count = 2))
            Dim kept = raised.Items.Last()
            Assert.Equal({"7", rider, "Horse"}, {kept.startNo, kept.rider, kept.horse})
        End Using
        ' The rider is logged as new once, not again for the blank-number output.
        Assert.Equal(1, AppFixture.CountInLog("Timekeeping.log", "New rider: " & rider))
        Assert.DoesNotContain(other, AppFixture.ReadLog("Timekeeping.log"))
    End Sub

    <Fact>
    Public Sub RankOf999GivesNoSummary()
        Dim ranks As New ConcurrentQueue(Of String)
        Dim handler As GlobalEventHandler.GlobalEventMangerClass.RiderConfirmedEventHandler = Sub(s, e) ranks.Enqueue(e.Rank)
        AddHandler GlobalEventManager.RiderConfirmed, handler
        Try
            Using client As New PageClient
                ' A rank of "999" raises no RiderConfirmed event. A rank of "02" is confirmed as
                ' "2", without the leading zero.
                client.Send(OutputMessage(New With {.startNo = "8", .rank = "999"}))
                client.Send(OutputMessage(New With {.startNo = "8", .rank = "02"}))
                ' The test waits for at least one event, then asserts exactly one, which shows
                ' that rank 999 raised none.
                Assert.True(AppFixture.WaitUntil(Function() ranks.Count >= 1))
            End Using
            Assert.Equal({"2"}, ranks.ToArray())
        Finally
            RemoveHandler GlobalEventManager.RiderConfirmed, handler
        End Try
    End Sub

    <Fact>
    Public Sub MalformedJsonIsLoggedAndRaisesNothing()
        ' The error log accumulates across tests, so the test measures the increase from this
        ' count.
        Dim before = AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", "Parse Info Failed")
        Using raised As New RaisedOutputs, client As New PageClient
            ' The truncated JSON cannot be parsed. It adds one "Parse Info Failed" line, and the
            ' valid message after it is still handled.
            client.Send("{""type"":""output"",""payload"":{""startNo"":")
            client.Send(OutputMessage(New With {.startNo = "9"}))
            Assert.True(AppFixture.WaitUntil(Function() raised.Items.Count >= 1))
            Assert.Equal({"9"}, raised.Items.Select(Function(o) o.startNo).ToArray())
        End Using
        Assert.Equal(before + 1, AppFixture.CountInLog("RalriviaEVBEVELConnectorError.log", "Parse Info Failed"))
    End Sub

    <Fact>
    Public Sub UpdateOutputTimeMovesTheRunningTimeOrTheCountdownOn()
        ' A separate server instance picks up the raised outputs as its current Output,
        ' independent of the form's server.
        Dim server As New AppRalriviaClass
        ' A running time of 10.00 plus the 300 ms sleep should read about 10.3. The lower bound of
        ' 10.25 allows for timer slack.
        GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(New OutputClass With {.running = True, .time = "10.00"}, ""))
        Threading.Thread.Sleep(300)
        server.UpdateOutputTime()
        Assert.InRange(server.Output.dTime, 10.25, 11)

        ' A countdown from -45.00 moves toward zero by the elapsed time, about -44.7, while the
        ' stored time stays at 3.
        GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(New OutputClass With {.countDown = True, .countDownValue = "-45.00", .time = "3.00"}, ""))
        Threading.Thread.Sleep(300)
        server.UpdateOutputTime()
        Assert.InRange(server.Output.dcountDownValue, -44.75, -44)
        Assert.Equal(3, server.Output.dTime)

        ' When neither running nor countdown is set, UpdateOutputTime leaves both values as
        ' raised.
        GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(New OutputClass With {.countDownValue = "-45.00", .time = "3.00"}, ""))
        Threading.Thread.Sleep(300)
        server.UpdateOutputTime()
        Assert.Equal({3.0, -45.0}, {server.Output.dTime, server.Output.dcountDownValue})
    End Sub
End Class
