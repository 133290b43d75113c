' Inspects TCP payloads addressed to this host and mines IRC traffic for nick and host pairs. A
' payload longer than ten bytes that starts with ':' counts as IRC: the first one fixes
' Consts.IRC_Monitor_LocalIP and finishes startup, and every one is decoded into lines whose
' PRIVMSG, JOIN and 352 entries feed IP_Collection. Other payloads go to WC3 only while the IRC
' proxy exists and is connected. Everything runs on a receive thread, with UI work marshaled
' through Invoke.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Public Class TCP_Filter

    ''' <summary>
    ''' TCPが入ってきた
    ''' </summary>
    ''' <param name="rawByte">生パケット</param>
    ''' <param name="MyIP">自分のIPアドレス</param>
    ''' <remarks>大雑把に処理を行う</remarks>
    Public Shared Sub Received(ByRef rawByte() As Byte, ByRef MyIP As IPAddress)
        ' rawByteにはIPヘッダが完全な状態で含まれている
        ' Header Length:
        '       H45, H5Eおよび、H4000以外の場合、
        '       オプションが存在するから処理をおとす
        Dim TCPDataOffset As Byte = Packet.HeaderLength(rawByte, HeaderType.TCP)

        ' Takes every byte from the offset returned by Packet.HeaderLength to the end; an offset
        ' past the end yields Nothing, and the Length test then throws into PacketFilter.Entry's
        ' catch.
        Dim DATA() As Byte = Math.PeekByte(rawByte, TCPDataOffset)
        If DATA.Length > 10 Then
            ' Check IRC
            If Math.Byte2Str(Math.PeekByte(DATA, 0, 1)) = ":" Then
                ' IRC Detected
                If Consts.IRC_Monitor_LocalIP Is Nothing Then
                    ' Set only once; later IRC packets skip this block, and PacketMonitor compares
                    ' against it to clear TCPAllowed on other addresses.
                    Consts.IRC_Monitor_LocalIP = MyIP
                    APP.EndInitialize()
                    If Self_Diagnosis.FirstBoot Then APP.ShowMessage("IRCを検出しました", "準備が整いました。BattleCraftは正常に動作しています。")
                    Application.OpenForms(0).Invoke(New PacketMonitor.InvokeDelegate(AddressOf PacketMonitor.SetLabelTitle))
                End If
                ' Runs for every IRC packet, the first included.
                Analyse(DATA)
            ElseIf APP.IRC IsNot Nothing Then
                If WC3.IsWC3Packet(DATA, 30) And APP.IRC.P.Connected And Consts.Preference.IndicateJoinedPeople Then
                    ' GetLocalIP passes header bytes 12 to 15, the IPv4 source address.
                    WC3.GrabJoinPacket(DATA, rawPacket.GetLocalIP(rawByte))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' IRCパケットを分析
    ''' </summary>
    ''' <param name="rawByte"></param>
    ''' <remarks></remarks>
    Private Shared Sub Analyse(ByRef rawByte() As Byte)
        ' Decoded as iso-2022-jp and split on CRLF, so a line split across two packets is seen as
        ' two separate fragments.
        Dim raw As String = Math.Byte2Str(rawByte, "iso-2022-jp")
        Dim lines() As String = Split(raw, vbCrLf)

        For Each line As String In lines
            ' Prefix and command match case-insensitively, so both PRIVMSG and privmsg qualify.
            If Regex.IsMatch(line, "^:[^ ]+ privmsg", RegexOptions.IgnoreCase) Then

                Dim oNick As String = PeekNick(line)
                Dim oChannel As String = PeekChannel(line, "privmsg")
                Dim oHost As String = PeekHost(line)

                CheckLine(oHost, oChannel, oNick)

            ElseIf Regex.IsMatch(line, "^:[^ ]+ join", RegexOptions.IgnoreCase) Then

                Dim oNick As String = PeekNick(line)
                Dim oChannel As String = PeekChannel(line, "join")
                Dim oHost As String = PeekHost(line)

                CheckLine(oHost, oChannel, oNick)

            ElseIf Regex.IsMatch(line, "^[^ ]+ 352 .*", RegexOptions.IgnoreCase) Then

                ' Needs at least six words; word 4 with '~' trimmed from both ends becomes the
                ' nick and word 5 the host, so ':s 352 me #c ~u h' maps h to u.
                Dim wordAry() As String = Split(line, " ")
                If wordAry.Length > 5 Then
                    Dim lNick As String = wordAry(4).Trim("~")
                    Dim lHost As String = wordAry(5)
                    IP_Collection.IP2Nick.Add(lHost, lNick)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pickup Host name
    ''' </summary>
    ''' <param name="Line">line</param>
    ''' <returns>String Chatter's host</returns>
    ''' <remarks></remarks>
    Public Shared Function PeekHost(ByRef Line As String) As String
        ' Cuts from the first whitespace, then strips everything up to the last '@': ':n!u@h
        ' PRIVMSG #c' gives 'h'; with no '@' the whole prefix, colon included, comes back.
        Dim Wk As String = Regex.Replace(Line, "\s.*", "")
        Return Regex.Replace(Wk, ".*@", "")
    End Function

    ''' <summary>
    ''' Pickup Chatter u name
    ''' </summary>
    ''' <param name="Line"></param>
    ''' <returns>String Chatter's nick</returns>
    ''' <remarks></remarks>
    Private Shared Function PeekNick(ByRef Line As String) As String
        ' The first character may be anything but ':' and the rest stops at a space or '!', so
        ' ':n1!u@h' gives 'n1'.
        Dim Nick As Match = Regex.Match(Line, "[^:][^ !]+")
        Return Nick.ToString
    End Function

    ''' <summary>
    ''' Pickup channel name
    ''' </summary>
    ''' <param name="Line"></param>
    ''' <returns>String channel</returns>
    ''' <remarks></remarks>
    Private Shared Function PeekChannel(ByRef Line As String, ByRef MsgType As String) As String

        ' Removes prefix and command, then keeps the next word without a leading ':': ':n!u@h JOIN
        ' :#c' gives '#c', and a PRIVMSG remainder '#c :hi' also gives '#c'.
        Dim Wk As String = Regex.Replace(Line, "[^ ]+ " & MsgType & " ", "", RegexOptions.IgnoreCase)
        Dim ChanPeek As Match = Regex.Match(Wk, "^[^ ]+")
        ' チャンネル名の冒頭に付く : を削除
        Return ChanPeek.ToString.TrimStart(":")

    End Function

    ''' <summary>
    ''' IPアドレスをIP_Collectionに追加するか判定をする
    ''' </summary>
    ''' <param name="Host"></param>
    ''' <param name="Channel"></param>
    ''' <param name="Nick"></param>
    ''' <remarks></remarks>
    Private Shared Sub CheckLine(ByRef Host As String, ByVal Channel As String, ByRef Nick As String)
        ' Every host is mapped to its nick, but only allowed channels add the pair to
        ' IP_Collection.
        IP_Collection.IP2Nick.Add(Host, Nick)
        If CanUseChannel(Channel) Then
            IP_Collection.Add(Nick, Host)
        End If
    End Sub

    ''' <summary>
    ''' 指定されたチャンネル名を有効にするかどうか .. Preference値との関連
    ''' </summary>
    ''' <param name="channel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CanUseChannel(ByRef channel As String) As Boolean

        ' A CHANNELS_MAX equal to Nothing allows every channel without looking at CHANNELS.
        If Consts.Preference.CHANNELS_MAX = Nothing Then Return True

        For Each Ch As String In Consts.Preference.CHANNELS
            ' Each entry is a regular expression anchored at both ends and case-insensitive, so
            ' '#c' matches '#C' but not '#cc'.
            If Regex.IsMatch(channel, "^" & Ch & "$", RegexOptions.IgnoreCase) Then Return True
        Next

        Return False
    End Function

End Class
