
''' <summary>
''' Scans raw chunks, decoded as iso-2022-jp and split on CRLF, for IRC commands the proxy tracks.
''' GrabNick returns the argument of the first NICK line, or the previous nick when there is none,
''' so the caller keeps its value across chunks. GrabGlobalIP watches for the client's own JOIN echo
''' and stores the parsed host through Socks.IsIPValid as Consts.GlobalIP.
''' </summary>
Public Class IRC
    Public Shared Function GrabNick(ByRef rawByte() As Byte, ByRef OldNick As String) As String
        Dim str As String
        ' Each call sees only one received chunk, so a NICK line split across two reads does not
        ' match.
        Dim lines() As String = Split(Math.Byte2Str(rawByte, "iso-2022-jp"), vbCrLf)
        For Each str In lines
            If System.Text.RegularExpressions.Regex.IsMatch(str, "^NICK [^ ]+", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                ' Only the command word is removed, so "NICK bob :x" returns "bob :x".
                Dim NICKp As String = System.Text.RegularExpressions.Regex.Replace(str, "^NICK ", "", Text.RegularExpressions.RegexOptions.IgnoreCase)
                Return NICKp
            End If
        Next str
        Return OldNick
    End Function

    Public Shared Sub GrabGlobalIP(ByVal MyNick As String, ByVal rawByte() As Byte)
        Dim str As String
        Dim lines() As String = Split(Math.Byte2Str(rawByte, "iso-2022-jp"), vbCrLf)
        For Each str In lines
            ' Only MyNick's own JOIN with a user@host prefix matches. The last matching line in
            ' the chunk sets GlobalIP.
            If System.Text.RegularExpressions.Regex.IsMatch(str, "^:" & System.Text.RegularExpressions.Regex.Escape(MyNick) & "![^ ]+@[^ ]+ JOIN", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                Dim Host As String = TCP_Filter.PeekHost(str)
                Consts.GlobalIP = Socks.IsIPValid(Host)
            End If
        Next str
    End Sub
End Class
