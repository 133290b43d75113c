' Resolves this machine's own host name and starts one PacketMonitor for each distinct IPv4
' address it returns, recording each in Consts.LocalIP, which PacketFilter later uses to recognise
' this host's traffic. A failed lookup ends the process through RaiseErr(1).
Imports System.Net
Imports System.Net.Sockets

Namespace IP_Sortage
Module IP_Sortage

    ''' <summary>
    ''' IPを取得する
    ''' </summary>
    ''' <remarks>
    ''' http://msdn.microsoft.com/ja-jp/library/ms143998.aspx
    ''' </remarks>
    Public Sub GetIPAddresses()
        ' PC のホスト名を取得する。
        Dim strHostName As String = Dns.GetHostName()

        ' PC のホスト名を指定して Dns.GetHostEntry メソッドを呼び出す。
        Dim ipEntry As IPHostEntry
        Try
            ' Trimming, then appending one dot, makes the name fully qualified without doubling a
            ' dot that is already there.
            ipEntry = Dns.GetHostEntry(strHostName.TrimEnd(".") & ".")
        Catch ex As Exception
            APP.RaiseErr(1)
            Exit Sub
        End Try
        ' ホストに関連付けられている IP アドレスを反復処理する。
        For Each ipAddr As IPAddress In ipEntry.AddressList
            If ipAddr.AddressFamily = AddressFamily.InterNetwork AndAlso Not Consts.LocalIP.Contains(ipAddr) Then
                Consts.LocalIP.Add(ipAddr)
                Dim p As New PacketMonitor
                p.CreateMonitor(ipAddr)
            End If
        Next
    End Sub

End Module
End Namespace
