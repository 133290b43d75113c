Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Reads and writes Consts.Preference as config.xml beside the program.
''' </summary>
Public Class XML
    Private Shared ReadOnly FileName As String = Path.Combine(My.Application.Info.DirectoryPath, "config.xml")
    Private Shared ReadOnly Serializer As New XmlSerializer(GetType(PreferenceData))

    ''' <summary>
    ''' False when there is no config.xml yet. One that can't be read raises error 4.
    ''' </summary>
    Public Shared Function Load() As Boolean
        If Not File.Exists(FileName) Then Return False
        Try
            Using s As New FileStream(FileName, FileMode.Open, FileAccess.Read)
                Consts.Preference = Serializer.Deserialize(s)
            End Using
        Catch ex As Exception
            APP.RaiseErr(4)
        End Try
        SetAllPort()
        Return True
    End Function

    ''' <summary>
    ''' The preferences of a new install, the values MainForm's designer gives the controls.
    ''' </summary>
    Public Shared Sub CreateNewXML()
        Consts.Preference = New PreferenceData
        With Consts.Preference
            .IRC_SERVER = "irc.tokyo.wide.ad.jp (IRCnet)"
            .IRC_REMOTEPORT = 6667
            .IRC_LOCALPORT = 6666
            .AnnounceGameCreation = True
            .IndicateJoinedPeople = True
            .PORTS = New Integer() {6112}
            .PORTS_MAX = 1
            .IPLIST_MAX = 9
        End With
        Save(False)
    End Sub

    ''' <summary>
    ''' The callers pass True only when the program unloads.
    ''' </summary>
    Public Shared Sub Save(ByVal IsUnload As Boolean)
        SetAllPort()
        Using s As New FileStream(FileName, FileMode.Create)
            Serializer.Serialize(s, Consts.Preference)
        End Using
    End Sub

    ''' <summary>
    ''' Port 0 in the port list means every port is relayed.
    ''' </summary>
    Private Shared Sub SetAllPort()
        Consts.PACKETFOWARDING_ALLPORT = Array.IndexOf(Consts.Preference.PORTS, 0, 0, Consts.Preference.PORTS_MAX) >= 0
    End Sub
End Class
