''' <summary>
''' Builds the IPv4 packets, header included, that the packet monitor would hand PacketFilter.Entry.
''' </summary>
Public Module Packets
    ''' <summary>
    ''' This PC's address in the battlecraft network namespace (stubs/network).
    ''' </summary>
    Public Const Here As String = "10.77.0.2"

    Public Function IPv4(ByVal Protocol As Byte, ByVal Source As String, ByVal Destination As String, ByVal Body() As Byte) As StateObject
        Dim P As New List(Of Byte)({&H45, 0, (20 + Body.Length) >> 8, (20 + Body.Length) And &HFF, 0, 0, 0, 0, 64, Protocol, 0, 0})
        P.AddRange(IPAddress.Parse(Source).GetAddressBytes)
        P.AddRange(IPAddress.Parse(Destination).GetAddressBytes)
        P.AddRange(Body)
        Dim Monitor As New StateObject
        Monitor.buffer = P.ToArray
        Return Monitor
    End Function

    ''' <summary>
    ''' A TCP segment with a 20-byte header and Payload.
    ''' </summary>
    Public Function Tcp(ByVal Source As String, ByVal Destination As String, ByVal Payload() As Byte) As StateObject
        Dim Header() As Byte = {&H1A, &HB, &H17, &HE0, 0, 0, 0, 1, 0, 0, 0, 0, &H50, &H18, &H10, 0, 0, 0, 0, 0}
        Return IPv4(6, Source, Destination, Header.Concat(Payload).ToArray)
    End Function

    Public Function Tcp(ByVal Source As String, ByVal Destination As String, ByVal Text As String) As StateObject
        Return Tcp(Source, Destination, Text.Select(Function(C) CByte(AscW(C))).ToArray)
    End Function

    ''' <summary>
    ''' A UDP datagram with its checksum computed over the pseudo-header.
    ''' </summary>
    Public Function Udp(ByVal Source As String, ByVal Destination As String, ByVal SourcePort As Integer, ByVal DestinationPort As Integer, ByVal Payload() As Byte) As StateObject
        Dim Length As Integer = 8 + Payload.Length
        Dim U As New List(Of Byte)({SourcePort >> 8, SourcePort And &HFF, DestinationPort >> 8, DestinationPort And &HFF, Length >> 8, Length And &HFF, 0, 0})
        U.AddRange(Payload)
        Dim Sum As Integer = Checksum(Source, Destination, U.ToArray)
        U(6) = Sum >> 8 : U(7) = Sum And &HFF
        Return IPv4(17, Source, Destination, U.ToArray)
    End Function

    ''' <summary>
    ''' The UDP checksum of a header and payload between two addresses; 0 when it is right.
    ''' </summary>
    Public Function Checksum(ByVal Source As String, ByVal Destination As String, ByVal Datagram() As Byte) As Integer
        Dim Words As New List(Of Byte)(IPAddress.Parse(Source).GetAddressBytes)
        Words.AddRange(IPAddress.Parse(Destination).GetAddressBytes)
        Words.AddRange({0, 17, Datagram.Length >> 8, Datagram.Length And &HFF})
        Words.AddRange(Datagram)
        If Words.Count Mod 2 = 1 Then Words.Add(0)
        Dim Sum As Long = 0
        For I As Integer = 0 To Words.Count - 1 Step 2
            Sum += CInt(Words(I)) << 8 Or Words(I + 1)
        Next
        Do While Sum > &HFFFF
            Sum = (Sum And &HFFFF) + (Sum >> 16)
        Loop
        Return (Not Sum) And &HFFFF
    End Function

    ''' <summary>
    ''' A Warcraft III packet: 0xF7, its ID, its length, then Body.
    ''' </summary>
    Public Function WC3Packet(ByVal ID As Byte, ByVal Body() As Byte) As Byte()
        Return New Byte() {&HF7, ID, 4 + Body.Length, 0}.Concat(Body).ToArray
    End Function

    ''' <summary>
    ''' Receives one datagram within Seconds; Nothing when none comes.
    ''' </summary>
    Public Function Receive(ByVal Listener As UdpClient, Optional ByVal Seconds As Integer = 3) As Byte()
        Listener.Client.ReceiveTimeout = Seconds * 1000
        Try
            Return Listener.Receive(New IPEndPoint(IPAddress.Any, 0))
        Catch ex As SocketException
            Return Nothing
        End Try
    End Function
End Module
