' Routes every captured packet by its IP protocol byte: broadcast UDP sent from one of this host's
' addresses goes to UDP_Packet, and TCP addressed to one of them goes to TCP_Filter, with any
' exception swallowed so it never reaches the receive loop. The two helpers test UDP data, header
' plus payload, sent to one fixed port, and IsGameCreated suppresses repeats of a game id until
' ResetGameId clears it.
Imports System.Net

Public Class PacketFilter

    ''' <summary>
    ''' Shared across receive threads; it starts at 0 and returns to 0 on reset, so a game id of 0
    ''' is never reported.
    ''' </summary>
    Private Shared LastGameId As Byte

    Public Shared Sub Entry(ByVal Monitor As StateObject)
        ' Works on a copy so the handlers below can't change the monitor's buffer.
        Dim rawByte() As Byte = CType(Monitor.buffer.Clone, Byte())
        Try
            ' 読み込んだ配列が20バイト以下ならパケットではない(?)
            If rawByte.Length < 20 Then Exit Sub

            ' この時点で、1バイト目から見てみると
            ' 相手のIPアドレスが始まる 16バイト目～

            Dim RemoteIP() As Byte = rawPacket.GetRemoteIP(rawByte)    '    その手前4Byteはプロトコル等でIP以外の情報
            ' Bytes 12 to 15, the sender; UDP is only forwarded when this is one of this host's
            ' addresses.
            Dim LocalIP As New IPAddress(rawPacket.GetLocalIP(rawByte))    '    （次の＊Byteが自分のIPアドレス）

            If rawPacket.IsUDP(rawByte) Then
                ' UDPパケットを取得
                If rawPacket.IsBroadcast(RemoteIP) And Consts.LocalIP.Contains(LocalIP) Then
                    ' WC3のgame listはUDP Broadcastから
                    UDP_Packet.GetBroadcast(rawByte)
                End If
            ElseIf rawPacket.IsTCP(rawByte) Then
                ' This destination address becomes MyIP in TCP_Filter.
                Dim remoteIPAddr As New IPAddress(RemoteIP)
                If Consts.LocalIP.Contains(remoteIPAddr) Then
                    ' TCPは “大雑把に” チェック
                    ' IRCなどから MaidGateを介さず
                    ' 直接入ってくることもある ??
                    TCP_Filter.Received(rawByte, remoteIPAddr)
                End If
            End If

        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    Public Shared Function IsSearchGame(ByRef rawByte() As Byte) As Boolean
        Dim DestPort As UShort = CType(rawByte(2), UShort) << 8 Or rawByte(3)
        ' rawByte here is UDP data, so bytes 2 and 3 are the destination port and the payload
        ' starts at byte 8.
        If DestPort <> 6112 Then Return False

        Dim data() As Byte = Math.PeekByte(rawByte, 8, rawByte.Length - 8)
        If WC3.IsWC3Packet(data, WC3.PacketID.SearchGame) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Game Creation Announce"

    Public Shared Function IsGameCreated(ByRef rawByte() As Byte) As Boolean

        Dim DestPort As UShort = CType(rawByte(2), UShort) << 8 Or rawByte(3)
        If DestPort <> 6112 Then Return False

        Dim data() As Byte = Math.PeekByte(rawByte, 8, rawByte.Length - 8)
        If WC3.IsWC3Packet(data, WC3.PacketID.CreateGame) Then
            ' Needs at least 14 bytes, though only byte 12, the game id, is read.
            If data.Length > 13 Then
                ' A repeat of the last id returns False, so each id is announced once until
                ' ResetGameId clears it.
                If LastGameId <> data(12) Then
                    LastGameId = data(12)
                    ' 「新しいゲームが始まったよ」パケットがくる
                    Sleep.AsyncSleep(1000, LastGameId, AddressOf ResetGameId)
                    Return True
                Else
                    Return False ' 同じGameIDが飛んできた
                End If
            Else
                Return False ' Maybe Broken Packet
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' AsyncState carries the id given to AsyncSleep; clearing LastGameId to 0 lets that id be
    ''' announced again.
    ''' </summary>
    Private Shared Sub ResetGameId(ByVal ar As IAsyncResult)
        ' A later game's id is left for its own reset.
        If LastGameId = ar.AsyncState Then LastGameId = 0
    End Sub

#End Region

End Class
