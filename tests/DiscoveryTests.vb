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
    ''' The answer is a broadcast: this runs in the private network namespace, where it loops back.
    ''' </summary>
    <Fact>
    Public Sub PingIsAnsweredWithTheMachineNameOnTheAnswerPort()
        Using listener As New UdpClient, sender As New UdpClient
            listener.ExclusiveAddressUse = False
            listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            listener.Client.Bind(New IPEndPoint(IPAddress.Any, 9896))
            listener.Client.ReceiveTimeout = 5000
            Dim ping = Encoding.UTF8.GetBytes(ChrW(1) & "<RalriviaPing><Name>tester</Name></RalriviaPing>" & ChrW(4))
            sender.Send(ping, ping.Length, New IPEndPoint(IPAddress.Loopback, 9895))
            Dim from As IPEndPoint = Nothing
            Dim answer = Encoding.UTF8.GetString(listener.Receive(from))
            Assert.Equal(ChrW(1) & $"<RalriviaAnswer><MachineName>{Environment.MachineName}</MachineName></RalriviaAnswer>" & ChrW(4), answer)
        End Using
    End Sub
End Class
