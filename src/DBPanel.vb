Public Class DBPanel
    Inherits Panel

    Dim oldMouseX, oldMouseY As Integer

    Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        Me.Cursor = Cursors.Cross
    End Sub

    'Don't paint the background!
    Protected Overloads Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If oldMouseX <> e.X Or oldMouseY <> e.Y Then
            GentrieveGame.KeyboardAimX = 0
        End If
        oldMouseX = e.X
        oldMouseY = e.Y
    End Sub

    'The cross shows while the mouse is over the canvas; the game reads that as being focused
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Me.Cursor
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Nothing
    End Sub

    Protected Overrides Function IsInputKey(keyData As System.Windows.Forms.Keys) As Boolean
        Return True
    End Function
End Class
