Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class UdpBroadcaster

    ' Rego State
    Dim LocalIpEndPointRego As New IPEndPoint(IPAddress.Any, 0)
    Private Const RegoPort As Integer = 3775

    Dim BroadcastLock As New Object
    Dim broadcastAddresses As New List(Of IPAddress)

#Region "Public Functions"

    Public Sub PopulateBroadcastAddresses()
        Try
            ' Get all local IP addresses
            SyncLock BroadcastLock
                broadcastAddresses.Clear()
                ' Each host-name address is matched against every interface's unicast addresses to
                ' find its mask, so an address found more than once adds one entry per match.
                For Each LoopIP In Dns.GetHostEntry(Dns.GetHostName()).AddressList
                    ' Make sure we only consider IPv4 addresses
                    If LoopIP.AddressFamily = AddressFamily.InterNetwork Then

                        For Each NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                            For Each UnicastAddressPiece In NetworkInterface.GetIPProperties().UnicastAddresses
                                If UnicastAddressPiece.Address.AddressFamily = AddressFamily.InterNetwork Then
                                    If LoopIP.Equals(UnicastAddressPiece.Address) Then
                                        Try
                                            ' Only this address is skipped if its mask cannot be
                                            ' used, and the remaining addresses are still
                                            ' collected.
                                            broadcastAddresses.Add(GetBroadcastAddress(LoopIP, UnicastAddressPiece.IPv4Mask))
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            End SyncLock

        Catch ex As Exception
        End Try
    End Sub

    Private Function GetBroadcastAddress(ByVal address As IPAddress, ByVal subnetMask As IPAddress) As IPAddress

        Dim ipAdressBytes As Byte() = address.GetAddressBytes()
        Dim subnetMaskBytes As Byte() = subnetMask.GetAddressBytes()

        ' The caller's per-address Try absorbs this exception.
        If ipAdressBytes.Length <> subnetMaskBytes.Length Then
            Throw New ArgumentException("Lengths of IP address and subnet mask do not match.")
        End If

        Dim broadcastAddress As Byte() = New Byte(ipAdressBytes.Length - 1) {}
        For i As Integer = 0 To broadcastAddress.Length - 1
            broadcastAddress(i) = CByte(ipAdressBytes(i) Or (subnetMaskBytes(i) Xor 255))
        Next

        Return New IPAddress(broadcastAddress)
    End Function

    Public Sub SendRegoRunningTime(ByVal data As String)

        Try
            ' A new socket is created for each call. Broadcast must be enabled before sending, or
            ' the OS rejects broadcast destinations.
            Dim UdpClientRego = New Sockets.UdpClient
            UdpClientRego.ExclusiveAddressUse = False
            UdpClientRego.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            UdpClientRego.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
            UdpClientRego.Client.Bind(LocalIpEndPointRego)

            SyncLock BroadcastLock
                For Each Address In broadcastAddresses
                    Try
                        UdpClientRego.Send(Encoding.UTF8.GetBytes(data), Encoding.UTF8.GetByteCount(data), New IPEndPoint(Address, RegoPort))
                    Catch ex As Exception
                    End Try
                Next

                Try
                    ' This send happens even when the list is empty.
                    UdpClientRego.Send(Encoding.UTF8.GetBytes(data), Encoding.UTF8.GetByteCount(data), New IPEndPoint(IPAddress.Broadcast, RegoPort))
                Catch ex As Exception
                End Try
            End SyncLock

            UdpClientRego.Close()

        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
