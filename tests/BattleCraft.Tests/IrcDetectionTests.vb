''' <summary>
''' IRC detection and address learning and the relay switch that follows it, fed
''' through PacketFilter.Entry as the packet monitor would.
''' </summary>
Public Class IrcDetectionTests

    ''' <summary>
    ''' Restarts the program, then clears the learned IRC address, the channel preference and both
    ''' address lists, so every test begins with no address known; calling it with no channels
    ''' leaves CHANNELS empty.
    ''' </summary>
    Private Shared Function Listen(ByVal ParamArray Channels() As String) As MainForm
        Dim F As MainForm = Restart()
        Consts.IRC_Monitor_LocalIP = Nothing
        With Consts.Preference
            .CHANNELS = Channels : .CHANNELS_MAX = Channels.Length
            .IP_LIST.Clear()
        End With
        UI(Sub() F.ListView_IP.Items.Clear())
        Return F
    End Function

    ''' <summary>
    ''' Each row as "name address", read on the UI thread in list order.
    ''' </summary>
    Private Shared Function Rows(ByVal F As MainForm) As String()
        Return UI(Function() F.ListView_IP.Items.Cast(Of ListViewItem).Select(Function(I) I.Text & " " & I.SubItems(1).Text).ToArray)
    End Function

    <Fact>
    Public Sub FirstIrcTextEndsStartUpAndListedChannelsTeachAddresses()
        Dim F As MainForm = Listen("#bc")
        Assert.False(UI(Function() F.MENU_ENABLE.Enabled))
        PacketFilter.Entry(Tcp("127.0.0.1", Here, ":ann!u@127.0.0.8 PRIVMSG #bc :hi" & vbCrLf &
                                                   ":bob!u@127.0.0.9 PRIVMSG #other :hi" & vbCrLf &
                                                   ":cat!u@127.0.0.10 JOIN :#BC" & vbCrLf &
                                                   ":irc 352 me #bc ~dan 127.0.0.11 irc dan H :0 Dan" & vbCrLf))
        Assert.Equal(IPAddress.Parse(Here), Consts.IRC_Monitor_LocalIP)
        ' Detection is expected to enable and check the menu, stop the icon animation and show the
        ' window, which is then hidden.
        Assert.True(UI(Function() F.MENU_ENABLE.Enabled AndAlso F.MENU_ENABLE.Checked AndAlso Not F.IconAnimator.Enabled))
        Assert.True(UI(Function() F.Visible))
        UI(Sub() F.HideWindow())
        ' Only lines in #bc add rows, with the JOIN's #BC matched regardless of case, and the
        ' newest comes first, so cat comes before ann; bob's #other line and dan's 352 reply are
        ' expected only to give nicknames through IP2Nick.
        Assert.Equal({"cat 127.0.0.10", "ann 127.0.0.8"}, Rows(F))
        Assert.Equal({"cat", "ann"}, Consts.Preference.IP_LIST.Select(Function(U) U.Name))
        Assert.Equal("bob", IP_Collection.IP2Nick.GetNick({127, 0, 0, 9}))
        Assert.Equal("dan", IP_Collection.IP2Nick.GetNick({127, 0, 0, 11}))
        Assert.Equal("???", IP_Collection.IP2Nick.GetNick({127, 0, 0, 99}))
    End Sub

    <Fact>
    Public Sub WithNoChannelListedEveryChannelTeachesAndHostsMustResolve()
        Dim F As MainForm = Listen()
        ' With CHANNELS empty, bob's #other line is listed, eve's host does not resolve and is
        ' dropped, and gil's NOTICE adds no row.
        PacketFilter.Entry(Tcp("127.0.0.1", Here, ":bob!u@127.0.0.9 PRIVMSG #other :hi" & vbCrLf &
                                                   ":eve!u@no-such-host.invalid JOIN :#x" & vbCrLf &
                                                   ":gil!u@127.0.0.13 NOTICE #x :hi" & vbCrLf))
        Assert.Equal({"bob 127.0.0.9"}, Rows(F))
    End Sub

    <Fact>
    Public Sub TheListKeepsIplistMaxPlusOneAddressesNewestFirst()
        Dim F As MainForm = Listen()
        ' An IPLIST_MAX of 1 keeps two rows: 21 gives [21], 22 gives [22, 21], 23 gives [23, 22]
        ' and drops 21, and the repeated 22 moves to the front, giving [22, 23] with no duplicate.
        Consts.Preference.IPLIST_MAX = 1
        Try
            For Each N As Integer In {21, 22, 23, 22}
                PacketFilter.Entry(Tcp("127.0.0.1", Here, ":p" & N & "!u@127.0.0." & N & " PRIVMSG #c :hi" & vbCrLf))
            Next
            Assert.Equal({"p22 127.0.0.22", "p23 127.0.0.23"}, Rows(F))
            Assert.Equal({"p22", "p23"}, Consts.Preference.IP_LIST.Select(Function(U) U.Name))
            ' The test also expects IsBytesSame to give False for an empty array against a
            ' four-byte one.
            Assert.False(BattleCraft.Math.IsBytesSame({}, {127, 0, 0, 22}))
        Finally
            ' The value is restored in Finally because the preference is shared module state, and
            ' 9 is the value a new install gets.
            Consts.Preference.IPLIST_MAX = 9
        End Try
    End Sub

    <Fact>
    Public Sub PeekHostTakesWhatFollowsTheAtSign()
        ' Only the first @ counts, so the @x in the message text is not taken; with no @, the
        ' prefix up to the first space comes back with its colon.
        Assert.Equal("h1", TCP_Filter.PeekHost(":ann!u@h1 PRIVMSG #c :hi @x"))
        Assert.Equal(":irc.example", TCP_Filter.PeekHost(":irc.example NOTICE * :hi"))
    End Sub

    <Fact>
    Public Sub TheRelaySwitchesFromTheMenuAndTheIconOnceIrcIsFound()
        Dim F As MainForm = Listen()
        ' The first click already sets APP_ENABLE, before any IRC text has arrived.
        UI(Sub() F.MENU_ENABLE.PerformClick())
        Assert.True(Consts.APP_ENABLE)
        PacketFilter.Entry(Tcp("127.0.0.1", Here, ":ann!u@127.0.0.8 JOIN :#c" & vbCrLf))
        UI(Sub() F.MENU_ENABLE.PerformClick())
        Assert.False(Consts.APP_ENABLE)
        Assert.False(UI(Function() F.MENU_ENABLE.Checked))
        ' The double-click is raised through NotifyIcon's protected OnMouseDoubleClick and is
        ' expected to switch the relay back on and check the menu.
        UI(Sub() GetType(NotifyIcon).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.NotifyIcon, {New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)}))
        Assert.True(Consts.APP_ENABLE)
        Assert.True(UI(Function() F.MENU_ENABLE.Checked))
    End Sub
End Class
