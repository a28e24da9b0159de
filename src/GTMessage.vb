''' <summary>
''' Message window shown over the game form; ShowMessage displays the text with the game as owner. A
''' button click first shows help for the world's start item and clears it. Otherwise the click
''' closes the window, refocuses and unpauses the game, and resets the player once if
''' ResetPlayerOnClick was set. Key releases are forwarded to the game's handler.
''' </summary>
Public Class GTMessage
    Public ResetPlayerOnClick As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub ShowMessage(ByVal msg As String)
        'Show and set owner
        Me.Show()
        Me.Owner = GentrieveGame

        Me.GTMsg.Text = msg
    End Sub

    Private Sub GTMButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GTMButton.Click
        If GentrieveGame.LoadedWorld.StartItem <> ITEM_TYPE.NONE Then
            'Supply help text on first start
            GentrieveGame.ShowItemHelp(GentrieveGame.LoadedWorld.StartItem)
            GentrieveGame.LoadedWorld.StartItem = ITEM_TYPE.NONE
        Else
            'Close and focus gentrieve
            Me.Close()
            GentrieveGame.Show()
            GentrieveGame.Focus()
            GentrieveGame.GamePaused = False

            'Reset player if necessary
            If Me.ResetPlayerOnClick Then
                Me.ResetPlayerOnClick = False
                GentrieveGame.ResetPlayer()
            End If
        End If
    End Sub

    Private Sub GTMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        GentrieveGame.GentrieveGame_KeyUp(sender, e)
    End Sub
End Class
