''' <summary>
''' The settings window and its lists, reached through the tray menu and the controls.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Opens the settings window from the tray menu on a tab, whose buttons can then be clicked.
    ''' </summary>
    Private Shared Function Open(Optional ByVal Tab As String = "Tab_Channel") As MainForm
        ' The window is opened through the tray menu item, and the tab is picked by its page name.
        Dim F As MainForm = Start()
        UI(Sub()
               F.MENU_CONFIG.PerformClick()
               F.TabMenu.SelectedTab = F.TabMenu.TabPages(Tab)
           End Sub)
        Return F
    End Function

    Private Shared Function Items(ByVal List As ListBox) As String()
        ' List items are read on the UI thread, which owns the control.
        Return UI(Function() List.Items.Cast(Of Object).Select(Function(I) I.ToString).ToArray)
    End Function

    Private Shared Function Clipboard() As String
        ' The clipboard is read on the UI thread, since Windows Forms clipboard calls need an STA
        ' thread.
        Return UI(Function() Windows.Forms.Clipboard.GetText)
    End Function

    <Fact>
    Public Sub TheMenuShowsTheSavedPreferencesAndEachTabItsHelp()
        Start()
        With Consts.Preference
            ' The preferences are set before Open, so the window must load them when it is shown.
            .CHANNELS = {"#bc"} : .CHANNELS_MAX = 1 : .PORTS = {6112, 6113} : .PORTS_MAX = 2 : .IPLIST_MAX = 4
            .IP_LIST = New List(Of UserInfo) From {New UserInfo With {.Name = "ann", .IP = {127, 0, 0, 8}}}
            .IRC_SERVER = "irc.example (Example)" : .IRC_REMOTEPORT = 6669 : .Realtime = True
        End With
        Dim F As MainForm = Open()
        Try
            ' A freshly opened window has nothing changed, so Save starts disabled.
            Assert.True(UI(Function() F.Visible AndAlso Not F.BTN_SAVE.Enabled))
            Assert.Equal({"#bc"}, Items(F.List_CHANNEL))
            Assert.Equal({"6112", "6113"}, Items(F.List_PORT))
            ' The address is shown in the second column; the first holds the name.
            Assert.Equal("127.0.0.8", UI(Function() F.ListView_IP.Items(0).SubItems(1).Text))
            ' The spinner shows IPLIST_MAX plus one, so 4 appears as 5.
            Assert.Equal(5, UI(Function() F.NUM_ADDRMAX.Value))
            Assert.Equal("irc.example (Example)", UI(Function() F.LIST_IRC_SERVER.Text))
            Assert.Equal(6669, UI(Function() F.IRC_SERVER_PORT.Value))
            Assert.True(UI(Function() F.CHECK_REALTIME.Checked))
            ' Each of these four tabs shows help text; Other shows none and puts the status in
            ' LABEL_TITLE instead.
            For Each Tab As TabPage In {F.Tab_Ports, F.Tab_Channel, F.Tab_IPAddress, F.Tab_IRC}
                UI(Sub() F.TabMenu.SelectedTab = Tab)
                Assert.NotEmpty(UI(Function() F.INFO.Text))
            Next
            UI(Sub() F.TabMenu.SelectedTab = F.Tab_OTHER)
            Assert.Empty(UI(Function() F.INFO.Text))
            Assert.Contains("IRCモニタ：", UI(Function() F.LABEL_TITLE.Text))
        Finally
            ' Realtime is reset and the window hidden even on failure, so later tests start the
            ' same way.
            Consts.Preference.Realtime = False
            UI(Sub() F.HideWindow())
        End Try
    End Sub

    <Fact>
    Public Sub ChannelsAreAddedOnceIgnoringCaseAndDeletedCopiedAndCut()
        Dim F As MainForm = Open()
        UI(Sub()
               F.List_CHANNEL.Items.Clear()
               ' Both the button and Enter add an entry; " #beta " is trimmed, an empty text adds
               ' nothing, and "#ALPHA" replaces "#Alpha" instead of adding a second entry.
               F.TXT_CHANNEL.Text = "#Alpha" : F.BTN_ADDCH.PerformClick()
               F.TXT_CHANNEL.Text = " #beta " : Press(F.TXT_CHANNEL, Keys.Enter)
               F.TXT_CHANNEL.Text = "" : F.BTN_ADDCH.PerformClick()
               F.TXT_CHANNEL.Text = "#ALPHA" : Press(F.TXT_CHANNEL, Keys.Enter)
               F.TXT_CHANNEL.Text = "#gamma" : F.BTN_ADDCH.PerformClick()
           End Sub)
        Assert.Equal({"#ALPHA", "#beta", "#gamma"}, Items(F.List_CHANNEL))
        ' Any change enables Save, and a successful add clears the text box.
        Assert.True(UI(Function() F.BTN_SAVE.Enabled AndAlso F.TXT_CHANNEL.Text = ""))

        UI(Sub()
               F.List_CHANNEL.SelectedItems.Clear()
               F.List_CHANNEL.SetSelected(0, True) : F.List_CHANNEL.SetSelected(1, True)
               ' Ctrl+C and the copy menu put the selected channels on the clipboard, one per
               ' line, in list order.
               Press(F.List_CHANNEL, Keys.Control Or Keys.C)
           End Sub)
        Assert.Equal("#ALPHA" & vbCrLf & "#beta", Clipboard())
        UI(Sub() F.MENU_CHList_COPY.PerformClick())
        Assert.Equal("#ALPHA" & vbCrLf & "#beta", Clipboard())
        UI(Sub()
               F.List_CHANNEL.SelectedItems.Clear() : F.List_CHANNEL.SelectedItem = "#beta"
               ' Cutting copies the selected channel and then removes it from the list.
               Press(F.List_CHANNEL, Keys.Control Or Keys.X)
           End Sub)
        Assert.Equal("#beta", Clipboard())
        Assert.Equal({"#ALPHA", "#gamma"}, Items(F.List_CHANNEL))

        UI(Sub()
               F.List_CHANNEL.Items.Remove("#ALPHA") : F.List_CHANNEL.Items.AddRange({"#d", "#e", "#f"})
               ' The button, the Delete key, the delete menu and the cut menu all remove the
               ' selected channel; cut also copies it.
               F.List_CHANNEL.SelectedItem = "#d" : F.BTN_DELCH.PerformClick()
               F.List_CHANNEL.SelectedItems.Clear() : F.List_CHANNEL.SelectedItem = "#e" : Press(F.List_CHANNEL, Keys.Delete)
               F.List_CHANNEL.SelectedItems.Clear() : F.List_CHANNEL.SelectedItem = "#f" : F.Menu_CHList_DELETE.PerformClick()
               F.List_CHANNEL.SelectedItems.Clear() : F.List_CHANNEL.SelectedItem = "#gamma" : F.Menu_CHList_CUT.PerformClick()
           End Sub)
        Assert.Empty(Items(F.List_CHANNEL))
        Assert.Equal("#gamma", Clipboard())
        ' The copy/cut/delete menu belongs to the channel list itself, not to the tab control.
        Assert.Same(F.List_CHANNEL.ContextMenuStrip, F.Menu_CHList_CUT.Owner)
        Assert.Null(F.TabMenu.ContextMenuStrip)
        UI(Sub() F.HideWindow())
    End Sub

    <Fact>
    Public Sub AddressesAreAddedNewestFirstUpToTheLimitAndCopiedCutAndPasted()
        Dim F As MainForm = Open("Tab_IPAddress")
        ' The limit is set after Open; the list then keeps at most IPLIST_MAX + 1 = 3 rows.
        Consts.Preference.IPLIST_MAX = 2
        Dim Rows = Function() UI(Function() F.ListView_IP.Items.Cast(Of ListViewItem).Select(Function(I) I.Text & "=" & I.SubItems(1).Text).ToArray)
        Try
            UI(Sub()
                   F.ListView_IP.Items.Clear()
                   F.TXT_IP.Text = "127.0.0.7" : F.BTN_IP_ADD.PerformClick()
                   F.TXT_IP.Text = " localhost " : Press(F.TXT_IP, Keys.Enter)
                   F.TXT_IP.Text = "127.0.0.7" : F.BTN_IP_ADD.PerformClick()
               End Sub)
            Assert.Equal({"=127.0.0.7", "=127.0.0.1"}, Rows())
            ' An unresolvable host brings up a message box, answered with OK, and no row is added.
            Assert.Equal("値が不正です", Answer(Sub()
                                                 F.TXT_IP.Text = "no such host"
                                                 F.BTN_IP_ADD.PerformClick()
                                             End Sub, DialogResult.OK))
            Assert.Equal(2, Rows().Length)

            UI(Sub()
                   F.ListView_IP.Items(1).Selected = True
                   F.Menu_IPList_CUT.PerformClick()
               End Sub)
            ' A cut row is copied as name, tab, address; this row has no name.
            Assert.Equal(vbTab & "127.0.0.1", Clipboard())
            ' Each pasted line is added on top in turn, so the last line ends first; "bad line"
            ' adds nothing.
            UI(Sub() Windows.Forms.Clipboard.SetText("ann" & vbTab & "127.0.0.8" & vbCrLf & "bad line" & vbCrLf & "127.0.0.9"))
            UI(Sub() Press(F.ListView_IP, Keys.Control Or Keys.V))
            Assert.Equal({"=127.0.0.9", "ann=127.0.0.8", "=127.0.0.7"}, Rows())
            UI(Sub()
                   Windows.Forms.Clipboard.SetText("127.0.0.10")
                   F.Menu_IPList_PASTE.PerformClick()
               End Sub)
            Assert.Equal({"=127.0.0.10", "=127.0.0.9", "ann=127.0.0.8"}, Rows())
            Assert.Same(F.ListView_IP.ContextMenuStrip, F.Menu_IPList_PASTE.Owner)

            UI(Sub()
                   For Each Row As ListViewItem In F.ListView_IP.Items
                       Row.Selected = (Row.Index > 0)
                   Next
                   ' Row 0 is left unselected, so only the two lower rows are copied, in list
                   ' order.
                   Press(F.ListView_IP, Keys.Control Or Keys.C)
               End Sub)
            Assert.Equal(vbTab & "127.0.0.9" & vbCrLf & "ann" & vbTab & "127.0.0.8", Clipboard())
            UI(Sub() F.Menu_IPList_COPY.PerformClick())
            Assert.Equal(vbTab & "127.0.0.9" & vbCrLf & "ann" & vbTab & "127.0.0.8", Clipboard())
            UI(Sub() Press(F.ListView_IP, Keys.Delete))
            Assert.Equal({"=127.0.0.10"}, Rows())
            UI(Sub() F.BTN_IP_DEL.PerformClick())
            ' The row is gone only after it is selected and cut with Ctrl+X.
            UI(Sub() F.ListView_IP.Items(0).Selected = True)
            UI(Sub() Press(F.ListView_IP, Keys.Control Or Keys.X))
            Assert.Empty(Rows())

            Consts.Preference.IP_LIST = New List(Of UserInfo) From {New UserInfo With {.Name = "bob", .IP = {127, 0, 0, 9}}}
            ' Ctrl+R reloads the list from IP_LIST and drops the edits made in the window.
            UI(Sub() Press(F.ListView_IP, Keys.Control Or Keys.R))
            Assert.Equal({"bob=127.0.0.9"}, Rows())
        Finally
            ' 9 is the limit written on a first start.
            Consts.Preference.IPLIST_MAX = 9
            UI(Sub() F.HideWindow())
        End Try
    End Sub

    <Fact>
    Public Sub PortsKeepNumericOrderAndPortZeroRelaysEveryPort()
        Dim F As MainForm = Open("Tab_Ports")
        UI(Sub()
               F.List_PORT.Items.Clear()
               ' 80 is added twice and 0 is added through Enter; the list keeps each port once, in
               ' numeric rather than insertion order.
               For Each Port As Integer In {6112, 80, 443, 80}
                   F.NUM_PORT1.Value = Port
                   F.BTN_PORT_ADD.PerformClick()
               Next
               F.NUM_PORT1.Value = 0 : Press(F.NUM_PORT1, Keys.Enter)
           End Sub)
        Assert.Equal({"0", "80", "443", "6112"}, Items(F.List_PORT))
        UI(Sub() F.BTN_SAVE.PerformClick())
        ' Saving with port 0 listed turns on forwarding for all ports, and PORTS keeps the list's
        ' order.
        Assert.True(Consts.PACKETFOWARDING_ALLPORT)
        Assert.Equal({0, 80, 443, 6112}, Consts.Preference.PORTS)

        UI(Sub()
               F.ShowWindow()
               F.TabMenu.SelectedTab = F.Tab_Ports
               F.List_PORT.SelectedItem = "0" : F.BTN_PORT_DEL.PerformClick()
               F.List_PORT.SelectedItems.Clear() : F.List_PORT.SelectedItem = "80" : Press(F.List_PORT, Keys.Delete)
               F.List_PORT.SelectedItems.Clear() : F.List_PORT.SelectedItem = "443" : F.Menu_PORTList_COPY.PerformClick()
           End Sub)
        Assert.Equal("443", Clipboard())
        UI(Sub() F.Menu_PORTList_CUT.PerformClick())
        UI(Sub() F.Menu_PORTList_DELETE.PerformClick())
        Assert.Empty(Items(F.List_PORT))
        UI(Sub()
               F.NUM_PORT1.Value = 6112 : F.BTN_PORT_ADD.PerformClick()
               F.List_PORT.SelectedItem = "6112" : Press(F.List_PORT, Keys.Control Or Keys.C)
           End Sub)
        Assert.Equal("6112", Clipboard())
        UI(Sub() F.BTN_SAVE.PerformClick())
        ' Saving again without port 0 turns forwarding for all ports back off.
        Assert.False(Consts.PACKETFOWARDING_ALLPORT)
    End Sub

    <Fact>
    Public Sub SavedSettingsComeBackAfterARestart()
        Dim F As MainForm = Open()
        UI(Sub()
               F.List_CHANNEL.Items.Clear() : F.List_CHANNEL.Items.Add("#saved")
               F.ListView_IP.Items.Clear() : F.ListView_IP.Items.Add(New ListViewItem({"ann", "127.0.0.8"}))
               F.NUM_ADDRMAX.Value = 20
               F.IRC_LOCALPORT.Value = 6680 : F.CB_ShowJoin.Checked = False
               F.BTN_SAVE.PerformClick()
           End Sub)
        ' Channels are written to the XML file as string elements.
        Assert.Contains("<string>#saved</string>", IO.File.ReadAllText(ConfigFile))
        ' The program is restarted, so everything below is read back from the file.
        F = Restart()
        UI(Sub() F.MENU_CONFIG.PerformClick())
        Assert.Equal({"#saved"}, Items(F.List_CHANNEL))
        Assert.Equal("ann", UI(Function() F.ListView_IP.Items(0).Text))
        Assert.Equal(20, UI(Function() F.NUM_ADDRMAX.Value))
        ' The spinner's 20 is saved as IPLIST_MAX 19, the reverse of the plus-one shown on load.
        Assert.Equal(19, Consts.Preference.IPLIST_MAX)
        Assert.Equal(6680, UI(Function() F.IRC_LOCALPORT.Value))
        Assert.False(UI(Function() F.CB_ShowJoin.Checked))
        UI(Sub()
               ' The join notice and the address limit are set back and saved, so later tests see
               ' the usual settings.
               F.CB_ShowJoin.Checked = True : F.NUM_ADDRMAX.Value = 10
               F.BTN_SAVE.PerformClick()
           End Sub)
    End Sub

    <Fact>
    Public Sub ClosingWithUnsavedChangesAsksYesNoOrCancel()
        Dim F As MainForm = Open()
        UI(Sub() F.TXT_CHANNEL.Text = "#asked")
        Dim Close = Sub() F.Close()
        UI(Sub() F.BTN_ADDCH.PerformClick())
        ' Answer runs the close and answers the prompt with the given button; Cancel leaves the
        ' window open with the change still pending.
        Assert.Equal("設定は変更されています。保存しますか？", Answer(Close, DialogResult.Cancel))
        Assert.True(UI(Function() F.Visible AndAlso F.BTN_SAVE.Enabled))
        ' No discards the change: the window hides, Save is disabled, and CHANNELS stays without
        ' the channel.
        Answer(Close, DialogResult.No)
        Assert.False(UI(Function() F.Visible OrElse F.BTN_SAVE.Enabled))
        Assert.DoesNotContain("#asked", Consts.Preference.CHANNELS)

        UI(Sub()
               F.ShowWindow()
               F.TXT_CHANNEL.Text = "#asked" : F.BTN_ADDCH.PerformClick()
           End Sub)
        ' Yes saves the change both to the preferences and to the file before the window hides.
        Answer(Close, DialogResult.Yes)
        Assert.False(UI(Function() F.Visible OrElse F.BTN_SAVE.Enabled))
        Assert.Contains("#asked", Consts.Preference.CHANNELS)
        Assert.Contains("<string>#asked</string>", IO.File.ReadAllText(ConfigFile))
    End Sub
End Class
