''' <summary>
''' The IRC proxy, the game announce and the join notice, against ngircd on
''' 127.0.0.1:6667.
''' </summary>
Public Class ProxyTests

    ''' <summary>
    ''' The proxy reads its server, ports and channels from Consts.Preference, so these must be set
    ''' before a proxy is created; only #bc is used, with a limit of one channel.
    ''' </summary>
    Private Shared Sub PointAtTheServer(ByVal LocalPort As Integer)
        With Consts.Preference
            .IRC_SERVER = "127.0.0.1 (ngircd)" : .IRC_REMOTEPORT = 6667 : .IRC_LOCALPORT = LocalPort
            .CHANNELS = {"#bc"} : .CHANNELS_MAX = 1
        End With
    End Sub

    ''' <summary>
    ''' A client joined to #bc through a new proxy on LocalPort.
    ''' </summary>
    Private Shared Function Connect(ByVal LocalPort As Integer, ByVal Nick As String) As IrcClient
        ' The order matters: preferences first, then CreateNewProxy, so that the proxy listens on
        ' LocalPort; waiting for numeric 366, the end of the names list, shows that the join has
        ' gone through.
        Start()
        PointAtTheServer(LocalPort)
        APP.CreateNewProxy(Nothing, 0, 0)
        Dim Client As New IrcClient(LocalPort, Nick)
        Client.Send("JOIN #bc")
        Client.WaitFor(" 366 ")
        Return Client
    End Function

    <Fact>
    Public Sub AnEnabledProxyJoinsItsClientToTheServer()
        Start()
        PointAtTheServer(6666)
        ' The proxy is enabled in the saved settings and the program is restarted, so the proxy
        ' comes up from the configuration file; GlobalIP is cleared so that only the proxy can set
        ' it.
        Consts.Preference.IRC_USEPROXY = True
        XML.Save(False)
        Consts.GlobalIP = Nothing
        Restart()
        Try
            Using Bob As New IrcClient(6667, "bob"), Ann As New IrcClient(6666, "ann")
                Bob.Send("JOIN #bc")
                Bob.WaitFor(" 366 ")
                ' The proxy takes its nick from the NICK line that Ann's client sent, before Ann
                ' joins any channel.
                Assert.Equal("ann", APP.IRC.P.MyNick)
                Ann.Send("JOIN #bc")
                Ann.WaitFor(" 366 ")
                ' The proxy learns the global address from the host in Ann's own JOIN echo, which
                ' here is 127.0.0.1.
                Assert.Equal(IPAddress.Loopback, Consts.GlobalIP)
                Ann.Send("PRIVMSG #bc :hello there")
                Assert.Equal(":ann!~ann@127.0.0.1 PRIVMSG #bc :hello there", Bob.WaitFor("PRIVMSG"))

                Using Cid As New IrcClient(6666, "cid")
                    ' A second client on the same proxy port gets nothing through to Ann within
                    ' the wait, and the proxy's nick becomes the newest client's.
                    Assert.Null(Ann.WaitFor("never"))
                    Assert.Equal("cid", APP.IRC.P.MyNick)
                End Using
            End Using
        Finally
            ' The proxy is switched off and the program restarted even on failure, so later tests
            ' start without it.
            Consts.Preference.IRC_USEPROXY = False
            XML.Save(False)
            Restart()
        End Try
    End Sub

    <Fact>
    Public Sub TheClientIsGreetedOnUserWithTheBanner()
        Start()
        PointAtTheServer(6672)
        APP.CreateNewProxy(Nothing, 0, 0)
        ' A raw TcpClient is used so that the banner's exact lines can be read.
        Using Client As New TcpClient("127.0.0.1", 6672), Reader As New IO.StreamReader(Client.GetStream)
            Dim Hello() As Byte = Text.Encoding.ASCII.GetBytes("NICK dot" & vbCrLf & "USER dot 0 * :dot" & vbCrLf)
            Client.GetStream.Write(Hello, 0, Hello.Length)
            ' The banner opens and closes with a numeric 372 line of 49 equals signs.
            Dim Rule As String = ":BattleCraft.1.0.0 372 * :" & New String("="c, 49)
            Assert.Equal(Rule, Reader.ReadLine())
            Dim Welcome As New List(Of String)
            ' Reading stops at the second rule, so Welcome holds the welcome line and the closing
            ' rule.
            Do
                Welcome.Add(Reader.ReadLine())
            Loop Until Welcome.Last = Rule
            Assert.Equal(":BattleCraft.1.0.0 372 * :           Welcome to " & APP.Version_Name & "." & vbCrLf & Rule, Join(Welcome.ToArray, vbCrLf))
        End Using
    End Sub

    <Fact>
    Public Sub AGameCreatedIsToldToTheClientAndTheChannelsOncePerGame()
        Consts.Preference.AnnounceGameCreation = True
        Dim Game As New Stubs.WC3Game With {.MapPath = "EchoIsles.w3m"}
        Game.Start()
        Using Bob As New IrcClient(6667, "bob2"), Ann As IrcClient = Connect(6670, "ann2")
            Bob.Send("JOIN #bc")
            Bob.WaitFor(" 366 ")
            Consts.GlobalIP = IPAddress.Parse("127.0.0.3")
            ' ID 0x31 with a 12-byte body gives a 16-byte packet, whose length byte is 16.
            Dim Created() As Byte = WC3Packet(&H31, {&H50, &H58, &H33, &H57, 26, 0, 0, 0, 42, 0, 0, 0})
            PacketFilter.Entry(Udp(Here, "255.255.255.255", 6112, 6112, Created))
            ' The same creation broadcast is fed twice, but it may be told only once.
            PacketFilter.Entry(Udp(Here, "255.255.255.255", 6112, 6112, Created))
            ' Chr(2) is IRC bold, Chr(3) followed by 04 sets colour 04, and Chr(15) resets the
            ' formatting.
            Dim Told As String = Chr(2) & "WarCraft 3のゲームを作成(" & Chr(3) & "04127.0.0.3" & Chr(15) & Chr(2) & ") - [EchoIsles.w3m]" & Chr(15)
            ' The proxy's own client gets the announcement as a NOTICE from the program, while the
            ' channel gets it as a PRIVMSG under ann2's nick, which Bob sees.
            Assert.Equal(":BattleCraft@1.0.0 NOTICE #bc :" & Told, Ann.WaitFor("NOTICE"))
            Assert.Equal(":ann2!~ann2@127.0.0.1 PRIVMSG #bc :" & Told, Bob.WaitFor("PRIVMSG"))
            Assert.Null(Ann.WaitFor("NOTICE"))
            Game.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub AJoinRequestNamesThePlayerAndTheNickLearntForItsAddress()
        Consts.Preference.IndicateJoinedPeople = True
        Using Ann As IrcClient = Connect(6671, "ann3")
            IP_Collection.IP2Nick.Add("127.0.0.12", "eve")
            For Each Player As String In {"Thrall", "Jaina"}
                ' The join body is 15 zero bytes, then the player name ended by a NUL, then one
                ' more byte.
                Dim Join() As Byte = WC3Packet(&H1E, New Byte(14) {}.Concat(Text.Encoding.UTF8.GetBytes(Player & vbNullChar & "x")).ToArray)
                PacketFilter.Entry(Tcp(If(Player = "Thrall", "127.0.0.12", "127.0.0.14"), Here, Join))
            Next
            Assert.Equal(":BattleCraft@1.0.0 NOTICE #bc :" & Chr(3) & "03Thrall(eve) がゲームに参加しました。" & Chr(15), Ann.WaitFor("NOTICE"))
            Assert.Contains("Jaina(???)", Ann.WaitFor("NOTICE"))

            ' With CHANNELS_MAX at 0 and a body of 16 zero bytes, no notice may follow.
            Consts.Preference.CHANNELS_MAX = 0
            PacketFilter.Entry(Tcp("127.0.0.12", Here, WC3Packet(&H1E, New Byte(15) {})))
            Assert.Null(Ann.WaitFor("NOTICE"))
        End Using
    End Sub

    <Fact>
    Public Sub NickAndGlobalAddressAreReadFromTheirLines()
        Dim Bytes = Function(S As String) Text.Encoding.ASCII.GetBytes(S)
        ' A NICK command is matched in any case, and the first one wins, so Zed is returned rather
        ' than Other.
        Assert.Equal("Zed", IRC.GrabNick(Bytes("USER z 0 * :z" & vbCrLf & "nick Zed" & vbCrLf & "NICK Other" & vbCrLf), "old"))
        ' NICK inside a PRIVMSG's trailing text is not a command, so the old nick is kept.
        Assert.Equal("old", IRC.GrabNick(Bytes("PRIVMSG #c :NICK x" & vbCrLf), "old"))
        Consts.GlobalIP = Nothing
        ' The global address is taken only from a JOIN line whose prefix nick is the given one; a
        ' PRIVMSG, or a JOIN by another nick, leaves it Nothing.
        IRC.GrabGlobalIP("me", Bytes(":x!u@127.0.0.4 PRIVMSG #c :hi" & vbCrLf))
        Assert.Null(Consts.GlobalIP)
        IRC.GrabGlobalIP("me", Bytes(":x!u@127.0.0.4 JOIN :#c" & vbCrLf))
        Assert.Null(Consts.GlobalIP)
        IRC.GrabGlobalIP("me", Bytes(":me!u@127.0.0.5 JOIN :#c" & vbCrLf))
        Assert.Equal(IPAddress.Parse("127.0.0.5"), Consts.GlobalIP)
    End Sub
End Class
