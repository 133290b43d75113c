' A plain stand-in for Warcraft III hosting a LAN game on this PC. It listens on UDP
' 127.0.0.1:6112 and answers each search-game request (0xF7 0x2F) with the game-information
' packet (0xF7 0x30) of its one game: its game name, and a stat string naming its map path,
' encoded in the masked form the game uses.
Public Class WC3Game
    Public GameName As String = "BattleCraft LAN game"
    Public MapPath As String = "Maps\Download\(2)BootyBay.w3m"
    Public HostName As String = "host"
    Public Answered As Integer = 0
    Private Udp As UdpClient

    Public Sub Start()
        Udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 6112))
        Dim T As New Threading.Thread(AddressOf Serve)
        T.IsBackground = True
        T.Start()
    End Sub

    Public Sub [Stop]()
        Udp.Close()
    End Sub

    Private Sub Serve()
        Try
            Do
                Dim From As New IPEndPoint(IPAddress.Any, 0)
                Dim Request() As Byte = Udp.Receive(From)
                If Request.Length >= 16 AndAlso Request(0) = &HF7 AndAlso Request(1) = &H2F Then
                    Dim Reply() As Byte = GameInfo(Request)
                    Udp.Send(Reply, Reply.Length, From)
                    Answered += 1
                    Console.WriteLine("WC3: answered " & From.ToString & " with " & GameName)
                End If
            Loop
        Catch ex As Exception
            ' closed
        End Try
    End Sub

    ''' <summary>
    ''' The game information: product and version as asked, host counter, entry key, game name,
    ''' empty password, encoded stat string, slots, game type, open slots, uptime and port.
    ''' </summary>
    Public Function GameInfo(ByVal Request() As Byte) As Byte()
        Dim P As New List(Of Byte)({&HF7, &H30, 0, 0})
        P.AddRange(New ArraySegment(Of Byte)(Request, 4, 8))
        P.AddRange(BitConverter.GetBytes(1))
        P.AddRange(BitConverter.GetBytes(0))
        P.AddRange(Encoding.UTF8.GetBytes(GameName)) : P.Add(0)
        P.Add(0)
        P.AddRange(Encode(StatString())) : P.Add(0)
        For Each Value As Integer In {12, 1, 1, 11, 0}
            P.AddRange(BitConverter.GetBytes(Value))
        Next
        P.AddRange({&HE0, &H17})
        P(2) = P.Count And &HFF : P(3) = P.Count >> 8
        Return P.ToArray
    End Function

    ''' <summary>
    ''' Game flags, a zero byte, map width and height, map checksum, then map path and host name.
    ''' </summary>
    Private Function StatString() As Byte()
        Dim S As New List(Of Byte)({2, &H48, 6, 0, 0, &H74, 0, &H74, 0, &H12, &H34, &H56, &H78})
        S.AddRange(Encoding.UTF8.GetBytes(MapPath)) : S.Add(0)
        S.AddRange(Encoding.UTF8.GetBytes(HostName)) : S.Add(0)
        S.Add(0)
        Return S.ToArray
    End Function

    ''' <summary>
    ''' Each group of up to seven bytes is led by a mask byte: an odd byte is kept and sets its bit
    ''' (bit 1 for the first), an even byte is sent one higher, so no zero is sent.
    ''' </summary>
    Public Shared Function Encode(ByVal Data() As Byte) As Byte()
        Dim Output As New List(Of Byte)
        For Start As Integer = 0 To Data.Length - 1 Step 7
            Dim Mask As Byte = 1
            Dim Group As New List(Of Byte)
            For k As Integer = 0 To System.Math.Min(6, Data.Length - 1 - Start)
                Dim B As Byte = Data(Start + k)
                If B Mod 2 = 0 Then
                    Group.Add(B + 1)
                Else
                    Group.Add(B)
                    Mask = Mask Or (1 << (k + 1))
                End If
            Next
            Output.Add(Mask)
            Output.AddRange(Group)
        Next
        Return Output.ToArray
    End Function
End Class
