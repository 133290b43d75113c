Public Class Sleep
    Private Delegate Sub Wait(ByVal ms As Integer)

    ''' <summary>
    ''' Calls callback after ms on another thread, with state as the IAsyncResult's AsyncState.
    ''' </summary>
    Public Shared Sub AsyncSleep(ByVal ms As Integer, ByVal state As Object, ByVal callback As AsyncCallback)
        Dim W As New Wait(AddressOf Threading.Thread.Sleep)
        W.BeginInvoke(ms, callback, state)
    End Sub
End Class
