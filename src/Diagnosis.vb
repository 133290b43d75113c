Imports System.Net
Imports System.Net.Sockets


Public Class CheckUDP
    Private Shared Function SendRawTest() As Boolean
        Dim Buffer As Byte() = New Byte(1) {}
        Dim SendRawTestFlag As Boolean = False
        Try
            Dim SendRawSock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            SendRawSock.ReceiveBufferSize = 0
            SendRawSock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
            SendRawSock.Blocking = False

            ' ReuseAddress is set before Bind because it only applies to a later bind. It lets
            ' this bind share port 6112 with the socket CanUse may already hold.
            SendRawSock.Bind(New IPEndPoint(IPAddress.Any, 6112))

            SendRawSock.Connect(New IPEndPoint(IPAddress.Parse("127.0.0.1"), 6112))
            ' No callback is given and the result is never awaited. An ordinary datagram socket
            ' works without administrator rights, so this attempt does not pass the check.
            SendRawSock.BeginSend(Buffer, 0, Buffer.Length, SocketFlags.None, Nothing, Nothing)
            SendRawSock.Shutdown(SocketShutdown.Both)
            SendRawSock.Close()
        Catch ex As Exception
        End Try

        ' A raw socket on Windows normally needs administrator rights, so this attempt matches the
        ' "run as administrator" advice in CantUse.
        Try
            Dim SendRawSock As New Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Udp)
            SendRawSock.Blocking = False
            SendRawSock.BeginSendTo(Buffer, 0, Buffer.Length, SocketFlags.None, New IPEndPoint(IPAddress.Parse("127.0.0.1"), 6112), Nothing, Nothing)

            ' The check passes once a raw socket could be made and sent on. Shutdown on a socket
            ' that was never connected may still fail, as it does on Linux.
            SendRawTestFlag = True
            SendRawSock.Shutdown(SocketShutdown.Both)
            SendRawSock.Close()
        Catch ex As Exception
            'no op
        End Try
        Return SendRawTestFlag
    End Function

    Public Function CanUse() As Boolean
        Dim testUdp As New UdpClient

        'すでにPort 6112が使われていた場合
        Try
            ' Binding may fail if port 6112 is already in use; the failure is ignored and the test
            ' still runs.
            testUdp.Client.Bind(New IPEndPoint(IPAddress.Parse("127.0.0.1"), 6112))
        Catch ex As Exception
            'no op
        End Try

        CanUse = SendRawTest()

        Try
            testUdp.Close()
        Catch ex As Exception
            'no op
        End Try
    End Function

    ''' <summary>
    ''' Shows the reason and OS-specific advice, then ends the application. Callers should not
    ''' expect to continue after this.
    ''' </summary>
    Public Shared Sub CantUse()
        Dim Msg As String = "UDP転送が利用できません。"

        If OS.IsVista Then
            Msg = Msg & vbCrLf & vbCrLf & "管理者として実行する必要があります。以下のいずれかの方法を試してください。" & vbCrLf & vbCrLf & "１、BattleCraft.exe を右クリック -> 管理者として実行　　から起動する"
            Msg = Msg & vbCrLf & "２、BattleCraft.exe のショートカトのプロパティ -> [互換性]タブの、[管理者としてこのプログラムを実行する]にチェックを入れて、OK -> 起動"
        ElseIf OS.IsWin2k Then
            Msg = Msg & vbCrLf & vbCrLf & "付属の win2k\SetReg.reg を実行してみてください。"
        End If

        Call MsgBox(Msg, MsgBoxStyle.Critical, APP.Name + " - " + APP.Version)
        Call MsgBox(APP.Name + " を終了します。", MsgBoxStyle.Critical, APP.Name + " - " + APP.Version)
        ' As in APP.Unload, the window is hidden first, so that the Closing handler does not offer
        ' to save the settings into a new config.xml. Application.Exit only posts the close, so
        ' the process ends here and Initialize does not go on to write config.xml either.
        MainForm.HideWindow()
        APP.Quit()
        End
    End Sub

End Class

Public Class Self_Diagnosis
    Public Shared FirstBoot As Boolean = False

    Public Shared Sub Start()
        Dim CheckUDP As New CheckUDP

        ' FirstBoot is set before the check, so it is True even when the check ends the
        ' application.
        FirstBoot = True
        If Not CheckUDP.CanUse Then CheckUDP.CantUse()
    End Sub
End Class
