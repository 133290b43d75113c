Imports System.Net.Sockets

Namespace Port_Forwarding
Module Port_Forwarding


    'UPnP
#Region "UPnP"

    Private Delegate Function ThreadMethodDlg(ByVal port() As Integer) As PortForwarding
    ''' <summary>
    ''' Open and Close share this field; PortCallback ends each call through the delegate that
    ''' began it.
    ''' </summary>
    Private threadMethodDlgInstance As ThreadMethodDlg

    Sub Close(ByVal ports() As Integer, ByRef Immediate As Boolean)
        ' The immediate path runs on the caller's thread and never reaches PortCallback, so
        ' WORK_UPnP and the title stay as they are.
        If Immediate Then
            If Not ports Is Nothing Then
                For Each i As Integer In ports
                    UPnPClient.UPnPClient.CloseFirewallPort(i, ProtocolType.Tcp)
                    UPnPClient.UPnPClient.CloseFirewallPort(i, ProtocolType.Udp)
                Next
            End If
        Else
            threadMethodDlgInstance = AddressOf ClosePort
            threadMethodDlgInstance.BeginInvoke(ports, AddressOf PortCallback, New PortForwarding())
        End If
    End Sub

    Sub Open(ByVal port() As Integer)
        threadMethodDlgInstance = AddressOf OpenPort
        threadMethodDlgInstance.BeginInvoke(port, AddressOf PortCallback, New PortForwarding())
    End Sub

    Private Function OpenPort(ByVal ports() As Integer) As PortForwarding
        Dim pf As New PortForwarding

        pf.Success = True
        Dim TPort As Integer
        For Each TPort In ports
            ' And, not AndAlso, so every port is tried for both protocols even after a failure.
            ' Success stays True only if all calls succeed, and an empty array leaves it True.
            pf.Success = pf.Success And UPnPClient.UPnPClient.OpenFirewallPort(TPort, ProtocolType.Tcp) _
                                    And UPnPClient.UPnPClient.OpenFirewallPort(TPort, ProtocolType.Udp)
        Next TPort
        ' After the loop TPort holds the last port, so only that port's UDP status is queried.
        UPnPClient.UPnPClient.GetPortStatus(TPort, ProtocolType.Udp, APP.Name)
        Return pf
    End Function

    Private Function ClosePort(ByVal ports() As Integer) As PortForwarding
        Dim pf As New PortForwarding

        pf.Success = True
        Dim TPort As Integer
        If Not ports Is Nothing Then
            For Each TPort In ports
                pf.Success = pf.Success And UPnPClient.UPnPClient.CloseFirewallPort(TPort, ProtocolType.Tcp) _
                                        And UPnPClient.UPnPClient.CloseFirewallPort(TPort, ProtocolType.Udp)
            Next TPort
        End If
        UPnPClient.UPnPClient.GetPortStatus(TPort, ProtocolType.Udp, APP.Name)
        Return pf
    End Function

    Private Sub PortCallback(ByVal ar As IAsyncResult)
        ' This is the callback function for when the portmap task is complete.
        ' At this point we should be able to examine the state of the task and take
        ' any actions needed.
        Try
            ' Only a fully successful task sets WORK_UPnP and refreshes the title; failures and
            ' exceptions change nothing. The title is refreshed on the form's own thread, whose
            ' MainForm is the one shown.
            If CType(CType(ar, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ThreadMethodDlg).EndInvoke(ar).Success Then
                Consts.WORK_UPnP = True
                Application.OpenForms(0).Invoke(New PacketMonitor.InvokeDelegate(AddressOf PacketMonitor.SetLabelTitle))
            End If
        Catch ex As Exception
        End Try
    End Sub


    Structure PortForwarding
        Dim Success As Boolean
        Dim Port As Integer
        Dim Protocol As System.Net.Sockets.ProtocolType

    End Structure


#End Region
End Module
End Namespace
