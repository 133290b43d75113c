' Filters captured UDP broadcasts by destination port and sends them on to configured peers.
' GetBroadcast reads the ports after the IP header and, when the port is accepted, passes the UDP
' header plus payload to PacketForwarding.Raise. Raise sends a copy to every entry of
' Consts.Preference.IP_LIST, each with its checksum adjusted by Edit for the new destination, and
' may also hand the data to WC3 for game search and creation announcements.
Imports System
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Public Class UDP_Packet

    ''' <summary>
    ''' 生パケットからUDP Dataを抽出
    ''' </summary>
    ''' <param name="rawByte">パケットスニフ生データ UDP Broadcast</param>
    ''' <remarks></remarks>
    Public Shared Sub GetBroadcast(ByRef rawByte() As Byte)
        ' rawByteにはIPヘッダが完全な状態で含まれている
        ' Header Length:
        '       H45, H5Eおよび、H4000以外の場合、
        '       オプションが存在するから処理をおとす
        Dim IpHeaderLength As Byte = Packet.HeaderLength(rawByte, HeaderType.IP)
        ' UDPヘッダーの内、Port番号のみ取得
        ' 送信元ポート
        '  rawByte(IpHeaderLength + 0), rawByte(IpHeaderLength + 1)
        ' 宛先ポート番号
        Dim DestPort As UInt16 = CType(rawByte(IpHeaderLength + 2), UInt16) << 8 Or rawByte(IpHeaderLength + 3)

        Dim Accept As Boolean = False

        ' Ports are big-endian: bytes 0x12 and 0x34 give 0x1234, that is 4660; the destination
        ' port above is read the same way two bytes later.
        Dim SourcePort As UInt16 = CType(rawByte(IpHeaderLength), UInt16) << 8 Or rawByte(IpHeaderLength + 1)

        '宛先ポートはAnyポートで監視中なので初期設定
        'このPortを設定している場合、パケットを転送する

        If Consts.PACKETFOWARDING_ALLPORT Then
            Accept = True
        Else
            ' Only the first PORTS_MAX entries count; with PORTS_MAX at 0 nothing is accepted
            ' unless PACKETFOWARDING_ALLPORT is set.
            For i As Integer = 0 To Consts.Preference.PORTS_MAX - 1
                If DestPort = Consts.Preference.PORTS(i) Then Accept = True
            Next
        End If

        If Accept Then
            ' Runs from the end of the IP header to the end of the packet, so offsets downstream
            ' are UDP-relative: 2 and 3 destination port, 6 and 7 checksum, payload from 8.
            Dim udpData() As Byte = Math.PeekByte(rawByte, IpHeaderLength, rawByte.Length - IpHeaderLength)
            ' The source port arrives in Raise as LocalPort and the destination port as
            ' RemotePort.
            PacketForwarding.Raise(udpData, SourcePort, DestPort)
        End If
    End Sub

    Public Class PacketForwarding

        Public Shared Sub Raise(ByRef rawByte() As Byte, ByRef LocalPort As UInt16, ByRef RemotePort As UInt16)

            Dim IP_LIST As New List(Of UserInfo)
            ' Iterates a copy, so a change to the preference list while sending doesn't disturb
            ' this loop.
            IP_LIST.AddRange(Consts.Preference.IP_LIST)

            For Each u As UserInfo In IP_LIST
                ' 全員に送る
                Send(rawByte, u.IP, LocalPort, RemotePort)
            Next

            If Consts.Preference.Realtime Then
                If PacketFilter.IsSearchGame(rawByte) Then
                    'IRCが無くてもゲームは探せるコードを書いてしまった（？）
                    WC3.SearchGame.Raise(rawByte, LocalPort, RemotePort)
                End If
            End If

            If APP.IRC IsNot Nothing Then
                ' Only reached when the proxy exists; byte 16 of the UDP data, the ninth payload
                ' byte, is what goes to AnnounceCreation.
                If Consts.Preference.AnnounceGameCreation And APP.IRC.P.Connected Then
                    ' IRC関連 .. つまりWC3
                    If PacketFilter.IsGameCreated(rawByte) Then WC3.AnnounceCreation.Raise(rawByte(16))
                End If
            End If

        End Sub

        ''' <summary>
        ''' 指定されたIPアドレスに指定データを送る
        ''' </summary>
        ''' <param name="rawByte">送るデータ</param>
        ''' <param name="RemoteIP">送り先IPアドレス</param>
        ''' <param name="LocalPort">送り元Port</param>
        ''' <param name="RemotePort">送り先Port</param>
        ''' <remarks></remarks>
        Private Shared Sub Send(ByRef rawByte() As Byte, ByRef RemoteIP() As Byte, ByRef LocalPort As UInt16, ByRef RemotePort As UInt16)

            Dim p() As Byte = Edit.Renew(rawByte, RemoteIP)

            Packet.SendRaw(p, RemoteIP, LocalPort, RemotePort)

        End Sub

        ''' <summary>
        ''' UDP-Fix
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Edit

            ''' <summary>
            ''' git rawPacket.Renewed Checksum !!!!
            ''' </summary>
            ''' <param name="rawByte">raw packet</param>
            ''' <param name="RemoteIP">RemoteIP</param>
            ''' <returns>Checksumを再計算した 正しいパケット</returns>
            ''' <remarks></remarks>
            Public Shared Function Renew(ByVal rawByte() As Byte, ByRef RemoteIP() As Byte) As Byte()

                ' ByVal still passes the array reference, so the clone keeps the shared data
                ' unchanged for the next recipient in Raise.
                Dim p() As Byte = CType(rawByte.Clone, Byte())
                ' Bytes 6 and 7 of the UDP header are its checksum field.
                Dim newSum() As Byte = Checksum(New Byte() {p(6), p(7)}, RemoteIP)
                p(6) = newSum(0)
                p(7) = newSum(1)
                Return p

            End Function

            Private Shared Function Checksum(ByRef OldSum() As Byte, ByRef RemoteIP() As Byte) As Byte()

                Dim sum As UInt32 = (CType(OldSum(0), UInt16) << 8) Or OldSum(1)
                ' Adds the one's complement of each 16-bit half of RemoteIP to the old checksum;
                ' for old 0x1234 and address bytes 0A 00 00 01 the sum is 0x1234 + 0xF5FF + 0xFFFE
                ' = 0x20831.
                sum = sum + (&HFFFF Xor (CType(RemoteIP(0), UInt16) << 8 Or RemoteIP(1))) + (&HFFFF Xor (CType(RemoteIP(2), UInt16) << 8 Or RemoteIP(3)))
                ' Folding carries back into 16 bits twice also absorbs any carry the first fold
                ' makes: 0x20831 becomes 0x0833, stored as 0x08 then 0x33.
                sum = (sum And &HFFFF&) + (sum >> 16)
                sum = (sum And &HFFFF&) + (sum >> 16)

                Dim b(1) As Byte
                b(0) = (sum And &HFF00&) >> 8
                b(1) = sum And &HFF&

                Return b
            End Function
        End Class

    End Class
End Class
