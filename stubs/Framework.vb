' Stand-in for XNA Framework 3.1 (Microsoft.Xna.Framework): the geometry types the game calls.
Namespace Microsoft.Xna.Framework

    ''' <summary>
    ''' Holds fields only, while XNA's Rectangle also has Contains and Intersects.
    ''' </summary>
    Public Structure Rectangle
        Public X, Y, Width, Height As Integer

        Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer)
            Me.X = x : Me.Y = y : Me.Width = width : Me.Height = height
        End Sub
    End Structure

    <Serializable()> Public Structure Vector2
        Public X, Y As Single

        Public Sub New(x As Single, y As Single)
            Me.X = x : Me.Y = y
        End Sub

        Public Shared ReadOnly Property Zero As Vector2
            Get
                Return New Vector2(0, 0)
            End Get
        End Property
    End Structure

End Namespace
