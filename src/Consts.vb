Imports System.Net

''' <summary>
''' The state the whole program shares: the preferences read from config.xml and what the
''' monitors and relays have found out.
''' </summary>
Public Module Consts
    Public Preference As New PreferenceData
    Public APP_ENABLE As Boolean = False
    Public LocalIP As New List(Of IPAddress)
    Public IRC_Monitor_LocalIP As IPAddress
    Public GlobalIP As IPAddress
    Public WORK_UPnP As Boolean = False
    Public WORK_PACKETSENDER As Boolean = False
    Public PACKETFOWARDING_ALLPORT As Boolean = False
End Module

''' <summary>
''' The preferences as config.xml holds them. PORTS_MAX and CHANNELS_MAX count the entries of
''' PORTS and CHANNELS; IPLIST_MAX is the address-list size less one.
''' </summary>
Public Class PreferenceData
    Public IRC_SERVER As String
    Public IRC_REMOTEPORT As UInt16
    Public IRC_LOCALPORT As UInt16
    Public IRC_USEPROXY As Boolean
    Public Realtime As Boolean
    Public UseUPnP As Boolean
    Public AnnounceGameCreation As Boolean
    Public IndicateJoinedPeople As Boolean
    Public PORTS As Integer() = New Integer() {}
    Public PORTS_MAX As Integer
    Public CHANNELS As String() = New String() {}
    Public CHANNELS_MAX As Integer
    Public IPLIST_MAX As Integer
    Public IP_LIST As New List(Of UserInfo)
End Class
