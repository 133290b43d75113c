' Runs the tray-resident settings window: it loads values from the shared Preference object into
' the controls, lets the user edit the channel, port and IP lists, and saves on request. Each
' control edit only turns on BTN_SAVE, and SetPreferenceToObj turns it back off as its last step,
' so the button's state is the form's dirty flag. The window hides instead of closing, and
' ShowWindow reloads it from Preference each time it reappears, which drops unsaved edits. The
' tray icon, the MENU_ENABLE check and the shared APP_ENABLE flag are switched together. Two
' timers poll for the IRC monitor address and animate the tray icon.
Imports System.Net

Public Class MainForm

    Public Sub SetForm()
        ' The window title is the application name and version joined by one space.
        Me.Text = APP.Name & " " & APP.Version
        Me.Icon = My.Resources.icon
        ' The form starts with forwarding disabled, and the menu check is cleared to match so the
        ' two never disagree.
        APP_ENABLE = False 'トリガを消し
        Me.MENU_ENABLE.Checked = False 'Menuもそう
        SetPreferenceToObj()
    End Sub

    Public Sub SetLabelTitle()
        'Version←バージョンタイトル
        'IRCモニタ
        Dim S_IRCSts, S_UDPSts, S_PortSts, S_PacketsSts As String
        ' Each status starts with its fallback text and is overwritten only when its condition
        ' holds. The port line stays "しない" unless UPnP is enabled, and only then reports success
        ' or failure.
        S_IRCSts = "検索中" : If Not IRC_Monitor_LocalIP Is Nothing Then S_IRCSts = IRC_Monitor_LocalIP.ToString
        S_UDPSts = "待機中" : If WORK_PACKETSENDER Then S_UDPSts = "正常"
        ' The packet monitor counts as running whenever the Watcher timer's Tag is above zero,
        ' whatever the timer's Enabled state.
        S_PacketsSts = "停止" : If Watcher.Tag > 0 Then S_PacketsSts = "動作中"
        S_PortSts = "しない" : If Preference.UseUPnP Then
            If WORK_UPnP Then S_PortSts = "成功" Else S_PortSts = "失敗"
        End If
        LABEL_TITLE.Text = APP.Version_Name & vbCrLf & vbCrLf & _
                                        "IRCモニタ：" & S_IRCSts & vbCrLf & _
                                        "UDP転送：" & S_UDPSts & vbCrLf & _
                                        "Port開放：" & S_PortSts & vbCrLf & _
                                        "パケットモニタ：" & S_PacketsSts
    End Sub

    ''' <summary>
    ''' Copies every stored setting into its control. Setting the controls fires their change
    ''' handlers, which turn BTN_SAVE on, so BTN_SAVE is turned off again at the very end.
    ''' </summary>
    Public Sub SetPreferenceToObj()
        ' The spinner shows IPLIST_MAX + 1, the same row limit ADDIP_ToList enforces, so
        ' IPLIST_MAX = 9 shows as 10.
        Me.NUM_ADDRMAX.Value = Preference.IPLIST_MAX + 1
        Me.CHECK_REALTIME.Checked = Preference.Realtime
        Me.CB_UPnP.Checked = Preference.UseUPnP
        RefreshChannels()
        RefreshIPList()
        RefreshPortList()
        Me.CB_USEIRC.Checked = Preference.IRC_USEPROXY
        Me.LIST_IRC_SERVER.Text = Preference.IRC_SERVER
        Me.IRC_SERVER_PORT.Value = Preference.IRC_REMOTEPORT
        Me.IRC_LOCALPORT.Value = Preference.IRC_LOCALPORT
        Me.CB_IRC_ANNOUNCE.Checked = Preference.AnnounceGameCreation
        Me.CB_ShowJoin.Checked = Preference.IndicateJoinedPeople
        ' Each call with UPnP enabled asks Port_Forwarding to open the stored ports, and
        ' ShowWindow calls this every time the window is shown.
        If Preference.UseUPnP Then Port_Forwarding.Port_Forwarding.Open(Preference.PORTS)
        Me.BTN_SAVE.Enabled = False
    End Sub

    Public Sub RefreshIPList()
        ' The list view is hidden while it is rebuilt and shown again afterwards.
        Me.ListView_IP.Visible = False
        ListView_IP.Items.Clear()
        Dim tmpList As New System.Collections.Generic.List(Of UserInfo)
        tmpList.AddRange(Preference.IP_LIST)
        Dim MyInfo As UserInfo
        For Each MyInfo In tmpList
            ' Each row holds the nickname and the stored IP turned into text by IPAddress, which
            ' is the form SameIPonListID compares against.
            Dim x() As String = {MyInfo.Name, New IPAddress(MyInfo.IP).ToString}
            ListView_IP.Items.Add(New ListViewItem(x))
        Next
        Me.ListView_IP.Visible = True
    End Sub

    Private Sub RefreshChannels()
        Me.List_CHANNEL.Items.Clear()
        ' Nothing is listed when CHANNELS_MAX is zero or less, even if the array has entries.
        If Preference.CHANNELS_MAX > 0 Then
            Dim I As Integer
            For I = 0 To Preference.CHANNELS.Length - 1
                ' If CHANNELS holds strings, VB treats Nothing and an empty string as equal here,
                ' so blank entries are skipped as well.
                If Preference.CHANNELS(I) <> Nothing Then
                    Me.List_CHANNEL.Items.Add(Preference.CHANNELS(I))
                End If
            Next
        End If
    End Sub
    Private Sub RefreshPortList()
        Me.List_PORT.Items.Clear()
        Dim I As Integer
        ' Only the first PORTS_MAX entries of PORTS are shown, whatever the array's length.
        For I = 0 To Preference.PORTS_MAX - 1
            Me.List_PORT.Items.Add(Preference.PORTS(I).ToString)
        Next
    End Sub
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A hidden form is let through to close, which lets the application's own exit and restart
        ' paths finish.
        If Not Me.Visible Then Exit Sub
        '閉じようとしている場合
        e.Cancel = True
        If APP.CheckSettingChanged() = False Then Exit Sub
        HideWindow()
    End Sub

    Private Sub Menu_END_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_END.Click
        APP.Unload()
    End Sub

    Private Sub MENU_CONFIG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MENU_CONFIG.Click
        ShowWindow()
    End Sub


    Private Sub BTN_ADDCH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ADDCH.Click
        AddCH()
    End Sub
    Private Sub AddCH()
        Dim STR As String = TXT_CHANNEL.Text
        ' Blank input is ignored. Input of only spaces passes this check and is trimmed to an
        ' empty entry by AddList.
        If STR = "" Then Exit Sub
        AddList(Me.List_CHANNEL, STR)
        TXT_CHANNEL.Text = ""
        Me.BTN_SAVE.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the index of the row whose address text equals IP after spaces are trimmed, or -1.
    ''' The loop does not stop early, so the last match wins. Because IP is ByRef, the caller's IP
    ''' is trimmed too. The search is skipped when Socks.IsIPValid rejects the text.
    ''' </summary>
    Private Function SameIPonListID(ByRef Nick As String, ByRef IP As String)
        'すでに登録されているIPの場合、そのIndex番号を返す
        'おんなじNickならよしとする。
        IP = IP.TrimStart(" "c)
        IP = IP.TrimEnd(" "c)
        SameIPonListID = -1
        If Not Socks.IsIPValid(IP) Is Nothing Then
            Dim I As Integer
            For I = 0 To Me.ListView_IP.Items.Count - 1
                If Me.ListView_IP.Items(I).SubItems(1).Text = IP Then
                    SameIPonListID = I
                End If
            Next
        End If
    End Function

    Public Sub ADDIP_ToList(ByRef Nick As String, ByVal IP As String, ByRef ShowError As Boolean, Optional ByRef Save As Boolean = True)
        If IP = "" Then Exit Sub
        Me.TXT_IP.Text = ""
        ' SameIPonListID trims IP in place, so the validity check on the next line sees the
        ' trimmed text.
        Dim RowID As Integer = SameIPonListID(Nick, IP)
        Dim ReturnAdr As IPAddress = Socks.IsIPValid(IP)
        If ReturnAdr IsNot Nothing Then
            Dim t As String() = {Nick, ReturnAdr.ToString}
            ' A known address is removed and reinserted at the top with the new nickname, so the
            ' list stays ordered from most recent to oldest.
            If RowID > -1 Then ListView_IP.Items.RemoveAt(RowID)
            ListView_IP.Items.Insert(0, New ListViewItem(t))
            If Save Then Me.BTN_SAVE.Enabled = True
        Else
            ' Invalid text is dropped silently when ShowError is False, which is how pasted lines
            ' are handled.
            If ShowError Then APP.RaiseErr(5)
        End If
        ' Only one row is dropped from the bottom per call, which is enough because each call adds
        ' at most one. With IPLIST_MAX = 9, inserting an 11th row removes the oldest and leaves
        ' 10.
        If ListView_IP.Items.Count > Preference.IPLIST_MAX + 1 Then ListView_IP.Items.RemoveAt(ListView_IP.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' Finds a case-insensitive match for the trimmed text and returns its index, or -1. The loop
    ''' does not stop early, so the last match is returned.
    ''' </summary>
    Private Function SameOnListID(ByRef LST As ListBox, ByVal STR As String) As Integer
        STR = STR.TrimStart(" "c)
        STR = STR.TrimEnd(" "c)
        Dim LowerSTR As String = StrConv(STR, VbStrConv.Lowercase)
        SameOnListID = -1
        Dim I As Integer
        For I = 0 To LST.Items.Count - 1
            Dim li As String = LST.Items(I).ToString
            If StrConv(li, VbStrConv.Lowercase) = LowerSTR Then
                SameOnListID = I
            End If
        Next
    End Function

    ''' <summary>
    ''' Moves an existing entry to the top instead of duplicating it. The comparison ignores case,
    ''' but the inserted text keeps the caller's casing. Example: ["#foo", "#bar"] plus " #BAR "
    ''' gives ["#BAR", "#foo"].
    ''' </summary>
    Private Sub AddList(ByRef Lst As ListBox, ByRef Param As String)
        Param = Param.TrimStart(" "c)
        Param = Param.TrimEnd(" "c)
        Dim STR As String = StrConv(Param, VbStrConv.Lowercase)
        ' The list box is hidden during the remove and insert and shown again afterwards.
        Lst.Visible = False
        Dim Same As Integer = SameOnListID(Lst, STR)
        If Same >= 0 Then Lst.Items.RemoveAt(Same)
        Lst.Items.Insert(0, Param)
        Lst.Visible = True
    End Sub

    Private Sub DEL_LISTView(ByRef LST As ListView)
        Dim o As ListViewItem
        For Each o In LST.SelectedItems
            LST.Items.Remove(o)
        Next
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub DEL_LIST(ByRef LST As ListBox)
        ' Each pass removes whatever is currently selected, once for each item that was selected
        ' at the start.
        Dim myIndex As Integer = LST.SelectedIndex
        Dim I As Integer
        For I = 0 To LST.SelectedItems.Count - 1
            LST.Items.Remove(LST.SelectedItem)
        Next
        ' Selection moves to the same position, or to the last row if that position no longer
        ' exists. Example: five items with index 4 deleted leaves four, so index 3 is selected. An
        ' emptied list, or one with nothing selected, ends with SelectedIndex -1.
        If LST.Items.Count > myIndex Then
            LST.SelectedIndex = myIndex
        Else
            LST.SelectedIndex = LST.Items.Count - 1
        End If
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub ADDPORT()
        Dim S As Integer = NUM_PORT1.Value
        ' The port number becomes text for AddList, so duplicates are matched by their text form.
        AddList(List_PORT, S)
        Me.BTN_SAVE.Enabled = True
        ' ArrayList.Adapter wraps the list box's item collection, so Sort reorders the list box's
        ' items in place using IntegerSorter.
        ArrayList.Adapter(Me.List_PORT.Items).Sort(New IntegerSorter)
    End Sub
    Private Sub BTN_DELCH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DELCH.Click
        DEL_LIST(Me.List_CHANNEL)
    End Sub

    Private Sub CHECK_REALTIME_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHECK_REALTIME.CheckedChanged
        Me.BTN_SAVE.Enabled = True
        ' Besides marking the form dirty, this shows the help text for the real-time game list
        ' option in the INFO box.
        Me.INFO.Text = "※Warcraft3にのみ有効" & vbCrLf & vbCrLf & _
                                                "ゲームを探す時、ゲームリストをリアルタイムに更新するかを設定します。" & vbCrLf & _
                                                "OFFにすると、Local Area Networkのボタンを押した直後のみ、ゲームリストを更新します。(Battle.lanと同じ仕様になります)"
    End Sub

    Private Sub NUM_ADDRMAX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUM_ADDRMAX.Click
        Me.INFO.Text = APP.Name & "が蓄えるIPアドレスの最大数を設定します。" & vbCrLf & vbCrLf & _
                       "多いほうが便利ですが、極端に大きい値に設定すると、PCにかかる負荷が増えます。"
    End Sub
    ''' <summary>
    ''' KeyDown is handled as well as ValueChanged, so typing into the spinner marks the form dirty
    ''' even before its value is committed.
    ''' </summary>
    Private Sub NUM_ADDRMAX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUM_ADDRMAX.KeyDown, NUM_ADDRMAX.ValueChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub TXT_CHANNEL_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXT_CHANNEL.KeyDown
        If e.KeyCode = Keys.Enter Then
            AddCH()
        End If
    End Sub

    Public Sub InfoListChannel()
        Me.INFO.Text = "使用するIRCクライアントで参加しているチャンネルのうち、" & APP.Name & "を使うチャンネルを登録します。" & vbCrLf & _
                                                vbCrLf & _
                                                "※登録がない場合、全てのチャンネルで有効になります。" & vbCrLf & _
                                                vbCrLf & _
                                                "追加(Enter)：リストに追加" & vbCrLf & _
                                                "削除(Delete)：リストから削除"
    End Sub

    Private Sub InfoListIP()
        Me.INFO.Text = APP.Name & "がパケットを転送するIPアドレス一覧です。" & vbCrLf & _
                                                "IRCの指定されたチャンネルで誰かが発言するか、Joinするかした時、自動的にIPアドレスは登録されます。" & vbCrLf & _
                                                vbCrLf & _
                                                "追加(Enter)：リストに追加" & vbCrLf & _
                                                "削除(Delete)：リストから削除" & vbCrLf & _
                                                vbCrLf & _
                                                "右クリック：メニュー"

    End Sub

    Private Sub InfoListPORT()
        Me.INFO.Text = "UDPパケットを転送するポート一覧です。目的のアプリケーションで使用されるポートを登録しておく必要があります。" & vbCrLf & _
                                                                vbCrLf & _
            "『ポートを開放』にチェックすると、指定したポートの開放を試みます。(TCP/UDPの両方を開放。0指定では、ポートの開放は行わない)" & vbCrLf & vbCrLf & _
            "ポート 0 を追加すると、全てのポートに対して転送を有効にします(セキュリティ面から常時０指定はあまりお勧めできませんが、アプリケーションが使うポートがわからない場合に便利です)。" & vbCrLf & _
                                                                vbCrLf & _
                                                                "追加(Enter)：リストに追加" & vbCrLf & _
                                                                "削除(Delete)：リストから削除"
    End Sub
    Private Sub InfoListIRC()
        Me.INFO.Text = APP.Name & "をIRCプロキシとして利用する場合、設定します。Warcraft 3のゲーム情報などをIRCに通知したい場合に設定してください。" & vbCrLf & vbCrLf & _
                         "通知したいチャンネルを、[チャンネル]タブで設定してください。チャンネル一覧が空欄の場合、通知しません。" & vbCrLf & vbCrLf & _
                         "設定の変更をを反映させるには、" & APP.Name & "の再起動が必要です。"
    End Sub

    Private Sub InfoIRC()
        Me.INFO.Text = APP.Name & "はIRCクライアントとサーバーの仲介をすることで、Warcraft 3のゲーム情報をIRCクライアントに直接表示することができます。"
    End Sub

    ''' <summary>
    ''' A tray double-click does the same as the menu item. Both are ignored while IconAnimator is
    ''' running, so forwarding cannot be toggled during the detection animation.
    ''' </summary>
    Private Sub MENU_ENABLE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MENU_ENABLE.Click, NotifyIcon.MouseDoubleClick
        If IconAnimator.Enabled = False Then
            SwitchEnable()
        End If
    End Sub
    ''' <summary>
    ''' Flips APP_ENABLE and sets the tray icon and menu check to match the new state: the normal
    ''' icon when enabled, the dis_icon when disabled.
    ''' </summary>
    Private Sub SwitchEnable()
        If APP_ENABLE Then
            APP_ENABLE = False
            NotifyIcon.Icon = My.Resources.dis_icon
            MENU_ENABLE.Checked = False
        Else
            APP_ENABLE = True
            NotifyIcon.Icon = My.Resources.icon
            MENU_ENABLE.Checked = True
        End If
    End Sub


    Public Sub HideWindow()
        Me.Visible = False
    End Sub

    Public Sub ShowWindow()
        ' The window is restored from minimized first so that it shows at its fixed size, the
        ' designer's size as the font scaled it.
        If WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        ' Controls are reloaded from Preference before showing, so edits left unsaved when the
        ' window was last hidden are discarded.
        SetPreferenceToObj()
        Me.Visible = True
        Activate()
    End Sub

    Private Sub BTN_SAVE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SAVE.Click
        ' The window is hidden first, then the settings are written through
        ' Preferences.SavePreference.
        HideWindow()
        Preferences.Preferences.SavePreference()
    End Sub

    Private Sub BTN_IP_ADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_IP_ADD.Click
        ' User-entered addresses get an empty nickname and report invalid input through
        ' APP.RaiseErr.
        ADDIP_ToList("", TXT_IP.Text, True)
    End Sub

    Private Sub BTN_IP_DEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_IP_DEL.Click
        DEL_LISTView(Me.ListView_IP)
    End Sub
    Private Sub TXT_IP_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXT_IP.KeyDown
        If e.KeyCode = Keys.Enter Then
            ADDIP_ToList("", TXT_IP.Text, True)
        End If
    End Sub

    Private Sub BTN_PORT_ADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_PORT_ADD.Click
        ADDPORT()
    End Sub

    Private Sub NUM_PORT_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NUM_PORT1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ADDPORT()
        End If
    End Sub

    Private Sub BTN_PORT_DEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_PORT_DEL.Click
        DEL_LIST(Me.List_PORT)
    End Sub

    Private Sub Lists_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles List_PORT.KeyDown, List_CHANNEL.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' sender is passed as the list box that raised the key event. The C and X tests need
            ' Ctrl held down.
            DEL_LIST(sender)
        ElseIf e.KeyCode = Keys.C And e.Control Then
            COPY_LIST(sender)
        ElseIf e.KeyCode = Keys.X And e.Control Then
            CUT_LIST(sender)
        End If
    End Sub

    Private Sub TabMenu_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabMenu.SelectedIndexChanged
        ' INFO is cleared first, so a tab with no help text, such as the status tab, shows an
        ' empty box. Selecting the status tab refreshes the status label.
        Me.INFO.Text = ""
        If TabMenu.SelectedTab Is Tab_OTHER Then
            SetLabelTitle()
        ElseIf TabMenu.SelectedTab Is Tab_Ports Then
            InfoListPORT()
        ElseIf TabMenu.SelectedTab Is Tab_Channel Then
            InfoListChannel()
        ElseIf TabMenu.SelectedTab Is Tab_IPAddress Then
            InfoListIP()
        ElseIf TabMenu.SelectedTab Is Tab_IRC Then
            InfoListIRC()
        End If
    End Sub

    ''' <summary>
    ''' This sub and BC_INFOPORT_ValueChanged have no Handles clause, so they run only if wired up
    ''' by the designer or with AddHandler.
    ''' </summary>
    Private Sub RADIO_MODE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.BTN_SAVE.Enabled = True
    End Sub
    Private Sub Menu_IPList_COPY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_IPList_COPY.Click
        COPY_LISTView(Me.ListView_IP)
    End Sub
    Private Sub COPY_LIST(ByRef List As ListBox)
        If List.SelectedItems.Count < 1 Then Exit Sub
        Dim STR As String
        ' The selected items are joined one per line, with no trailing line break.
        STR = List.SelectedItems.Item(0).ToString
        Dim I As Integer
        For I = 1 To List.SelectedItems.Count - 1
            STR = STR & vbCrLf & List.SelectedItems.Item(I).ToString
        Next
        Clipboard.SetText(STR)
    End Sub
    Private Sub COPY_LISTView(ByRef List As ListView)
        If List.SelectedItems.Count < 1 Then Exit Sub
        Dim STR As String
        ' Each row becomes the nickname, a tab and the address. PASTE_LISTView splits on the same
        ' separators, so a copy pastes back unchanged.
        STR = List.SelectedItems.Item(0).SubItems(0).Text & vbTab & List.SelectedItems.Item(0).SubItems(1).Text
        Dim I As Integer
        For I = 1 To List.SelectedItems.Count - 1
            STR = STR & vbCrLf & _
                      List.SelectedItems.Item(I).SubItems(0).Text & vbTab & _
                      List.SelectedItems.Item(I).SubItems(1).Text
        Next
        Clipboard.SetText(STR)
    End Sub

    Private Sub BC_INFOPORT_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub Menu_CHList_COPY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MENU_CHList_COPY.Click
        COPY_LIST(Me.List_CHANNEL)
    End Sub

    Private Sub Menu_CHList_DELETE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_CHList_DELETE.Click
        DEL_LIST(Me.List_CHANNEL)
    End Sub


    Private Sub Menu_PORTList_COPY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_PORTList_COPY.Click
        COPY_LIST(Me.List_PORT)
    End Sub

    Private Sub Menu_PORTList_DELETE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_PORTList_DELETE.Click
        DEL_LIST(Me.List_PORT)
    End Sub

    Private Sub Menu_IPList_PASTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_IPList_PASTE.Click
        PASTE_LISTView(Me.ListView_IP)
    End Sub
    Private Sub PASTE_LISTView(ByRef LST As ListView)
        Dim STR As String = Clipboard.GetText
        If STR Is Nothing Then Exit Sub
        ' Each line is read as name TAB address, or as a bare address when it has no tab. Extra
        ' fields after the second are ignored.
        Dim Lines() As String = Split(STR, vbCrLf)
        Dim Fields() As String
        Dim I As Integer
        For I = 0 To Lines.Length - 1
            Fields = Split(Lines(I), vbTab)
            If Fields.Length > 1 Then
                ' Errors are suppressed, so bad lines are skipped silently and blank lines exit
                ' early in ADDIP_ToList. Each line is inserted at the top, so pasted rows end up
                ' in reverse order.
                ADDIP_ToList(Fields(0), Fields(1), False, True)
            Else
                ADDIP_ToList("", Lines(I), False, True)
            End If

        Next
    End Sub
    Private Sub Menu_IPList_CUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_IPList_CUT.Click
        CUT_LISTView(Me.ListView_IP)
    End Sub

    Private Sub CUT_LISTView(ByRef LST As ListView)
        ' The copy must come first, because the delete clears the selection it reads.
        COPY_LISTView(LST)
        DEL_LISTView(LST)
    End Sub
    Private Sub CUT_LIST(ByRef LST As ListBox)
        COPY_LIST(LST)
        DEL_LIST(LST)
    End Sub
    Private Sub Menu_CHList_CUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_CHList_CUT.Click
        CUT_LIST(Me.List_CHANNEL)
    End Sub

    Private Sub Menu_PORTList_CUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_PORTList_CUT.Click
        CUT_LIST(Me.List_PORT)
    End Sub

    Private Sub LIST_IRC_SERVER_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LIST_IRC_SERVER.SelectedIndexChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub IRC_SERVER_PORT_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IRC_SERVER_PORT.ValueChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub IRC_LOCALPORT_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IRC_LOCALPORT.ValueChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub CB_IRC_ANNOUNCE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_IRC_ANNOUNCE.CheckedChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub CB_ShowJoin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_ShowJoin.CheckedChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tray tooltip is set before APP.Initialize runs.
        NotifyIcon.Text = APP.Version_Name
        APP.Initialize()
    End Sub

    Private Sub CB_USEIRC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_USEIRC.CheckedChanged
        ' Changes made while the form is first being loaded are ignored. SetPreferenceToObj sets
        ' this checkbox before Shown has set HasShown.
        If Not Me.HasShown Then Exit Sub
        Me.BTN_SAVE.Enabled = True
        ' While the window is minimized, the change is only marked for saving and no restart
        ' prompt appears.
        If Me.WindowState <> FormWindowState.Minimized Then
            If MsgBox("この設定の変更を有効にするには、" & APP.Name & "を再起動する必要があります。" & vbCrLf & vbCrLf & _
            "今すぐ再起動しますか？", vbYesNo Or vbInformation, APP.Name & " - " & APP.Version) = MsgBoxResult.Yes Then
                ' The setting is saved before Restart so the new process starts with the changed
                ' proxy choice. The window is hidden first, so that the Closing handler lets
                ' Restart's close through instead of cancelling it. As in APP.Quit, the tray icon
                ' is taken off before the exit, so that its finalizer does not crash the old copy.
                HideWindow()
                Preferences.Preferences.SavePreference()
                NotifyIcon.Visible = False
                Application.Restart()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Becomes True once the form has been shown for the first time, and gates
    ''' CB_USEIRC_CheckedChanged.
    ''' </summary>
    Private HasShown As Boolean = False
    Private Sub MainForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The form hides itself on first show, so the application starts in the tray.
        Me.Visible = False
        HasShown = True
    End Sub

    Private Sub Watcher_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Watcher.Tick
        ' Each tick asks IP_Sortage to look up addresses until IRC_Monitor_LocalIP is set. The
        ' timer then switches itself off.
        If IRC_Monitor_LocalIP Is Nothing Then
            IP_Sortage.IP_Sortage.GetIPAddresses()
        Else
            sender.Enabled = False
        End If
    End Sub

    Private Sub CB_UPnP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_UPnP.CheckedChanged
        Me.BTN_SAVE.Enabled = True
    End Sub

    Private Sub IconAnimator_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconAnimator.Tick
        ' Tag 0 and 1 alternate between the two loading icons. Tag 2, set outside this handler,
        ' shows the first icon plus a balloon with a 60000 timeout and then rejoins the cycle at
        ' 1, so the balloon appears once per setting of 2.
        If sender.Tag = 0 Then
            NotifyIcon.Icon = My.Resources.icon_load1
            sender.tag = 1
        ElseIf sender.tag = 2 Then
            NotifyIcon.Icon = My.Resources.icon_load1
            APP.ShowBaloon("IRCを検出しています...", "IRC上で誰かの会話を待つか、" & vbCrLf & _
                           "IRCクライアントを再起動してください。", 60000)
            sender.tag = 1
        Else
            sender.tag = 0
            NotifyIcon.Icon = My.Resources.icon_load2
        End If
    End Sub

    Private Sub AboutBC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutBC.Click
        Credit.Show()
    End Sub

    Private Sub ListView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView_IP.KeyDown
        If e.KeyCode = Keys.Delete Then
            DEL_LISTView(sender)
        ElseIf e.KeyCode = Keys.C And e.Control Then
            COPY_LISTView(sender)
        ElseIf e.KeyCode = Keys.X And e.Control Then
            CUT_LISTView(sender)
        ElseIf sender Is ListView_IP Then
            If e.KeyCode = Keys.V And e.Control Then
                PASTE_LISTView(sender)
            ElseIf e.KeyCode = Keys.R And e.Control Then
                RefreshIPList()
            End If
        End If
    End Sub

End Class
