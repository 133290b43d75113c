''' <summary>
''' The UDP relay and the realtime game search, fed through PacketFilter.Entry.
''' </summary>
Public Class RelayTests

    ''' <summary>
    ''' Each address becomes both the name and the IP of a list entry; PORTS_MAX follows the port
    ''' count; realtime search is off unless a test turns it on; the result is saved to the file.
    ''' </summary>
    Private Shared Sub List(ByVal Ports() As Integer, ByVal ParamArray Addresses() As String)
        Start()
        With Consts.Preference
            .PORTS = Ports : .PORTS_MAX = Ports.Length
            .IP_LIST = Addresses.Select(Function(A) New UserInfo With {.Name = A, .IP = IPAddress.Parse(A).GetAddressBytes}).ToList
            .Realtime = False
        End With
        XML.Save(False)
    End Sub

    <Fact>
    Public Sub ABroadcastToAListedPortReachesTheListWithItsChecksumRenewed()
        List({7300}, Here)
        ' The flag is cleared so that the assertion at the end can show that the relay set it.
        Consts.WORK_PACKETSENDER = False
        Using Player As New UdpClient(New IPEndPoint(IPAddress.Parse(Here), 7300))
            ' The only listed address is this PC, so the player socket bound there on the listed
            ' port receives the payload unchanged.
            PacketFilter.Entry(Udp(Here, "255.255.255.255", 7301, 7300, {1, 2, 3}))
            Assert.Equal({1, 2, 3}, Receive(Player))
        End Using
        Assert.True(Consts.WORK_PACKETSENDER)
    End Sub

    <Fact>
    Public Sub OnlyListedPortsAreRelayedUnlessPortZeroIsListed()
        List({7300}, Here)
        Using Player As New UdpClient(New IPEndPoint(IPAddress.Parse(Here), 7302))
            ' Port 7302 is not listed, so nothing arrives within one second, whether the broadcast
            ' comes from this PC or from 127.0.0.1.
            PacketFilter.Entry(Udp(Here, "255.255.255.255", 7301, 7302, {4}))
            Assert.Null(Receive(Player, 1))
            PacketFilter.Entry(Udp("127.0.0.1", "255.255.255.255", 7301, 7302, {5}))
            Assert.Null(Receive(Player, 1))

            ' Listing port 0 makes every destination port relayed, including 7302.
            List({0, 7300}, Here)
            PacketFilter.Entry(Udp(Here, "255.255.255.255", 7301, 7302, {6}))
            Assert.Equal({6}, Receive(Player))
        End Using
    End Sub

    <Fact>
    Public Sub RenewedChecksumIsTheChecksumForTheNewDestination()
        Dim Sent As StateObject = Udp("192.0.2.10", "255.255.255.255", 6112, 6112, {&HF7, &H2F, 5, 0, 9})
        ' The IPv4 header built by Udp has IHL 5, so skipping 20 bytes leaves the UDP header and
        ' payload.
        Dim Datagram() As Byte = Sent.buffer.Skip(20).ToArray
        For Each Destination As String In {Here, "198.51.100.255", "0.0.0.1"}
            ' Renew must rewrite the checksum for each new destination address; Checksum then sums
            ' to 0xFFFF and returns 0, including for a subnet broadcast and for 0.0.0.1.
            Dim Renewed() As Byte = UDP_Packet.PacketForwarding.Edit.Renew(Datagram, IPAddress.Parse(Destination).GetAddressBytes)
            Assert.Equal(0, Checksum("192.0.2.10", Destination, Renewed))
        Next
    End Sub

    <Fact>
    Public Sub RealtimeSearchAsksTheLocalGameAndSendsTheSearchAgainWhenItAnswers()
        List({6112}, Here)
        Consts.Preference.Realtime = True
        Dim Game As New Stubs.WC3Game
        Game.Start()
        Try
            Using Player As New UdpClient(New IPEndPoint(IPAddress.Parse(Here), 6112))
                Dim Search() As Byte = WC3Packet(&H2F, {&H50, &H58, &H33, &H57, 26, 0, 0, 0, 0, 0, 0, 0})
                PacketFilter.Entry(Udp(Here, "255.255.255.255", 6112, 6112, Search))
                ' The search is relayed once at once; a second copy must arrive within six
                ' seconds, after the local game stub has answered.
                Assert.Equal(Search, Receive(Player))
                Assert.Equal(Search, Receive(Player, 6))
                Assert.True(Game.Answered > 0)
            End Using
        Finally
            Consts.Preference.Realtime = False
            Game.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AWarcraftPacketNamesItsOwnLength()
        ' The length byte must equal the whole array: ID 0x2F with two body bytes makes 6, and the
        ' ID test is skipped when no ID is given.
        Assert.True(WC3.IsWC3Packet(WC3Packet(&H2F, {0, 0}), &H2F))
        Assert.True(WC3.IsWC3Packet(WC3Packet(&H31, {0})))
        Assert.False(WC3.IsWC3Packet(WC3Packet(&H2F, {0, 0}), &H31))
        ' The length byte says 5 but the array holds 6 bytes, so the packet is rejected.
        Assert.False(WC3.IsWC3Packet(WC3Packet(&H2F, {0}).Concat({0}).ToArray, &H2F))
        Assert.False(WC3.IsWC3Packet({&HF7, &H2F}))
    End Sub

    <Fact>
    Public Sub HeaderLengthsAndTheBroadcastTestFollowTheHeaders()
        Dim Segment() As Byte = Tcp(Here, Here, "payload").buffer
        ' 0x46 sets IHL to 6 words, so the IP header is 24 bytes and four option bytes are
        ' inserted after byte 20.
        Segment(0) = &H46
        Segment = Segment.Take(20).Concat({0, 0, 0, 0}).Concat(Segment.Skip(20)).ToArray
        ' The TCP data offset byte moves to 24 + 12; 0x60 means 6 words, a 24-byte TCP header.
        Segment(24 + 12) = &H60
        Assert.Equal(24, Packet.HeaderLength(Segment, HeaderType.IP))
        ' The TCP and UDP lengths include the IP header: 24 + 24 = 48 and 24 + 8 = 32.
        Assert.Equal(48, Packet.HeaderLength(Segment, HeaderType.TCP))
        Assert.Equal(32, Packet.HeaderLength(Segment, HeaderType.UDP))
        Assert.True(rawPacket.IsBroadcast({255, 255, 255, 255}))
        Assert.False(rawPacket.IsBroadcast({10, 77, 0, 255}))
    End Sub
End Class
