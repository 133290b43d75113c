Imports System.Net
Imports System.Net.Sockets

Public Class Packet

    ''' <summary>
    ''' The offset in an IPv4 packet where the part after the named header starts.
    ''' </summary>
    Public Shared Function HeaderLength(ByRef rawByte() As Byte, ByVal Header As HeaderType) As Byte
        ' The low nibble of byte 0 is the IP header length in 32-bit words.
        Dim Length As Integer = (rawByte(0) And &HF) * 4
        If Header = HeaderType.TCP Then
            ' The high nibble of byte 12 of the TCP header is its length in 32-bit words.
            Length += (rawByte(Length + 12) >> 4) * 4
        ElseIf Header = HeaderType.UDP Then
            Length += 8
        End If
        Return Length
    End Function

    ''' <summary>
    ''' Sends a UDP header and its payload to RemoteIP, from LocalPort to RemotePort: as built on a
    ''' raw socket, or else the payload on a datagram socket bound to LocalPort.
    ''' </summary>
    Public Shared Sub SendRaw(ByRef udp() As Byte, ByRef RemoteIP() As Byte, ByRef LocalPort As UInt16, ByRef RemotePort As UInt16)
        Dim EP As New IPEndPoint(New IPAddress(RemoteIP), RemotePort)
        Try
            Using s As New Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Udp)
                s.SendTo(udp, EP)
            End Using
        Catch ex As Exception
            Using s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                s.Bind(New IPEndPoint(IPAddress.Any, LocalPort))
                s.SendTo(udp, 8, udp.Length - 8, SocketFlags.None, EP)
            End Using
        End Try
        Consts.WORK_PACKETSENDER = True
    End Sub

    ''' <summary>
    ''' Sends one datagram and returns the socket, on which the answer can be read.
    ''' </summary>
    Public Shared Function SendUDP(ByVal data() As Byte, ByVal host As String, ByVal port As Integer) As Socket
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        s.SendTo(data, New IPEndPoint(Socks.IsIPValid(host), port))
        Return s
    End Function

End Class
