' Stand-in for the display-settings helper that sets the monitor's refresh rate: here the display is
' the XNA stand-in's, and its rate is set to 60 Hz.
Imports Microsoft.Xna.Framework.Graphics

Public Module resChanger
    Public Sub setRefreshRate()
        GraphicsAdapter.Adapters(0).CurrentDisplayMode.RefreshRate = 60
    End Sub
End Module
