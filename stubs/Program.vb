' The stand-ins' start: "Stubs.exe wc3 [game name] [map path]" runs the Warcraft III stand-in,
' "Stubs.exe igd <address>" the router's internet gateway device stand-in.
Module Program
    Sub Main(ByVal args As String())
        If args.Length > 1 AndAlso args(0) = "igd" Then
            Dim G As New Gateway(args(1))
            G.Start()
        ElseIf args.Length > 0 AndAlso args(0) = "wc3" Then
            Dim W As New WC3Game
            If args.Length > 1 Then W.GameName = args(1)
            If args.Length > 2 Then W.MapPath = args(2)
            W.Start()
        Else
            Console.WriteLine("Stubs.exe wc3 [game name] [map path] | Stubs.exe igd <address>")
            Return
        End If
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
