''' <summary>
''' Builds IRC text lines and delivers them through a Proxy, either to the local client or to the
''' remote server, encoded as iso-2022-jp. GetMapPath announces a created game to both sides, adding
''' Consts.GlobalIP when it is known, while PlayerJoined informs only the local client. Remote and
''' Local each send one line per entry in Consts.Preference.CHANNELS. Local.GetMSG inspects client
''' traffic and injects welcome lines when the client registers.
''' </summary>
Public Class IRC_SendMsg
    ''' <summary>
    ''' Formatting markers built once from fixed byte sequences; MSG_STOP is appended last to each
    ''' formatted message.
    ''' </summary>
    Private Shared MSG_GREEN As String = Math.Byte2Str(New Byte() {3, 48, 51}, "utf-8")
    Private Shared MSG_RED As String = Math.Byte2Str(New Byte() {3, 48, 52}, "utf-8")
    Private Shared MSG_BOLD As String = Math.Byte2Str(New Byte() {2}, "utf-8")
    Private Shared MSG_STOP As String = Math.Byte2Str(New Byte() {15}, "utf-8")
    Private Const Encode As String = "iso-2022-jp"

    Public Shared Sub GetMapPath(ByRef Path As String, ByRef Proxy As Proxy)
        Dim AppendString As String = ""
        ' GlobalIP is only set after the client's own JOIN has been seen, so earlier announcements
        ' leave out the address.
        If Consts.GlobalIP Is Nothing = False Then
            AppendString = "(" & MSG_RED & Consts.GlobalIP.ToString & MSG_STOP & MSG_BOLD & ")"
        End If

        IRC_SendMsg.Local.SendMSG(MSG_BOLD & "WarCraft 3のゲームを作成" & AppendString & " - [" & Path & "]" & MSG_STOP, Proxy)
        ' True makes Remote.SendMSG use PRIVMSG instead of NOTICE for the copy sent to the server.
        IRC_SendMsg.Remote.SendMSG(MSG_BOLD & "WarCraft 3のゲームを作成" & AppendString & " - [" & Path & "]" & MSG_STOP, Proxy, True)
    End Sub

    Public Shared Sub PlayerJoined(ByRef WC3Name As String, ByRef IRCName As String, ByRef Proxy As Proxy)
        IRC_SendMsg.Local.SendMSG(MSG_GREEN & WC3Name & "(" & IRCName & ") がゲームに参加しました。" & MSG_STOP, Proxy)
    End Sub

    Public Class Remote
        Public Shared Sub Send(ByRef MSG As String, ByRef P As Proxy)
            P.RemoteSend(Math.Str2Byte(MSG, Encode))
        End Sub

        Public Shared Sub SendMSG(ByRef MSG As String, ByRef P As Proxy, Optional ByRef Privmsg As Boolean = False)
            ' Both IIf arguments are constants, so evaluating both branches has no side effect.
            Dim CMD As String = IIf(Privmsg, "PRIVMSG", "NOTICE")
            ' Sending is gated on CHANNELS_MAX, so with 0 nothing goes out even if CHANNELS has
            ' entries.
            If Consts.Preference.CHANNELS_MAX > 0 Then
                For Each cCHANNEL As String In Consts.Preference.CHANNELS
                    ' Each line ends in CRLF; with two channels this makes two separate sends on
                    ' the proxy's remote socket.
                    Send(CMD & " " & cCHANNEL & " :" & MSG & vbCrLf, P)
                Next
            End If
        End Sub
    End Class

    Public Class Local
        Public Shared Function GetMSG(ByRef rawByte As Byte(), ByRef Proxy As Proxy) As Byte()
            Return Analyse(rawByte, Proxy)
        End Function

        ''' <summary>
        ''' Returns the chunk's lines re-joined with CRLF and re-encoded; the welcome lines are sent
        ''' to the client as a side effect.
        ''' </summary>
        Private Shared Function Analyse(ByRef rawByte As Byte(), ByRef Proxy As Proxy) As Byte()
            Dim line As String
            Dim lines() As String = Split(Math.Byte2Str(rawByte, Encode), vbCrLf)

            Dim MyLine As New List(Of String)
            For Each line In lines
                Dim D As Boolean = True
                ' A client sends USER while registering, so the greeting appears once per
                ' connection at login.
                If System.Text.RegularExpressions.Regex.IsMatch(line, "^USER ", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    ' Numeric 372 is the IRC message-of-the-day text reply, and these lines go
                    ' only to the local client.
                    Send(":" & APP.Name & "." & APP.Version & " 372 * :" & "=================================================" & vbCrLf, Proxy)
                    Send(":" & APP.Name & "." & APP.Version & " 372 * :" & "           Welcome to " & APP.Version_Name & "." & vbCrLf, Proxy)
                    Send(":" & APP.Name & "." & APP.Version & " 372 * :" & "=================================================" & vbCrLf, Proxy)
                End If
                If D Then MyLine.Add(line)
            Next line
            Return Math.Str2Byte(Join(MyLine.ToArray, vbCrLf), Encode)
        End Function

        Public Shared Sub Send(ByRef MSG As String, ByRef P As Proxy)
            P.LocalSend(Math.Str2Byte(MSG, Encode))
        End Sub

        Public Shared Sub SendMSG(ByRef MSG As String, ByRef P As Proxy)
            If Consts.Preference.CHANNELS_MAX > 0 Then
                For Each cCHANNEL As String In Consts.Preference.CHANNELS
                    ' The prefix makes the notice look as if it came from a server named after
                    ' APP, and it never reaches the remote server.
                    Send(":" & APP.Name & "@" & APP.Version & " NOTICE " & cCHANNEL & " :" & MSG & vbCrLf, P)
                Next
            End If
        End Sub
    End Class
End Class
