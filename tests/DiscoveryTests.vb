Imports System.Net
Imports System.Net.Sockets
Imports System.Text

<Collection("App")>
Public Class DiscoveryTests
    Private ReadOnly app As AppFixture

    Public Sub New(app As AppFixture)
        Me.app = app
    End Sub

    ''' <summary>
    ''' A socket that shares the port with the program's own, as the program binds it.
    ''' </summary>
    Private Shared Function Listen(port As Integer) As UdpClient
        Dim listener As New UdpClient
        listener.ExclusiveAddressUse = False
        listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Client.Bind(New IPEndPoint(IPAddress.Any, port))
        listener.Client.ReceiveTimeout = 5000
        Return listener
    End Function

    ''' <summary>
    ''' The answer is a broadcast: this runs in the private network namespace, where it loops back.
    ''' </summary>
    <Fact>
    Public Sub PingIsAnsweredWithTheMachineNameOnTheAnswerPort()
        Using listener = Listen(9896), sender As New UdpClient
            Dim ping = Encoding.UTF8.GetBytes(ChrW(1) & "<RalriviaPing><Name>tester</Name></RalriviaPing>" & ChrW(4))
            sender.Send(ping, ping.Length, New IPEndPoint(IPAddress.Loopback, 9895))
            Dim from As IPEndPoint = Nothing
            Dim answer = Encoding.UTF8.GetString(listener.Receive(from))
            Assert.Equal(ChrW(1) & $"<RalriviaAnswer><MachineName>{Environment.MachineName}</MachineName></RalriviaAnswer>" & ChrW(4), answer)
        End Using
    End Sub

    ''' <summary>
    ''' Sent on the listening socket to the subnet broadcast address of the loopback interface.
    ''' </summary>
    <Fact>
    Public Sub PingRequestGoesOutWhileThePingListenerRuns()
        Using listener = Listen(9895)
            Assert.True(app.Form.IpDiscoverer.ListeningPing)
            app.Form.IpDiscoverer.BroadcastPingRequest()
            Dim from As IPEndPoint = Nothing
            Dim ping = Encoding.UTF8.GetString(listener.Receive(from))
            Assert.Equal(ChrW(1) & $"<RalriviaPing><Name>{Environment.MachineName}</Name></RalriviaPing>" & ChrW(4), ping)
        End Using
    End Sub
End Class
