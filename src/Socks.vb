Imports System.Net
Imports System.Net.Sockets

Public Class Socks
    ''' <summary>
    ''' The IPv4 address of a dotted address or a host name; Nothing when there is none.
    ''' </summary>
    Public Shared Function IsIPValid(ByVal host As String) As IPAddress
        If String.IsNullOrEmpty(host) Then Return Nothing
        Dim IP As IPAddress = Nothing
        If IPAddress.TryParse(host, IP) Then
            If IP.AddressFamily = AddressFamily.InterNetwork Then Return IP
            Return Nothing
        End If
        Try
            For Each IP In Dns.GetHostAddresses(host)
                If IP.AddressFamily = AddressFamily.InterNetwork Then Return IP
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class
