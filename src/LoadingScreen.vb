''' <summary>
''' Passes every key release on this form to the default GentrieveGame form's key-up handler.
''' </summary>
Public Class LoadingScreen

    Private Sub LoadingScreen_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        My.Forms.GentrieveGame.GentrieveGame_KeyUp(sender, e)
    End Sub

End Class
