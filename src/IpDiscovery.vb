' Discovers peers on the local network over UDP. Pings are broadcast to port 9895 and answers to
' port 9896, each as an XML document framed between SOH and EOT characters. Each port has a
' listener that runs on background threads: each thread takes one datagram, passes its text to
' parseBuffer, and then starts a replacement thread while the matching listening flag stays True.
' A ping is answered through SendMyAddress only while Answering is True, and an answer raises
' NewRemoteIp with the sender's address and machine name. The send methods reuse a listener socket
' when its flag is set, and otherwise open a temporary socket and close it after sending.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class IpDiscovery
    Const udpPortPing = 9895
    Const udpPortAnswer = 9896

    Private ThreadReceiveAnswer As Thread
    Private ThreadReceivePing As Thread

    Private udpListenerPing As UdpClient
    Private udpListenerAnswer As UdpClient

    ''' <summary>
    ''' Receive writes the sender of each datagram into this endpoint. parseBuffer reads its Address
    ''' as the IP reported for an answer.
    ''' </summary>
    Private RemoteIpEndPointAnswer As New IPEndPoint(IPAddress.Broadcast, 0)
    Private RemoteIpEndPointPing As New IPEndPoint(IPAddress.Broadcast, 0)
    Private LocalIpEndPointAnswer As New IPEndPoint(IPAddress.Any, 0)
    Private LocalIpEndPointPing As New IPEndPoint(IPAddress.Any, 0)

    ''' <summary>
    ''' Serializes SendMyAddress, which may create, use and discard the shared answer socket while
    ''' it is called from a receive thread.
    ''' </summary>
    Private udpLockingObj As New Object

