' Records host names that parse as IP addresses, either into a most-recent-first list in
' Consts.Preference or into a shared IP-to-nickname table. Add validates the host with
' Socks.IsIPValid and runs the list update on the thread of the first open form, because
' Invoke_SetIP touches both the form and the list. IP2Nick keeps a static Hashtable keyed by
' IPAddress, which GetNick queries from raw address bytes.
Imports System.Runtime.InteropServices.Marshal
Imports System.Net

Public Class IP_Collection
    Public Shared Sub Add(ByRef Name As String, ByRef HostName As String)
        Dim IP As IPAddress = Socks.IsIPValid(HostName)
        If IP Is Nothing = False Then
            Dim UI As New UserInfo
            UI.Name = Name
            UI.IP = IP.GetAddressBytes
            ' Invoke blocks the caller until the update finishes, and it needs at least one open
            ' form.
            Application.OpenForms(0).Invoke(New InvokeDelegate(AddressOf Invoke_SetIP), UI)
        End If
    End Sub
    Private Shared Sub Invoke_SetIP(ByRef UI As UserInfo)
        MainForm.ADDIP_ToList(UI.Name, New IPAddress(UI.IP).ToString, False, False)

        With Consts.Preference.IP_LIST
            ' Loops over a copy because removing items from the list being enumerated would throw.
            Dim OldList As New List(Of UserInfo)
            OldList.AddRange(Consts.Preference.IP_LIST)

            For Each D As UserInfo In OldList
                If Math.IsBytesSame(D.IP, UI.IP) Then .Remove(D)
            Next
            ' Duplicates are removed by byte comparison first, so each address sits once, at the
            ' front when newest.
            .Insert(0, UI)

            ' Removes only one item per call, so the list holds up to IPLIST_MAX + 1 entries; with
            ' IPLIST_MAX 10, a twelfth entry is dropped, leaving 11.
            If .Count > (Consts.Preference.IPLIST_MAX + 1) Then
                .RemoveAt(.Count - 1)
            End If
        End With
    End Sub
    Delegate Sub InvokeDelegate(ByRef UI As UserInfo)

    Public Class IP2Nick
        Public Shared Hash As New Hashtable

        Public Shared Sub Add(ByRef Host As String, ByVal Nickname As String)
            Dim IP As IPAddress = Socks.IsIPValid(Host)
            If IP Is Nothing = False Then
                ' IPAddress compares by value, so the same address reached through another host
                ' string replaces the old nickname.
                If Hash.Contains(IP) = False Then
                    Hash.Add(IP, Nickname)
                Else
                    Hash(IP) = Nickname
                End If
            End If
        End Sub

        Public Shared Function GetNick(ByRef IPb As Byte()) As String
            Dim IP As New IPAddress(IPb)

            If Hash.Contains(IP) Then
                Return Hash(IP)
            End If

            Return "???"
        End Function
    End Class
End Class
