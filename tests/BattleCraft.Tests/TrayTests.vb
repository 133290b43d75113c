''' <summary>
''' The tray menu's about and quit items and the status tab.
''' </summary>
Public Class TrayTests
    <Fact>
    Public Sub AboutOpensTheCreditWindowAndClosingItLeavesTheProgramRunning()
        Dim F As MainForm = Start()
        UI(Sub() F.AboutBC.PerformClick())
        ' Single fails unless exactly one credit window is open.
        Dim C As Credit = Application.OpenForms.OfType(Of Credit).Single
        Assert.True(UI(Function() C.Visible))
        Assert.Equal(APP.Version_Name, UI(Function() C.LABEL_VERSION.Text))
        Assert.NotNull(UI(Function() C.PICTURE.Image))
        UI(Sub() C.Close())
        ' Closing the window disposes it, while the main form and its tray icon stay.
        Assert.True(C.IsDisposed)
        Assert.False(F.IsDisposed)
        Assert.True(UI(Function() F.NotifyIcon.Visible))
    End Sub

    <Fact>
    Public Sub QuitAsksAboutUnsavedChangesThenSavesAndEnds()
        Dim F As MainForm = Start()
        UI(Sub()
               F.MENU_CONFIG.PerformClick()
               F.TabMenu.SelectedTab = F.Tab_Channel
               F.TXT_CHANNEL.Text = "#quit" : F.BTN_ADDCH.PerformClick()
           End Sub)
        ' Quitting with an unsaved channel asks first; Cancel keeps both the window and the tray
        ' icon.
        Answer(Sub() F.Menu_END.PerformClick(), DialogResult.Cancel)
        Assert.True(UI(Function() F.Visible AndAlso F.NotifyIcon.Visible))
        ' Yes saves and then ends the program; disposal happens later, so the test waits for it
        ' before checking the icon and the file.
        Answer(Sub() F.Menu_END.PerformClick(), DialogResult.Yes)
        WaitFor(Function() F.IsDisposed)
        Assert.False(F.NotifyIcon.Visible)
        Assert.Contains("<string>#quit</string>", IO.File.ReadAllText(ConfigFile))
    End Sub

    <Fact>
    Public Sub TheOtherTabShowsEachPartsState()
        Dim F As MainForm = Start()
        Dim Status = Function() UI(Function() F.LABEL_TITLE.Text)
        ' These three values are cleared so that each part shows its idle state: searching,
        ' waiting, not opening, stopped.
        Consts.IRC_Monitor_LocalIP = Nothing
        Consts.WORK_PACKETSENDER = False
        Consts.Preference.UseUPnP = False
        UI(Sub()
               F.ShowWindow()
               ' Another tab is selected first so that picking Other is a real change, which fills
               ' the status label.
               F.TabMenu.SelectedTab = F.Tab_Channel
               F.TabMenu.SelectedTab = F.Tab_OTHER
           End Sub)
        Assert.Equal(APP.Version_Name & vbCrLf & vbCrLf & "IRCモニタ：検索中" & vbCrLf & "UDP転送：待機中" & vbCrLf &
                     "Port開放：しない" & vbCrLf & "パケットモニタ：停止", Status())

        Consts.IRC_Monitor_LocalIP = IPAddress.Parse(Here)
        Consts.WORK_PACKETSENDER = True
        Consts.Preference.UseUPnP = True
        ' Port opening is wanted but has not worked, so it shows 失敗; SetLabelTitle is called
        ' directly to refresh the label without switching tabs.
        Consts.WORK_UPnP = False
        UI(Sub() F.SetLabelTitle())
        Assert.Contains("IRCモニタ：10.77.0.2" & vbCrLf & "UDP転送：正常" & vbCrLf & "Port開放：失敗", Status())
        Consts.WORK_UPnP = True
        UI(Sub() F.SetLabelTitle())
        Assert.Contains("Port開放：成功", Status())
        ' Port opening is switched off again, so later starts do not map ports.
        Consts.Preference.UseUPnP = False
        UI(Sub() F.HideWindow())
    End Sub
End Class
