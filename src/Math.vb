Imports System.Text

Public Class Math

#Region "Bytes"

    ''' <summary>
    ''' バイト配列から一部を取り出す
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <param name="StartIndex"></param>
    ''' <param name="Len"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PeekByte(ByRef Data() As Byte, ByRef StartIndex As Integer, Optional ByRef Len As Integer = Nothing) As Byte()
        ' Returns Nothing when the range runs past the end. Len omitted (0) takes everything from
        ' StartIndex onward. Example: length 20, StartIndex 8, no Len gives 12 bytes.
        If Data.Length < StartIndex + Len Then Return Nothing
        Dim PEEK As Integer
        If Len = Nothing Then
            PEEK = Data.Length - StartIndex
        Else
            PEEK = Len
        End If
        Dim p(PEEK - 1) As Byte
        Array.Copy(Data, StartIndex, p, 0, PEEK)
        Return p
    End Function

    ''' <summary>
    ''' Arrays of different lengths differ; otherwise counts equal positions and compares the count
    ''' with A's length.
    ''' </summary>
    Public Shared Function IsBytesSame(ByRef A() As Byte, ByRef B() As Byte) As Boolean
        Dim ALen As Integer = A.Length
        Dim BLen As Integer = B.Length

        Dim CNT As Integer = 0
        If ALen = BLen Then
            For i As Integer = 0 To ALen - 1
                If A(i) = B(i) Then CNT += 1
            Next
        Else
            Return False
        End If

        Select Case CNT
            Case ALen
                Return True
            Case Else
                Return False
        End Select
    End Function

#Region "Byte 2 String"

    ''' <summary>
    ''' バイト配列を文字列に変換する
    ''' </summary>
    ''' <param name="b">文字列byte配列 byte[]</param>
    ''' <param name="Encode">文字コード</param>
    ''' <returns>文字列 String</returns>
    ''' <remarks></remarks>
    Public Shared Function Byte2Str(ByRef b() As Byte, Optional ByRef Encode As String = "utf-8") As String
        ' Encode is an encoding name for Encoding.GetEncoding. An unknown name throws.
        Return System.Text.Encoding.GetEncoding(Encode).GetString(b)
    End Function

    ''' <summary>
    ''' 文字列をバイト配列に変換する
    ''' </summary>
    ''' <param name="STR">文字列 String</param>
    ''' <param name="Encode">文字コード</param>
    ''' <returns>string byte配列 byte[]</returns>
    ''' <remarks></remarks>
    Public Shared Function Str2Byte(ByRef STR As String, Optional ByRef Encode As String = "utf-8") As Byte()
        Return Encoding.GetEncoding(Encode).GetBytes(STR)
    End Function

#End Region

#End Region

End Class
