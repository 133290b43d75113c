' Reads fixed IPv4 header fields straight from a captured packet: the addresses at offsets 12 and
' 16 and the protocol number at byte 9, with no IPv6 handling.
Imports System.Net.Sockets

Public Class rawPacket

    ''' <summary>
    ''' Offset 16 is the IPv4 destination address and 12 the source; PeekByte gives Nothing if the
    ''' packet ends before the field does.
    ''' </summary>
    Public Shared Function GetRemoteIP(ByRef rawByte() As Byte) As Byte()
        Return Math.PeekByte(rawByte, &H10, &H4)
    End Function

    Public Shared Function GetLocalIP(ByRef rawByte() As Byte) As Byte()
        Return Math.PeekByte(rawByte, &HC, &H4)
    End Function

    ''' <summary>
    ''' 宛先がブロードキャストかどうか判断する
    ''' </summary>
    ''' <param name="ip">宛先IPアドレス</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsBroadcast(ByRef ip() As Byte) As Boolean
        ' And-ing the four bytes equals 255 only when all four are 255, so bytes 10, 255, 255, 255
        ' give 10 and an address merely ending in 255 is not treated as broadcast.
        If (ip(0) And ip(1) And ip(2) And ip(3)) = &HFF Then Return True
        Return False
    End Function

#Region "Protocol"

    ''' <summary>
    ''' パケットのプロトコルがTCPかどうか判断する
    ''' </summary>
    ''' <param name="rawByte">生パケット</param>
    ''' <returns></returns>
    ''' <remarks>IPv6は無効</remarks>
    Public Shared Function IsTCP(ByRef rawByte() As Byte) As Boolean
        ' Byte 9 is the IPv4 protocol number, where 6 means TCP.
        If rawByte(9) = &H6 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' パケットのプロトコルがUDPかどうか判断する
    ''' </summary>
    ''' <param name="rawByte">生パケット</param>
    ''' <returns></returns>
    ''' <remarks>IPv6は無効</remarks>
    Public Shared Function IsUDP(ByRef rawByte() As Byte) As Boolean
        ' Protocol number 17 means UDP.
        If rawByte(9) = &H11 Then Return True
        Return False
    End Function

#End Region

End Class
