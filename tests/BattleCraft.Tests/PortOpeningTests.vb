Imports BattleCraft.UPnPClient

Public Class PortOpeningTests
    <Fact>
    Public Sub SavingWithPortOpeningMapsEveryPortAtTheGatewayAndQuitDeletesThem()
        Dim F As MainForm = Start()
        ' Clearing the success flag first means the title can read 成功 only after saving has mapped
        ' the ports again.
        Consts.WORK_UPnP = False
        UI(Sub()
               F.ShowWindow()
               F.TabMenu.SelectedTab = F.Tab_OTHER
               F.CB_UPnP.Checked = True
               F.BTN_SAVE.PerformClick()
               F.ShowWindow()
           End Sub)
        ' The title is polled on the UI thread until the success text appears, rather than read
        ' once right after the click.
        WaitFor(Function() UI(Function() F.LABEL_TITLE.Text.Contains("Port開放：成功")))
        ' Port 6112 must be mapped for both TCP and UDP under the description BattleCraft.
        For Each Protocol As ProtocolType In {ProtocolType.Tcp, ProtocolType.Udp}
            Assert.True(UPnPClient.GetPortStatus(6112, Protocol, "BattleCraft"))
        Next

        Quit()
        For Each Protocol As ProtocolType In {ProtocolType.Tcp, ProtocolType.Udp}
            Assert.False(UPnPClient.GetPortStatus(6112, Protocol, "BattleCraft"))
        Next
        ' Turning port opening off and saving stops later tests that start the program from
        ' mapping ports.
        Consts.Preference.UseUPnP = False
        XML.Save(False)
    End Sub
End Class

Public Class UPnPClientTests
    <Fact>
    Public Sub OnlyAMappingDescribedAsTheProgramCountsAsItsOwn()
        Dim G As New Stubs.Gateway("127.0.0.5")
        G.Start()
        Try
            ' The gateway already maps 7100/UDP to this PC under another description, so the
            ' status check must not count it; after OpenFirewallPort the same port reads as the
            ' program's own.
            G.Mappings("7100/UDP") = {Here, "Other program"}
            Assert.False(UPnPClient.GetPortStatus(Here, "127.0.0.5", 7100, ProtocolType.Udp, "BattleCraft"))
            Assert.True(UPnPClient.OpenFirewallPort(Here, "127.0.0.5", 7100, ProtocolType.Udp))
            Assert.True(UPnPClient.GetPortStatus(Here, "127.0.0.5", 7100, ProtocolType.Udp, "BattleCraft"))
        Finally
            G.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AGatewayOfferingOnlyWANPPPConnectionIsUsedThroughIt()
        ' This gateway offers only the WANPPPConnection service, so opening and closing can only
        ' succeed through that service.
        Dim G As New Stubs.Gateway("127.0.0.6", "urn:schemas-upnp-org:service:WANPPPConnection:1")
        G.Start()
        Try
            Assert.True(UPnPClient.OpenFirewallPort(Here, "127.0.0.6", 7200, ProtocolType.Tcp))
            ' The stub keys mappings as port/PROTOCOL and holds the internal client and the
            ' description for each.
            Assert.Equal({Here, "BattleCraft"}, G.Mappings("7200/TCP"))
            Assert.True(UPnPClient.CloseFirewallPort(Here, "127.0.0.6", 7200, ProtocolType.Tcp))
            Assert.Empty(G.Mappings)
        Finally
            G.Stop()
        End Try
    End Sub
End Class
