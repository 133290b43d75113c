''' <summary>
''' A fresh start must count as a first boot, leave only the tray icon visible, enable the program,
''' write defaults such as port 6112 and address limit 9, and find one local address.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartWritesDefaultsAndHidesInTheTray()
        Dim F As MainForm = Restart(Fresh:=True)
        Assert.True(Self_Diagnosis.FirstBoot)
        Assert.True(UI(Function() F.NotifyIcon.Visible AndAlso Not F.Visible))
        Assert.True(Consts.APP_ENABLE)
        Dim Saved As String = IO.File.ReadAllText(ConfigFile)
        Assert.Contains("<IRC_SERVER>irc.tokyo.wide.ad.jp (IRCnet)</IRC_SERVER>", Saved)
        Assert.Contains("<int>6112</int>", Saved)
        Assert.Contains("<IPLIST_MAX>9</IPLIST_MAX>", Saved)
        Assert.Equal({IPAddress.Parse(Here)}, Consts.LocalIP.ToArray)
    End Sub
End Class
