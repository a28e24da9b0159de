' Stand-in for XNA Framework 3.1 input (Microsoft.Xna.Framework.Input): the real mouse buttons and the
' wheel turned over the game window, read through Windows Forms.
Imports System.Windows.Forms

Namespace Microsoft.Xna.Framework.Input

    Public Enum ButtonState
        Released
        Pressed
    End Enum

    ''' <summary>Values are the Windows virtual-key codes, as Windows Forms' KeyCode gives them.</summary>
    Public Enum Keys
        Space = 32
        A = 65
        D = 68
        E = 69
        I = 73
        J = 74
        K = 75
        L = 76
        M = 77
        P = 80
        Q = 81
        S = 83
        T = 84
        W = 87
        X = 88
        OemSemicolon = 186
        OemQuotes = 222
    End Enum

    Public Structure MouseState
        Public LeftButton, RightButton As ButtonState
        Public ScrollWheelValue As Integer
    End Structure

    Public NotInheritable Class Mouse
        Private Shared _handle As IntPtr
        Private Shared _wheel As Integer

        ''' <summary>The window whose wheel turns are counted: it and every control on it.</summary>
        Public Shared Property WindowHandle As IntPtr
            Get
                Return _handle
            End Get
            Set(value As IntPtr)
                _handle = value
                Dim window As Control = Control.FromHandle(value)
                If window IsNot Nothing Then ListenToWheel(window)
            End Set
        End Property

        Private Shared Sub ListenToWheel(c As Control)
            AddHandler c.MouseWheel, Sub(sender, e) _wheel += e.Delta
            AddHandler c.ControlAdded, Sub(sender, e) ListenToWheel(e.Control)
            For Each child As Control In c.Controls
                ListenToWheel(child)
            Next
        End Sub

        Public Shared Function GetState() As MouseState
            Dim state As New MouseState
            Dim buttons As MouseButtons = Control.MouseButtons
            If (buttons And MouseButtons.Left) <> 0 Then state.LeftButton = ButtonState.Pressed
            If (buttons And MouseButtons.Right) <> 0 Then state.RightButton = ButtonState.Pressed
            state.ScrollWheelValue = _wheel
            Return state
        End Function
    End Class

End Namespace
