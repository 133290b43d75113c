' Sniffs all IPv4 traffic on one local address through a raw socket and keeps an asynchronous
' receive loop running on it. Create opens and binds the socket, enables receive-all and raises
' RaiseMonitor; its handler StartMonitoring posts a receive, and ReceiveMonitorCallback hands the
' packet to PacketFilter.Entry and raises RaiseMonitor again, so one StateObject travels round the
' loop for the socket's life. Each posted receive may also refresh the main form's title through a
' blocking Invoke.
Imports System.Net
Imports System.Net.Sockets

Public Class PacketMonitor

    Private Delegate Sub RaiseMonitorEventHandler(ByRef Monitor As StateObject)
    Private Event RaiseMonitor As RaiseMonitorEventHandler

    Public Delegate Sub InvokeDelegate()

    ''' <summary>
    ''' Sniff生成関数。ローカルIPアドレスを指定して移動させる。
    ''' </summary>
    ''' <param name="IP">ローカルIPアドレスオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub CreateMonitor(ByRef IP As IPAddress)
        Create(IP)
    End Sub

    ''' <summary>
    ''' AsyncCall
    ''' </summary>
    ''' <param name="ar"></param>
    ''' <remarks>sockCloseして,多段CreateMonitorしないように</remarks>
    Private Sub MonitorCB(ByVal ar As IAsyncResult)
        Dim rIP As System.Net.IPAddress = ar.AsyncState
        ' IRCを補足した時点でMonitorは終わりw
        If Consts.IRC_Monitor_LocalIP Is Nothing Then
            ' 多段Create
            CreateMonitor(rIP)
        End If
    End Sub

    ''' <summary>
    ''' Sniff生成プロシージャ
    ''' </summary>
    ''' <param name="IP">ローカルIPアドレスオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Create(ByRef IP As IPAddress)
        Dim Monitor As New StateObject

        Try
            ' Failing to open the raw socket is fatal through RaiseErr(2).
            Monitor.worksocket = New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Raw, System.Net.Sockets.ProtocolType.IP)
        Catch ex As Exception
            APP.RaiseErr(2)
            Exit Sub
        End Try

        Try

            Monitor.LocalIP = IP
            Monitor.TCPAllowed = True

            ' 自分のIPとポート番号(Anyポート)をソケットにバインド
            Monitor.worksocket.Bind(New IPEndPoint(IP, 0))

            ' 送受信するすべてのIPパケットを取得する
            ' IPv4の場合
            Monitor.worksocket.IOControl(System.Net.Sockets.IOControlCode.ReceiveAll, New Byte() {&H3, &H0, &H0, &H0}, Nothing)

            ' Starts the loop; StartMonitoring runs synchronously on this thread.
            RaiseEvent RaiseMonitor(Monitor)

        Catch ex As Exception
            ' A failed bind or receive-all only closes this socket, so that address gets no
            ' monitor and no message.
            Monitor.worksocket.Close()
        End Try

    End Sub

    ''' <summary>
    ''' ReceiveProcess Initlize
    ''' </summary>
    ''' <param name="Monitor">Sniff用ソケット情報</param>
    ''' <remarks></remarks>
    Private Sub StartMonitoring(ByRef Monitor As StateObject) Handles Me.RaiseMonitor

        ' Runs after every packet, giving each receive a fresh BufferSize buffer because the
        ' callback shrinks the previous one. If BeginReceive throws, for example on a closed
        ' socket, the catch swallows it and this monitor's loop stops.
        Try
            'パケスニ準備
            Monitor.buffer = New Byte(StateObject.BufferSize - 1) {}

            'パケスニスタート
            Monitor.worksocket.BeginReceive(Monitor.buffer, 0, StateObject.BufferSize, SocketFlags.None, AddressOf ReceiveMonitorCallback, Monitor)

            ' Invoke blocks this thread until the UI thread has run Invoke_Progress, once per
            ' posted receive.
            Progress()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' パケットスニフ核
    ''' </summary>
    ''' <param name="ar">SnifSocket属</param>
    ''' <remarks></remarks>
    Private Sub ReceiveMonitorCallback(ByVal ar As IAsyncResult)
        Dim Monitor As StateObject = ar.AsyncState

        ' Once IRC has been seen on some address, monitors on any other address set TCPAllowed to
        ' False; only Create sets it True.
        If Not Consts.IRC_Monitor_LocalIP Is Nothing And Monitor.TCPAllowed Then
            If Not Equals(Consts.IRC_Monitor_LocalIP, Monitor.LocalIP) Then Monitor.TCPAllowed = False
        End If

        Try

            ' データを読み込んだサイズを取得
            Dim bytesRead As Integer = Monitor.worksocket.EndReceive(ar)

            ' Shrinking the buffer to bytesRead, say 60 of BufferSize bytes, gives PacketFilter
            ' the exact packet length; while APP_ENABLE is False packets are read and dropped.
            If bytesRead > 0 Then
                ' 実際のデータサイズ分にリサイズする
                ReDim Preserve Monitor.buffer(bytesRead - 1)

                'パケットデータを見てみよう
                If Consts.APP_ENABLE Then PacketFilter.Entry(Monitor)
            End If

        Catch ex As Exception

        End Try

        ' Raised whether or not the receive succeeded, so one failed packet still posts the next
        ' receive.
        RaiseEvent RaiseMonitor(Monitor)
    End Sub

    Private Sub Progress()
        Application.OpenForms(0).Invoke(New InvokeDelegate(AddressOf Invoke_Progress))
    End Sub

    Private Sub Invoke_Progress()
        ' A Tag of Nothing converts to 0, so the title is set on the first packet; Tag then stays
        ' 2 and later packets skip SetLabelTitle until other code lowers it below 1.
        Dim s As Integer = CType(MainForm.Watcher.Tag, Integer)
        MainForm.Watcher.Tag = 2
        If s < 1 Then MainForm.SetLabelTitle()
    End Sub

    ''' <summary>
    ''' Shared wrapper so TCP_Filter can marshal the title update through the public InvokeDelegate.
    ''' </summary>
    Public Shared Sub SetLabelTitle()
        MainForm.SetLabelTitle()
    End Sub

End Class
