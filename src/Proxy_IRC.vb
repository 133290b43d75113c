Imports System.Net
Imports System.Net.Sockets

Public Class Proxy_IRC
    Public P As New Proxy

    Public Sub Create(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16)
        ' Drops everything from the first space onward, so "host extra" becomes "host".
        CreateProxy(System.Text.RegularExpressions.Regex.Replace(RemoteHost, " .*", ""), RemotePort, LocalPort)
    End Sub

    Private Sub CreateProxy(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16)
        Dim IP As IPEndPoint
        Dim C1 As New ProxyObject
        C1.ToLocal = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        C1.RemoteHost = RemoteHost
        C1.RemotePort = RemotePort
        C1.LocalPort = LocalPort

        ' The listener binds to loopback only, so only clients on this machine can connect.
        IP = New IPEndPoint(IPAddress.Parse("127.0.0.1"), LocalPort)

        Try
            C1.ToLocal.Bind(IP)
            C1.ToLocal.Listen(100)
            C1.ToLocal.BeginAccept(New AsyncCallback(AddressOf Listening_AcceptCB), C1)
        Catch e As Exception
            APP.ShowMessage("IRCプロキシが利用できません。", e.Message, 5000)
        End Try
    End Sub
    Private Sub Listening_AcceptCB(ByVal ar As IAsyncResult)
        Dim pO As ProxyObject = ar.AsyncState

        Try
            Dim C2 As New ProxyObject
            C2.RemoteHost = pO.RemoteHost
            C2.RemotePort = pO.RemotePort
            C2.LocalPort = pO.LocalPort
            C2.ToLocal = pO.ToLocal.EndAccept(ar)

            If Not P Is Nothing Then
                ' Only one session is active at a time; a new client connection tears down the
                ' previous one.
                P.Dispose_Proxy()
                P = Nothing
            End If
            P = New Proxy
            P.Create(C2)
        Catch e As Exception
        End Try

        Try
            ' The listening socket is closed after each accept and not reused.
            pO.ToLocal.Close()
        Catch ex As Exception
        End Try

        ' A new listener is opened on the same port to wait for the next client. This also happens
        ' when setting up the session failed.
        CreateProxy(pO.RemoteHost, pO.RemotePort, pO.LocalPort)
    End Sub
End Class
