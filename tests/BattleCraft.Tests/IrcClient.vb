''' <summary>
''' A plain IRC client on a loopback port, reading and writing lines as iso-2022-jp.
''' </summary>
Public Class IrcClient
    Implements IDisposable
    Private ReadOnly Client As TcpClient
    Private ReadOnly Reader As IO.StreamReader
    Private ReadOnly Writer As IO.StreamWriter

    Public Sub New(ByVal Port As Integer, ByVal Nick As String)
        Client = New TcpClient("127.0.0.1", Port)
        Client.ReceiveTimeout = 5000
        Dim Encoding As Text.Encoding = Text.Encoding.GetEncoding("iso-2022-jp")
        Reader = New IO.StreamReader(Client.GetStream, Encoding)
        Writer = New IO.StreamWriter(Client.GetStream, Encoding) With {.NewLine = vbCrLf, .AutoFlush = True}
        Send("NICK " & Nick)
        Send("USER " & Nick & " 0 * :" & Nick)
        WaitFor(" 001 ")
    End Sub

    Public Sub Send(ByVal Line As String)
        Writer.WriteLine(Line)
    End Sub

    ''' <summary>
    ''' Reads lines until one contains Text and returns it; Nothing when the connection ends or
    ''' nothing more comes.
    ''' </summary>
    Public Function WaitFor(ByVal Text As String) As String
        Try
            Do
                Dim Line As String = Reader.ReadLine()
                If Line Is Nothing OrElse Line.Contains(Text) Then Return Line
            Loop
        Catch ex As IO.IOException
            Return Nothing
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Close()
    End Sub
End Class
