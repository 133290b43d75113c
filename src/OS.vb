''' <summary>
''' Tells Windows NT versions apart by Environment.OSVersion: IsVista is true for major version 6
''' and any later one, IsWin2k only for exactly 5.0.
''' </summary>
Public Class OS
    Public Shared Function IsVista() As Boolean
        With Environment.OSVersion
            Return .Platform = PlatformID.Win32NT AndAlso .Version.Major >= 6
        End With
    End Function

    Public Shared Function IsWin2k() As Boolean
        With Environment.OSVersion
            Return .Platform = PlatformID.Win32NT AndAlso .Version.Major = 5 AndAlso .Version.Minor = 0
        End With
    End Function
End Class
