' Recognises packets that start with &HF7 and whose third byte matches their length, and reports
' game events to IRC. Join packets give a player name, which is paired with the sender's IRC nick.
' Search packets start a chain of delayed callbacks that query the local VFM port 6112 and, once
' it replies, forward the original packet again. Creation announcements send a version-patched
' query, then decode the map path from the reply. State between callbacks travels only as the
' AsyncState object, either Carrier or DataStructure.
Imports System.Windows.Forms
Imports System.Net.Sockets

Public Class WC3


    ''' <summary>
    ''' The nick comes from the sender's address and the name from the packet itself; both go to
    ''' IRC_SendMsg.PlayerJoined.
    ''' </summary>
    Public Shared Sub GrabJoinPacket(ByRef rawByte() As Byte, ByRef RemoteIP() As Byte)
        Dim IRCName As String = IP_Collection.IP2Nick.GetNick(RemoteIP)
        Dim WC3Name As String = GrabWC3Name(rawByte)

        IRC_SendMsg.PlayerJoined(WC3Name, IRCName, APP.IRC.P)
    End Sub


    Private Shared Function GrabWC3Name(ByRef data() As Byte) As String
        Dim Count As Integer

        ' The name runs from offset 19 up to the first zero byte or the end of the packet, and is
        ' read as UTF-8. Example: bytes "A", "b", 0 at offset 19 give "Ab".
        If data.Length < 19 Then Return ""

        Dim Buff As New List(Of Byte)

        For Count = 19 To data.Length - 1
            If data(Count) = 0 Then
                Exit For
            End If
            Buff.Add(data(Count))
        Next

        Return Math.Byte2Str(Buff.ToArray, "utf-8")
    End Function


    ''' <summary>
    ''' Type defaults to Nothing, which is 0 for a Byte, so 0 accepts any value of byte 1. Example:
    ''' a 40-byte packet needs rawByte(2) = 40, so only packets of 255 bytes or fewer can match.
    ''' </summary>
    Public Shared Function IsWC3Packet(ByRef rawByte() As Byte, Optional ByRef Type As Byte = Nothing) As Boolean
        If rawByte.Length < 3 Then Return False
        If rawByte(0) = &HF7 AndAlso _
           rawByte(2) = rawByte.Length AndAlso (Type = Nothing Or rawByte(1) = Type) Then
            Return True
        End If
        Return False
    End Function

    Public Class SearchGame
        Private Structure Carrier
            Public rawByte() As Byte
            Public RemotePort, LocalPort As UShort
        End Structure

        ''' <summary>
        ''' The arguments are boxed into a Carrier so that AsyncSleep can hand them to Awake after
        ''' 1500 ms, and Awake then calls AmISearching.
        ''' </summary>
        Public Shared Sub Raise(ByRef rawByte() As Byte, ByRef LocalPort As UShort, ByRef RemotePort As UShort)
            Dim Search As New Carrier : With Search
                .rawByte = rawByte : .RemotePort = RemotePort : .LocalPort = LocalPort
            End With

            Sleep.AsyncSleep(1500, Search, AddressOf Awake)
        End Sub

        Private Shared Sub Awake(ByVal ar As IAsyncResult)
            Dim Search As Carrier = ar.AsyncState

            AmISearching(Search.rawByte, Search.LocalPort, Search.RemotePort)
        End Sub

    End Class


    Public Class AnnounceCreation
        Public Shared Sub Raise(ByRef version As Byte)
            Dim data(), RawByte() As Byte
            Dim Sock As Socket
            Dim RecvLen As Integer

            data = My.Resources.TellMeGamename
            ' The resource packet is patched at offset 8 with the caller's version before it goes
            ' to local port 6112.
            data(8) = version

            Sock = Packet.SendUDP(data, "127.0.0.1", 6112) 'Raise VFM Trap 
            ' It waits at most one second for a reply. A timeout or any failure falls into the
            ' empty Catch, and Finally closes the socket either way.
            Sock.ReceiveTimeout = 1000


            'Check Infos
            ReDim RawByte(65534)
            Try
                RecvLen = Sock.Receive(RawByte, RawByte.Length, 0) 'Receive FW's reply
                ' Trimming to the received length makes GrabMap's UBound bound follow the real
                ' reply.
                ReDim Preserve RawByte(RecvLen - 1)

                IRC_SendMsg.GetMapPath(System.IO.Path.GetFileName(GrabMap(RawByte)), APP.IRC.P)
            Catch ex As Exception
            Finally
                Sock.Close()
            End Try
        End Sub
    End Class


    ' 要求 VFM 转发所有对手已创建房间的数据包至自身
    Public Shared Sub AmISearching(ByRef data() As Byte, ByRef LocalPort As UInt16, ByRef RemotePort As UInt16)
        Try
            Dim DS As New DataStructure
            Dim p() As Byte = My.Resources.AreYouWaitin
            ' Byte 16 of the search packet is copied into offset 8 of the query.
            p(8) = data(16)


            DS.workSocket = Packet.SendUDP(p, "127.0.0.1", 6112)
            DS.RemotePort = RemotePort
            DS.LocalPort = LocalPort
            DS.ByteCarring = data
            DS.rawByte = New Byte(DataStructure.BufferSize - 1) {}
            ' The receive and a one-second disposal run side by side. If disposal closes the
            ' socket first, EndReceive throws and nothing is forwarded.
            DS.workSocket.BeginReceive(DS.rawByte, 0, DataStructure.BufferSize, SocketFlags.None, _
                                       New AsyncCallback(AddressOf SearchReceived), DS) 'Raise a async receiving provided by .NET Framework. 
            Sleep.AsyncSleep(1000, DS, New AsyncCallback(AddressOf DisposeSocket))
        Catch ex As Exception
        End Try
    End Sub


    Private Shared Sub DisposeSocket(ByVal ar As IAsyncResult)
        Dim DS As DataStructure = ar.AsyncState

        Try
            DS.workSocket.Shutdown(SocketShutdown.Both)
            DS.workSocket.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub SearchReceived(ByVal ar As IAsyncResult)
        Dim DS As DataStructure = ar.AsyncState
        Dim recvlen As Integer

        Try
            recvlen = DS.workSocket.EndReceive(ar)
            ' Any reply schedules ResendSearch after 1500 ms, which forwards the original packet
            ' with the stored ports.
            Sleep.AsyncSleep(1500, DS, New AsyncCallback(AddressOf ResendSearch))
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub ResendSearch(ByVal ar As IAsyncResult)
        Dim DS As DataStructure = ar.AsyncState
        UDP_Packet.PacketForwarding.Raise(DS.ByteCarring, DS.LocalPort, DS.RemotePort)
    End Sub


    Private Shared Function GrabMap(ByRef b() As Byte) As String
        Dim Pos As Integer

        ' The search starts at offset 20 for the first zero byte. The encoded data begins 17 bytes
        ' after that zero.
        For i = 20 To UBound(b) - 1
            If b(i) = &H0 Then
                Pos = i + 17
                Exit For
            End If
        Next
        Return Transfer(Math.PeekByte(b, Pos, 0))
    End Function

    Private Shared Function Transfer(ByRef d() As Byte) As String
        Dim Mask As Byte, Bit As Integer
        Dim Decoded As New List(Of Byte)
        ' The first byte is copied unchanged. Decoding stops at the first byte equal to 1 after
        ' it.
        Decoded.Add(d(0))

        For i = 1 To d.Length - 1
            If d(i) = 1 Then Exit For
            ' Each group of eight bytes starts with a mask byte; for the seven after it, a set bit
            ' keeps the byte and a clear bit takes one off. Example: mask &H03 then &H4E, &H4F
            ' gives &H4E, &H4E.
            Bit = (i - 1) Mod 8
            If Bit > 0 Then
                If (Mask And System.Math.Pow(2, Bit)) Then
                    Decoded.Add(d(i))
                Else
                    Decoded.Add(d(i) - 1)
                End If
            Else
                Mask = d(i)
            End If
        Next

        Return Math.Byte2Str(Decoded.ToArray, "iso-2022-jp")
    End Function


    ''' <summary>
    ''' These values are used for byte 1 of a packet and can be passed as Type to IsWC3Packet.
    ''' </summary>
    Public Enum PacketID As Integer
        SearchGame = &H2F    'FROM_W3GS_SEARCHGAME         = 0x2F
        CreateGame = &H31    'W3GS_VFL_HOSTGAME             = 0x31
    End Enum


End Class
