' Relays one accepted local IRC client to a remote server over the two sockets held in a
' ProxyObject. Create stores the sockets and raises BeginConnect. Once the outbound connect
' succeeds, each direction runs an asynchronous receive loop: a completed read is forwarded to the
' other socket and then the next read is started. Private events chain these steps, and every
' error path ends in Dispose, which closes both sockets. Client chunks also update MyNick, and
' server chunks feed the global IP lookup until Consts.GlobalIP is set.
Imports System.Net
Imports System.Net.Sockets

Public Class Proxy
    ''' <summary>
    ''' ToLocal is already an accepted client socket when Create is called; ToRemote is made in
    ''' Connect.
    ''' </summary>
    Private Proxy_Sockets As ProxyObject

    ''' <summary>
    ''' Becomes True only after EndConnect succeeds and is reset by Dispose_Proxy.
    ''' </summary>
    Public Connected As Boolean
    Public MyNick As String

    ''' <summary>
    ''' These events are raised and handled inside this class through Handles Me, so each RaiseEvent
    ''' runs its handler at once on the current thread.
    ''' </summary>
    Private Event BeginConnect()
    Private Event RemoteReceive()
    Private Event LocalReceive()
    Private Event SendToLocal(ByRef rawByte() As Byte)
    Public Event SendToRemote(ByRef rawByte() As Byte)
    Private Event GrabGlobalIP(ByVal rawByte() As Byte)
    Private Event Disconnected()
    Private Event Dispose()

    Public Sub Create(ByVal p As ProxyObject)
        Proxy_Sockets = p
        RaiseEvent BeginConnect()
    End Sub

    Sub New()
        Connected = False
        MyNick = ""
    End Sub

    Private Sub Connect() Handles Me.BeginConnect
        ' The host must be an IPv4 literal; otherwise the accepted client is closed at once.
        Dim IP As IPAddress = Socks.IsIPValid(Proxy_Sockets.RemoteHost)
        If IP Is Nothing = False Then
            Proxy_Sockets.ToRemote = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Proxy_Sockets.ToRemote.BeginConnect(New IPEndPoint(IP, Proxy_Sockets.RemotePort), New AsyncCallback(AddressOf Connecting_AcceptedCB), Nothing)
        Else
            RaiseEvent Dispose()
        End If
    End Sub
    Private Sub Connecting_AcceptedCB(ByVal ar As IAsyncResult)
        Try
            Proxy_Sockets.ToRemote.EndConnect(ar)
            Connected = True
        Catch e As Exception
            ' Any connect failure is reported with the timeout text, whatever its cause.
            APP.ShowMessage("IRCサーバーに接続できません", "接続はタイムアウトしました。", 5000)
            RaiseEvent Dispose()
        End Try
        ' Both read loops start only after the remote socket is connected, so no client data is
        ' read before it can be forwarded.
        If Connected Then
            RaiseEvent RemoteReceive()
            RaiseEvent LocalReceive()
        End If
    End Sub

    Private Sub Remote_Receive() Handles Me.RemoteReceive
        Dim D As New DataStructure
        ' A fresh buffer is used for each read because the previous one may still be in an
        ' outgoing send.
        ReDim D.rawByte(DataStructure.BufferSize - 1)
        Try
            Proxy_Sockets.ToRemote.BeginReceive(D.rawByte, 0, DataStructure.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf RecievedFromRemote), D)
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
    End Sub

    Private Sub Local_Receive() Handles Me.LocalReceive
        Dim D As New DataStructure
        ReDim D.rawByte(DataStructure.BufferSize - 1)
        Try
            Proxy_Sockets.ToLocal.BeginReceive(D.rawByte, 0, DataStructure.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf RecievedFromLocal), D)
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
    End Sub
    Private Sub RecievedFromLocal(ByVal ar As IAsyncResult)
        Dim d As DataStructure = ar.AsyncState
        Dim r As Integer

        Try
            r = Proxy_Sockets.ToLocal.EndReceive(ar)
            ' A read of zero bytes means the peer closed the connection.
            If r < 1 Then 'Disconnected.
                d.rawByte = Nothing
            Else
                ' Trims the buffer to the bytes actually read; for example, 100 received bytes
                ' become indices 0 to 99.
                ReDim Preserve d.rawByte(r - 1)
            End If
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try

        If d.rawByte Is Nothing = False And r > 0 Then
            MyNick = IRC.GrabNick(d.rawByte, MyNick)

            ' The original bytes are forwarded unchanged; GetMSG is called for the welcome lines
            ' it sends back to the client.
            IRC_SendMsg.Local.GetMSG(d.rawByte, Me)
            RaiseEvent SendToRemote(d.rawByte)
        Else
            RaiseEvent Dispose()
            Return
        End If

        ' The next read starts only after this chunk has been passed to the send, which keeps
        ' chunks from one side in order.
        RaiseEvent LocalReceive()
    End Sub
    Private Sub RecievedFromRemote(ByVal ar As IAsyncResult)
        Dim d As DataStructure = ar.AsyncState
        Dim r As Integer

        Try
            r = Proxy_Sockets.ToRemote.EndReceive(ar)
            If r < 1 Then
                d.rawByte = Nothing
            Else
                ReDim Preserve d.rawByte(r - 1)
            End If
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
        If d.rawByte Is Nothing = False And r > 0 Then
            ' The lookup gets its own copy, and it runs only while the global IP is still unknown.
            If Consts.GlobalIP Is Nothing Then RaiseEvent GrabGlobalIP(d.rawByte.Clone)
            RaiseEvent SendToLocal(d.rawByte)
        Else
            RaiseEvent Dispose()
            Return
        End If

        RaiseEvent RemoteReceive()
    End Sub

    Public Sub LocalSend(ByRef b() As Byte) Handles Me.SendToLocal
        Try
            ' The socket is passed as state so SendCB ends the send on the matching socket.
            Proxy_Sockets.ToLocal.BeginSend(b, 0, b.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCB), Proxy_Sockets.ToLocal)
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
    End Sub

    Public Sub RemoteSend(ByRef b() As Byte) Handles Me.SendToRemote
        Try
            Proxy_Sockets.ToRemote.BeginSend(b, 0, b.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCB), Proxy_Sockets.ToRemote)
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
    End Sub
    Private Sub SendCB(ByVal ar As IAsyncResult)
        Dim s As Socket = ar.AsyncState
        Try
            s.EndSend(ar)
        Catch e As Exception
            RaiseEvent Disconnected()
            Return
        End Try
    End Sub

    Private Sub IRC_MessageFilter(ByVal rawByte() As Byte) Handles Me.GrabGlobalIP
        ' Without a nick from a NICK line, the client's own JOIN cannot be recognized.
        If MyNick = "" Then Return

        IRC.GrabGlobalIP(MyNick, rawByte)
    End Sub

    Private Sub Disconnected_From_Error() Handles Me.Disconnected
        RaiseEvent Dispose()
    End Sub

    ''' <summary>
    ''' Each close step has its own Try, so a failure on one socket still lets the other close, and
    ''' a repeated call only swallows errors from sockets that are already closed.
    ''' </summary>
    Sub Dispose_Proxy() Handles Me.Dispose
        Connected = False

        Try
            Proxy_Sockets.ToLocal.Shutdown(SocketShutdown.Both)
        Catch e As Exception
        End Try
        Try
            Proxy_Sockets.ToLocal.Close()
        Catch e As Exception
        End Try
        Try
            Proxy_Sockets.ToRemote.Shutdown(SocketShutdown.Both)
        Catch e As Exception
        End Try
        Try
            Proxy_Sockets.ToRemote.Close()
        Catch e As Exception
        End Try
    End Sub
End Class
