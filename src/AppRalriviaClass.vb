Imports System.IO
Imports Newtonsoft.Json
Imports ProtoBuf
Imports WebSocketSharp.Server

''' <summary>
''' The WebSocket server on port 21000: the timing web page on "/" and Sport-in-the-Box clients on
''' "/SITB". It keeps the last output that the page sent.
''' </summary>
Public Class AppRalriviaClass
    Private Const WebSocketPort As Integer = 21000
    Private server As WebSocketServer

    ''' <summary>
    ''' The time and countdown value that came with the last output, and when it arrived.
    ''' </summary>
    Private receivedTime As Double = 0
    Private receivedCountDown As Double = 0
    Private receivedAt As Date = Now

    Public Property Output As New OutputClass

    Public Sub New()
        AddHandler GlobalEventManager.Output, AddressOf HandleOutput
    End Sub

    ''' <summary>
    ''' Throws when the port is taken.
    ''' </summary>
    Public Sub StartWebSocket()
        server = New WebSocketServer(WebSocketPort)
        server.AddWebSocketService(Of AppRalriviaServiceClass)("/")
        server.AddWebSocketService(Of SportInTheBoxService)("/SITB")
        server.Start()
    End Sub

    Public ReadOnly Property ConnectionCount As Integer
        Get
            Return SessionCount("/")
        End Get
    End Property

    Public ReadOnly Property SITBConnectionCount As Integer
        Get
            Return SessionCount("/SITB")
        End Get
    End Property

    Private ReadOnly Property Running As Boolean
        Get
            Return server IsNot Nothing AndAlso server.IsListening
        End Get
    End Property

    Private Function SessionCount(path As String) As Integer
        If Not Running Then Return 0
        Return server.WebSocketServices(path).Sessions.Count
    End Function

    Private Sub HandleOutput(sender As Object, e As OutputEventArgs)
        receivedTime = e.Output.dTime
        receivedCountDown = e.Output.dcountDownValue
        receivedAt = Now
        Output = e.Output
    End Sub

    ''' <summary>
    ''' Moves the running time, or while counting down the countdown value, on by the seconds since
    ''' the output arrived.
    ''' </summary>
    Public Sub UpdateOutputTime()
        Dim current As OutputClass = Output
        Dim elapsed As Double = (Now - receivedAt).TotalSeconds
        If current.running Then
            current.dTime = receivedTime + elapsed
        ElseIf current.countDown Then
            current.dcountDownValue = receivedCountDown + elapsed
        End If
    End Sub

    Public Sub SendRunningTime(ms As Double, time As String)
        SendToPage("runningtime", New With {.time = ms, .timeString = time})
    End Sub

    Public Sub SendPulse(ms As Double, node As String, resends As Object, battery As Object, rssi As Object)
        SendToPage("pulse", New With {.time = ms, .node = node, .resends = resends, .battery = battery, .rssi = rssi})
    End Sub

    Private Sub SendToPage(type As String, payload As Object)
        If Not Running Then Return
        server.WebSocketServices("/").Sessions.Broadcast(JsonConvert.SerializeObject(New With {type, payload}))
    End Sub

    Public Sub SendSITBData(data As RalriviaSportInTheBoxData)
        If Not Running Then Return
        Using stream As New MemoryStream
            Serializer.Serialize(stream, data)
            server.WebSocketServices("/SITB").Sessions.Broadcast(stream.ToArray())
        End Using
    End Sub
End Class
