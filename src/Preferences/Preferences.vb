Imports System.Net

Namespace Preferences
Module Preferences

    ''' <summary>
    ''' Takes every tab of the settings window into Consts.Preference and writes config.xml.
    ''' </summary>
    Public Sub SavePreference()
        ' Channels are taken in list order, each item as its ToString text, and CHANNELS_MAX
        ' follows the array's length, so an empty list stores 0.
        With Consts.Preference
            Dim Channels As New List(Of String)
            For Each Ch As Object In MainForm.List_CHANNEL.Items
                Channels.Add(Ch.ToString)
            Next
            .CHANNELS = Channels.ToArray
            .CHANNELS_MAX = .CHANNELS.Length

            ' IP_LIST is rebuilt from the list view, with column 0 as the name and column 1 as the
            ' address; a text that IPAddress.Parse rejects throws here, and the rest of this sub
            ' does not run, the save included.
            .IP_LIST = New List(Of UserInfo)
            For Each Item As ListViewItem In MainForm.ListView_IP.Items
                Dim UI As New UserInfo
                UI.Name = Item.SubItems(0).Text
                UI.IP = IPAddress.Parse(Item.SubItems(1).Text).GetAddressBytes
                .IP_LIST.Add(UI)
            Next
            ' IPLIST_MAX is kept one below what the control shows: 10 in NUM_ADDRMAX is stored as
            ' 9.
            .IPLIST_MAX = MainForm.NUM_ADDRMAX.Value - 1

            Dim Ports As New List(Of Integer)
            For Each Port As Object In MainForm.List_PORT.Items
                Ports.Add(CInt(Port))
            Next
            .PORTS = Ports.ToArray
            .PORTS_MAX = .PORTS.Length

            .Realtime = MainForm.CHECK_REALTIME.Checked
            .UseUPnP = MainForm.CB_UPnP.Checked
            .IRC_USEPROXY = MainForm.CB_USEIRC.Checked
            .IRC_SERVER = MainForm.LIST_IRC_SERVER.Text
            .IRC_REMOTEPORT = MainForm.IRC_SERVER_PORT.Value
            .IRC_LOCALPORT = MainForm.IRC_LOCALPORT.Value
            .AnnounceGameCreation = MainForm.CB_IRC_ANNOUNCE.Checked
            .IndicateJoinedPeople = MainForm.CB_ShowJoin.Checked
        End With
        ' Save recomputes PACKETFOWARDING_ALLPORT from the new PORTS before writing, and the
        ' button is disabled only after the write returns.
        XML.Save(False)
        MainForm.BTN_SAVE.Enabled = False
    End Sub

End Module
End Namespace
