''' <summary>
''' A form that puts APP.Version_Name in its version label when it loads.
''' </summary>
Public Class Credit

    Private Sub Credit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LABEL_VERSION.Text = APP.Version_Name
    End Sub

End Class
