' Declares a header-kind enum and four plain value-type records bundling sockets, endpoints, ports
' and byte buffers. The records hold no logic, and their array fields stay Nothing until a caller
' allocates them.
Imports System.Net
Imports System.Net.Sockets


Public Enum HeaderType As Byte
    IP = 0
    TCP = 1
    UDP = 2
End Enum

''' <summary>
''' Being structures, these records are copied on assignment, so a field changed on a copy does not
''' reach the original.
''' </summary>
Public Structure StateObject
    Public worksocket As Socket
    Public RemoteEP As IPEndPoint
    Public LocalIP As IPAddress
    Public TCPAllowed As Boolean
    Public Const BufferSize As Integer = 4096
    Public buffer() As Byte
End Structure

Public Structure DataStructure
    Public workSocket As Socket
    Public Const BufferSize As Integer = 65535
    Public ByteCarring As Byte()
    Public rawByte As Byte()
    Public RemotePort As UShort
    Public LocalPort As UShort
End Structure

Public Structure ProxyObject
    Public ToRemote As Socket
    Public ToLocal As Socket
    Public RemoteHost As String
    Public RemotePort As UShort
    Public LocalPort As UShort
End Structure

Public Structure UserInfo
    Public Name As String
    Public IP As Byte()
End Structure
