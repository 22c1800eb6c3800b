' Receives JSON messages over a WebSocket connection and sends them by their "type" field to
' command, output or results handlers, which republish what they find through shared
' GlobalEventManager events and log entries. Output handling keeps the last rider, horse, start
' number and countdown flag on the instance between messages. It uses them to fill in blank start
' numbers and to raise a new-rider event only on change. The id of the latest output is kept so
' that a later results list yields only the matching entry. The EventArgs classes at the end carry
' the values raised.
Imports WebSocketSharp.Server
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Public Class AppRalriviaServiceClass
    Inherits WebSocketBehavior
    ''' <summary>
    ''' Id of the most recently parsed output; ParseResults raises an event only for the result
    ''' whose id equals it.
    ''' </summary>
    Private CurrentID As String = ""
    Public Event Trigger(sender As Object, e As TriggerEventArgs)

    ''' <summary>
    ''' State from the previous output message, compared against each new one to detect changes;
    ''' updated only at the end of ParseOutput.
    ''' </summary>
    Private oldCountdown As Boolean = False
    Private oldRider As String = ""
    Private oldHorse As String = ""
    Private oldStartNo As String = ""

    Protected Overrides Sub OnMessage(e As WebSocketSharp.MessageEventArgs)
        Try
            ' Deserializing to Object gives a late-bound JSON object; malformed JSON throws and is
            ' logged by the catch below, and types other than these three are ignored.
            Dim Info As Object = JsonConvert.DeserializeObject(Of Object)(e.Data)
            Select Case CStr(Info("type"))
                Case "cmd"
                    ilog.Info(e.Data)
                    ' The late-bound payload is converted to the handler's parameter type, so a
                    ' payload of the wrong JSON shape fails here and is logged.
                    ParseCmd(Info("payload"))
                Case "output"
                    ilog.Info(e.Data)
                    ParseOutput(Info("payload"), e.Data)
                Case "results"
                    ilog.Info(e.Data)
                    ' Results payloads must be a JSON array.
                    ParseResults(Info("payload"))
            End Select
        Catch ex As Exception
            ilog.Error("Parse Info Failed", ex)
        End Try
    End Sub

    Protected Overrides Sub OnClose(e As WebSocketSharp.CloseEventArgs)
        MyBase.OnClose(e)
    End Sub

    Protected Overrides Sub OnOpen()
        MyBase.OnOpen()
    End Sub

    Protected Overrides Sub OnError(e As WebSocketSharp.ErrorEventArgs)
        MyBase.OnError(e)
    End Sub

    Private Sub ParseCmd(item As JObject)
        Try
            ' A missing "cmd" gives Nothing, and only "trigger" does anything.
            Dim cmd As String = item("cmd")
            Select Case cmd
                Case "trigger"
                    ' Raised on the shared GlobalEventManager, not on this class's Trigger event.
                    GlobalEventManager.RaiseTriggerEvent(New TriggerEventArgs(item("node")))
            End Select
        Catch ex As Exception
            ilog.Error("Parse trigger Failed", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Each time an instance is constructed, a connected event is raised.
    ''' </summary>
    Sub New()
        GlobalEventManager.RaiseConnectedEvent(EventArgs.Empty)
    End Sub
    Private Sub ParseOutput(item As JObject, msg As String)
        Try
            Dim Output As OutputClass = item.ToObject(Of OutputClass)()
            Dim i As Integer = 0
            ' Listed fence-fault codes force running to False, for example "666"; other numbers
            ' such as "4", and non-numeric text, leave running as deserialized.
            If Integer.TryParse(Output.fenceFaults, i) Then
                Select Case i
                    Case 555, 666, 777
                        Output.running = False
                    Case 888, 889
                        Output.running = False
                    Case 998, 999
                        Output.running = False
                End Select
            End If


            ' A blank start number borrows the whole previous rider, horse and start number, so
            ' the change check below sees no change and raises no new-rider event.
            If String.IsNullOrWhiteSpace(Output.startNo) Then
                Output.startNo = oldStartNo
                Output.rider = oldRider
                Output.horse = oldHorse
            End If

            ' Any of the three fields differing triggers this, for example start number "12" then
            ' "13"; a blank rider suppresses the event and its two print lines.
            If oldRider <> Output.rider Or oldHorse <> Output.horse Or oldStartNo <> Output.startNo Then
                If Not String.IsNullOrWhiteSpace(Output.rider) Then
                    ilogTimekeeping.Info(String.Format("New rider: {0}, horse: {1}, start nr: {2}", Output.rider, Output.horse, Output.startNo))
                    GlobalEventManager.RaiseNewRiderEvent(New RiderEventArgs(Output.rider, Output.horse, Output.startNo))
                    Dim pargs As New PrintEventArgs
                    pargs.Message = $"Nr: {Output.startNo}, {Output.rider}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = Output.horse
                    GlobalEventManager.RaisePrintEvent(pargs)
                End If

            End If
            Dim rank As Integer = 0

            ' Results are reported only for a numeric rank other than 999. The printed start
            ' number, rider and horse come from the remembered state, which still holds the
            ' previous message's values.
            If Integer.TryParse(Output.rank, rank) AndAlso rank <> 999 Then
                Dim pargs As New PrintEventArgs

                ' A blank previousTime means a single-phase result. Otherwise previousTime is
                ' printed as phase 1 and time as phase 2.
                If String.IsNullOrWhiteSpace(Output.previousTime) Then
                    ilogTimekeeping.Info(String.Format("Results ({8}), {5}, {6}{7}Rank: {0}, Phase 1 Time: {1}, Faults: {2}, Fence faults: {3}, Time faults: {4}", rank, Output.time, Output.faults, Output.fenceFaults, Output.timeFaults, oldRider, oldHorse, Environment.NewLine, oldStartNo))

                    pargs.Message = "Summary result:"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"No: {oldStartNo} Rk: {Output.rank} Phase 1: {Output.time}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"Fence fault: {Output.fenceFaults}, Time fault: {Output.timeFaults}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"Total faults: {Output.faults}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    ' Each summary ends with two further print events that have no message set.
                    GlobalEventManager.RaisePrintEvent(New PrintEventArgs)
                    GlobalEventManager.RaisePrintEvent(New PrintEventArgs)
                Else
                    ilogTimekeeping.Info(String.Format("Results ({9}), {6}, {7}{8}Rank: {0}, Phase 2 Time: {1}, Phase 1 time: {5}, Faults: {2}, Fence faults: {3}, Time faults: {4}", rank, Output.time, Output.faults, Output.fenceFaults, Output.timeFaults, Output.previousTime, oldRider, oldHorse, Environment.NewLine, oldStartNo))
                    pargs.Message = "Summary result:"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"No: {oldStartNo} Rk: {Output.rank} Phase 1: {Output.previousTime}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"Phase 2: {Output.time}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"Fence fault: {Output.fenceFaults}, Time fault: {Output.timeFaults}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    pargs = New PrintEventArgs
                    pargs.Message = $"Total faults: {Output.faults}"
                    GlobalEventManager.RaisePrintEvent(pargs)
                    GlobalEventManager.RaisePrintEvent(New PrintEventArgs)
                    GlobalEventManager.RaisePrintEvent(New PrintEventArgs)
                End If
                ' Rank is sent as the parsed integer turned back to text, so "03" arrives as "3".
                GlobalEventManager.RaiseRiderConfirmedEvent(New RiderConfirmedEventArgs(CStr(rank), Output.time, Output.previousTime, Output.faults, Output.fenceFaults, Output.timeFaults))
            End If

            ' The activated node is only logged here; it reaches subscribers through the output
            ' event below.
            Select Case Output.nodeActivated
                Case "start"
                    ilogTimekeeping.Info("Start button activated")
                Case "finish_start"
                    ilogTimekeeping.Info("Start/Finish button activated")
                Case "finish"
                    ilogTimekeeping.Info("Finish button activated")
            End Select

            ' Logs only on a False-to-True transition of countDown, not on every message while
            ' counting.
            If oldCountdown <> Output.countDown And Output.countDown Then
                ilogTimekeeping.Info("Countdown started: " & Output.countDownValue)
            End If

            ' State is saved after all comparisons so that each message is compared with its
            ' predecessor. The start number is kept only when non-blank, which matters when the
            ' borrowed old value was blank too.
            oldCountdown = Output.countDown
            oldRider = Output.rider
            oldHorse = Output.horse
            If Not String.IsNullOrWhiteSpace(Output.startNo) Then
                oldStartNo = Output.startNo
            End If
            ' The raw message text travels with the parsed object.
            GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(Output, msg))
            ' Set last, so an exception earlier in this method leaves the previous id in place.
            CurrentID = Output.id
        Catch ex As Exception
            ilog.Error("Parse Output Failed", ex)
        End Try
    End Sub

    Private Sub ParseResults(item As JArray)
        Try
            ' Each element is cast to JObject, and a non-object element throws and ends the scan.
            Dim listChildren As List(Of JToken) = item.Children.ToList()
            For Each child As JObject In listChildren
                Dim idToken As JToken = Nothing
                child.TryGetValue("id", idToken)
                ' A child without an id leaves idToken Nothing, and the exception ends the whole
                ' scan.
                If idToken.ToString = CurrentID Then
                    Dim Res As ResultClass = child.ToObject(Of ResultClass)()
                    GlobalEventManager.RaiseResultEvent(New ResultEventArgs(Res))
                    ' Only the first matching entry is raised.
                    Exit For
                End If
            Next
        Catch ex As Exception
            ilog.Error("Parse Result Failed", ex)
        End Try

    End Sub
End Class

''' <summary>
''' Carries the node name taken from a trigger command.
''' </summary>
Public Class TriggerEventArgs
    Inherits EventArgs
    Public node As String
    Public Sub New(ByVal _node As String)
        node = _node
    End Sub
End Class

''' <summary>
''' Carries the parsed output together with the raw JSON it came from.
''' </summary>
Public Class OutputEventArgs
    Inherits EventArgs
    Public Output As OutputClass
    Private _msg As String = ""
    Public Sub New(ByVal _output As OutputClass, ByVal smsg As String)
        Output = _output
        _msg = smsg
    End Sub

    Public Property msg() As String
        Get
            Return _msg
        End Get
        Set(value As String)
            _msg = value
        End Set
    End Property
End Class

''' <summary>
''' Carries the results entry whose id matched the current output.
''' </summary>
Public Class ResultEventArgs
    Inherits EventArgs
    Public Result As ResultClass
    Public Sub New(ByVal _result As ResultClass)
        Result = _result
    End Sub
End Class
''' <summary>
''' Carries the rider, horse and start number raised when any of them changes.
''' </summary>
Public Class RiderEventArgs
    Inherits EventArgs
    Public Rider, Horse, StartNo As String

    Public Sub New(rider As String, Horse As String, StartNo As String)
        Me.Rider = rider
        Me.Horse = Horse
        Me.StartNo = StartNo
    End Sub
End Class
''' <summary>
''' Every value is text, passed on as received in the output message except rank, which was
''' normalized through integer parsing.
''' </summary>
Public Class RiderConfirmedEventArgs
    Inherits EventArgs
    Public Rank, Time, PreviousTime As String
    Public faults, fenceFaults, timeFaults As String
    Public Sub New(Rank As String, Time As String, PreviousTime As String, faults As String, fenceFaults As String, timeFaults As String)
        Me.Rank = Rank
        Me.Time = Time
        Me.PreviousTime = PreviousTime
        Me.faults = faults
        Me.fenceFaults = fenceFaults
        Me.timeFaults = timeFaults
    End Sub
End Class
