Imports System.Net
Imports System.Net.Sockets

Public Class Proxy_IRC
    Public P As New Proxy

    Public Sub Create(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16)
        ' Drops everything from the first space, so "host extra" becomes "host".
        CreateProxy(System.Text.RegularExpressions.Regex.Replace(RemoteHost, " .*", ""), RemotePort, LocalPort)
    End Sub

    Private Sub CreateProxy(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16)
        Dim IP As IPEndPoint
        Dim Listener As New ProxyObject
        Listener.ToLocal = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        Listener.RemoteHost = RemoteHost
        Listener.RemotePort = RemotePort
        Listener.LocalPort = LocalPort

        ' Binding to loopback means only programs on this machine can connect.
        IP = New IPEndPoint(IPAddress.Parse("127.0.0.1"), LocalPort)

        Try
            Listener.ToLocal.Bind(IP)
            Listener.ToLocal.Listen(100)
            Listener.ToLocal.BeginAccept(New AsyncCallback(AddressOf Listening_AcceptCB), Listener)
        Catch e As Exception
            ' A failed bind, such as a port already in use, leaves no listener and is not retried.
            APP.ShowMessage("IRCプロキシが利用できません。", e.Message, 5000)
        End Try
    End Sub
    Private Sub Listening_AcceptCB(ByVal ar As IAsyncResult)
        Dim Listener As ProxyObject = ar.AsyncState

        Try
            Dim Session As New ProxyObject
            Session.RemoteHost = Listener.RemoteHost
            Session.RemotePort = Listener.RemotePort
            Session.LocalPort = Listener.LocalPort
            Session.ToLocal = Listener.ToLocal.EndAccept(ar)

            ' The old session's sockets are closed before the new client is served.
            If Not P Is Nothing Then
                P.Dispose_Proxy()
                P = Nothing
            End If
            P = New Proxy
            ' Create starts the outbound connect using the remote host and port copied from the
            ' listener.
            P.Create(Session)
        Catch e As Exception
        End Try

        Try
            Listener.ToLocal.Close()
        Catch ex As Exception
        End Try

        ' The same port is bound again right after closing; if that fails, the message above is
        ' shown and listening stops.
        CreateProxy(Listener.RemoteHost, Listener.RemotePort, Listener.LocalPort)
    End Sub
End Class
