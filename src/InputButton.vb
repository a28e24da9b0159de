Public Class InputButton
    Inherits Button

    Protected Overrides Sub OnClick(e As EventArgs)
        'REBIND THE KEY (IF APPLICABLE)
        My.Forms.CustomControlForm.AssignNewKey(Me, Nothing)
    End Sub

    'This code makes It so when one of the InputButtons is selected it remarks that all keys can be input
    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        ' Returning True lets arrow keys and Tab reach KeyDown instead of moving focus.
        Return True
    End Function
End Class