#Region "Events"

    Public Event NewRemoteIp(ByVal sender As Object, ByVal e As RemoteIpArgs)

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Frame delimiters set in the constructor. A message's XML is taken from between the first SOH
    ''' and the first EOT.
    ''' </summary>
    Private SOH As String, EOT As String
    Private _Answering As Boolean
    Private _ListeningPing As Boolean = False
    Private _ListeningAnswer As Boolean = False
    ''' <summary>
    ''' When False, received pings are still parsed but are not answered.
    ''' </summary>
    Public Property Answering As Boolean
        Get
            Return _Answering
        End Get
        Set(value As Boolean)
            _Answering = value
        End Set
    End Property
    Public ReadOnly Property ListeningPing As Boolean
        Get
            Return _ListeningPing
        End Get
    End Property
    Public ReadOnly Property ListeningAnswer As Boolean
        Get
            Return _ListeningAnswer
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
        SOH = ChrW(1)
        EOT = ChrW(4)

    End Sub
#End Region

#Region "Listener Core"
    ''' <summary>
    ''' Opens the shared ping socket on port 9895 with ReuseAddress, so that BroadcastPingRequest
    ''' and other sockets on the host can bind the same port.
    ''' </summary>
    Public Sub StartListeningPing()
        Try
            ' A socket left by an earlier call is closed before it is replaced.
            udpListenerPing?.Close()
            LocalIpEndPointPing = New IPEndPoint(IPAddress.Any, udpPortPing)
            udpListenerPing = New UdpClient()
            udpListenerPing.ExclusiveAddressUse = False
            udpListenerPing.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            ' BroadcastPingRequest sends its subnet broadcasts on this socket while it listens.
            udpListenerPing.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)

            ' If binding fails, the Catch closes the socket, leaves ListeningPing False and starts no
            ' thread.
            udpListenerPing.Client.Bind(LocalIpEndPointPing)

            ThreadReceivePing = New Thread(AddressOf ReceiveMessagesPing)
            ThreadReceivePing.IsBackground = True
            ' The flag is set before Start because the receive thread exits at once if it reads
            ' False.
            _ListeningPing = True
            ThreadReceivePing.Start()


        Catch ex As Exception
            udpListenerPing?.Close()
        End Try
    End Sub

    Public Sub StopListeningPing()
        ' Clearing the flag first means that when Close makes the pending Receive fail, the
        ' receive thread sees False and starts no replacement.
        _ListeningPing = False

        Try
            udpListenerPing.Close()
        Catch ex As Exception
            Console.WriteLine("Error when trying to close UDP connection: " + ex.Message)
        End Try

        Try
            ' Any exception from Abort is only logged, because the cleared flag and the closed
            ' socket already end the receive chain.
            ThreadReceivePing.Abort()
        Catch ex As Exception
            Console.WriteLine("Error when trying to close UDP thread: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up port 9896 the same way as the ping listener but without the Broadcast option. Any
    ''' failure is swallowed and leaves ListeningAnswer False.
    ''' </summary>
    Public Sub StartListeningAnswer()
        Try
            LocalIpEndPointAnswer = New IPEndPoint(IPAddress.Any, udpPortAnswer)
            udpListenerAnswer = New UdpClient()
            udpListenerAnswer.ExclusiveAddressUse = False
            udpListenerAnswer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)

            udpListenerAnswer.Client.Bind(LocalIpEndPointAnswer)

            ThreadReceiveAnswer = New Thread(AddressOf ReceiveMessagesAnswer)
            ThreadReceiveAnswer.IsBackground = True
            _ListeningAnswer = True
            ThreadReceiveAnswer.Start()

        Catch ex As Exception
        End Try
    End Sub


    Public Sub StopListeningAnswer()
        _ListeningAnswer = False

        Try
            udpListenerAnswer.Close()
        Catch ex As Exception
            Console.WriteLine("Error when trying to close UDP connection: " + ex.Message)
        End Try

        Try
            ThreadReceiveAnswer.Abort()
        Catch ex As Exception
            Console.WriteLine("Error when trying to close UDP thread: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles exactly one datagram per thread. The flag is checked again after Receive returns, so
    ''' data arriving during a stop is dropped, and any receive or parse exception is discarded.
    ''' </summary>
    Private Sub ReceiveMessagesPing()
        Try
            If Not ListeningPing Then Exit Sub
            Dim buf() As Byte = udpListenerPing.Receive(RemoteIpEndPointPing)
            If Not ListeningPing Then Exit Sub
            parseBuffer(Encoding.UTF8.GetString(buf))
        Catch ex As Exception
        End Try

        ' The chain continues by starting a new thread rather than looping here, so each datagram
        ' is fully handled before the next Receive.
        If ListeningPing Then
            NewInitializePing()
        End If
    End Sub

    Private Sub ReceiveMessagesAnswer()
        Try
            If Not ListeningAnswer Then Exit Sub

            Dim buf() As Byte = udpListenerAnswer.Receive(RemoteIpEndPointAnswer)
            If Not ListeningAnswer Then Exit Sub
            parseBuffer(Encoding.UTF8.GetString(buf))
        Catch ex As Exception
        End Try

        If ListeningAnswer Then
            NewInitializeAnswer()
        End If
    End Sub
#End Region

#Region "Messages"
    ''' <summary>
    ''' Sends the machine name inside a RalriviaPing element to the directed broadcast address of
    ''' each local IPv4 subnet on port 9895.
    ''' </summary>
    Public Sub BroadcastPingRequest()

        Dim doc As XmlDocument = New XmlDocument()
        Dim PingElement As XmlElement = doc.CreateElement("RalriviaPing")
        Dim NameElement As XmlElement = doc.CreateElement("Name")
        Dim NameText As XmlText = doc.CreateTextNode(System.Environment.MachineName)
        NameElement.AppendChild(NameText)
        PingElement.AppendChild(NameElement)
        doc.AppendChild(PingElement)

        Dim msg As String = SOH & doc.InnerXml & EOT

        ' Without a running ping listener, a temporary socket is opened here and closed at the
        ' end. Errors while opening it are ignored.
        If Not _ListeningPing Then
            Try
                LocalIpEndPointPing = New IPEndPoint(IPAddress.Any, udpPortPing)
                udpListenerPing = New UdpClient()
                udpListenerPing.ExclusiveAddressUse = False
                udpListenerPing.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                udpListenerPing.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
                udpListenerPing.Client.Bind(LocalIpEndPointPing)
            Catch ex As Exception
            End Try
        End If

        Try
            ' DNS supplies the host's IPv4 addresses and the interface list supplies each one's
            ' mask. An address matched by several unicast entries gets one send per match.
            For Each address As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList

                If address.AddressFamily = Sockets.AddressFamily.InterNetwork Then

                    For Each nic As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

                        For Each Information As Net.NetworkInformation.UnicastIPAddressInformation In nic.GetIPProperties.UnicastAddresses
                            If Information.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso address.Equals(Information.Address) Then


                                Dim broadcastAddr As IPAddress = GetBroadcastAddress(address, Information.IPv4Mask)

                                udpListenerPing.Send(Encoding.UTF8.GetBytes(msg), Encoding.UTF8.GetByteCount(msg), New IPEndPoint(broadcastAddr, udpPortPing))
                            End If
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
        End Try

        ' Only a socket opened by this call is closed, so a running listener keeps its socket.
        If Not _ListeningPing Then
            Try
                udpListenerPing.Close()
                udpListenerPing = Nothing
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Starts the next single-datagram receive for the ping chain without touching the listening
    ''' flag.
    ''' </summary>
    Private Sub NewInitializePing()
        ThreadReceivePing = New Thread(AddressOf ReceiveMessagesPing)
        ThreadReceivePing.IsBackground = True
        ThreadReceivePing.Start()
    End Sub

    Private Sub NewInitializeAnswer()
        ThreadReceiveAnswer = New Thread(AddressOf ReceiveMessagesAnswer)
        ThreadReceiveAnswer.IsBackground = True
        ThreadReceiveAnswer.Start()
    End Sub

    ''' <summary>
    ''' Dispatches on the XML root element name; unknown roots are ignored and all errors are
    ''' swallowed.
    ''' </summary>
    Private Sub parseBuffer(ByVal msg As String)
        Try


            Dim index_start As Integer = -1
            Dim index_end As Integer = -1

            Dim str_cmd As String

            index_start = msg.IndexOf(SOH)
            If index_start < 0 Then Exit Sub

            index_end = msg.IndexOf(EOT)

            ' Example: SOH at 0 and EOT at 40 give Substring(1, 39), the 39 characters in between.
            ' A missing EOT gives a negative length, and the Catch drops the message.
            str_cmd = msg.Substring(index_start + 1, index_end - index_start - 1)

            Dim doc As XmlDocument = New XmlDocument()
            ' With no resolver, LoadXml does not fetch external entities or DTDs.
            doc.XmlResolver = Nothing
            doc.LoadXml(str_cmd)

            Select Case doc.FirstChild.Name
                Case "RalriviaPing"
                    If _Answering Then
                        SendMyAddress()
                    End If
                Case "RalriviaAnswer"
                    Dim _MachinePath As XmlNode = doc.SelectSingleNode("/RalriviaAnswer/MachineName")

                    Dim args As New RemoteIpArgs()
                    ' The IP comes from the sender of the last datagram received on the answer
                    ' socket, not from the message body. A missing MachineName node makes
                    ' InnerText throw, so the event is not raised.
                    args.IP = RemoteIpEndPointAnswer.Address.ToString()
                    args.MachineName = _MachinePath.InnerText

                    RaiseEvent NewRemoteIp(Me, args)
            End Select

        Catch ex As Exception
        End Try

    End Sub

    Public Sub SendMyAddress()
        SyncLock udpLockingObj
            ' Without an answer listener, a temporary socket is created only for this send and
            ' discarded below.
            If Not _ListeningAnswer Then
                Try
                    LocalIpEndPointAnswer = New IPEndPoint(IPAddress.Any, udpPortAnswer)
                    udpListenerAnswer = New UdpClient()
                    udpListenerAnswer.ExclusiveAddressUse = False
                    udpListenerAnswer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)

                Catch ex As Exception
                End Try
            End If


            Dim doc As XmlDocument = New XmlDocument()
            Dim PingElement As XmlElement = doc.CreateElement("RalriviaAnswer")
            Dim NameElement As XmlElement = doc.CreateElement("MachineName")
            Dim NameText As XmlText = doc.CreateTextNode(System.Environment.MachineName)
            NameElement.AppendChild(NameText)
            PingElement.AppendChild(NameElement)
            doc.AppendChild(PingElement)

            Dim msg As String = SOH & doc.InnerXml & EOT

            Try
                udpListenerAnswer?.Send(Encoding.UTF8.GetBytes(msg), Encoding.UTF8.GetByteCount(msg), New IPEndPoint(IPAddress.Broadcast, udpPortAnswer))
            Catch ex As Exception
            End Try

            ' Closes only the temporary socket, first its underlying Socket and then the
            ' UdpClient, and clears the field.
            If Not _ListeningAnswer Then
                Try
                    udpListenerAnswer?.Client?.Close()
                Catch ex As Exception
                End Try
                Try
                    udpListenerAnswer?.Close()
                Catch ex As Exception
                End Try
                udpListenerAnswer = Nothing
            End If
        End SyncLock
    End Sub

    'get the broadcast address based on given inputs
    Private Function GetBroadcastAddress(ByVal address As IPAddress, ByVal subnetMask As IPAddress) As IPAddress
        ' Sets every host bit by ORing each address byte with the inverted mask byte. Example:
        ' address byte 10 with mask byte 0 gives 10 Or 255 = 255.
        Dim ipAdressBytes() As Byte = address.GetAddressBytes()
        Dim subnetMaskBytes() As Byte = subnetMask.GetAddressBytes()

        ' An IPv4 value paired with an IPv6 value has a different byte count and is rejected here.
        If Not ipAdressBytes.Length = subnetMaskBytes.Length Then
            Throw New ArgumentException("Lengths of IP address and subnet mask do not match.")
        End If

        Dim broadcastAddress(ipAdressBytes.Length - 1) As Byte
        For i As Integer = 0 To broadcastAddress.Length - 1
            broadcastAddress(i) = CType(ipAdressBytes(i) Or (subnetMaskBytes(i) Xor 255), Byte)
        Next
        Return New IPAddress(broadcastAddress)
    End Function

#End Region
End Class

#Region "Arguments classes"

''' <summary>
''' Event data for NewRemoteIp. IP is the sender's address as text, and MachineName is read from the
''' answer message.
''' </summary>
Public Class RemoteIpArgs
    Inherits EventArgs

    Public Property MachineName As String
    Public Property IP As String

End Class

#End Region
