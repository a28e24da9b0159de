' Stand-in for XNA Framework 3.1 graphics (Microsoft.Xna.Framework.Graphics): a software renderer on
' System.Drawing. Sprites are drawn into a back buffer of the presentation size; Present paints it onto
' the device's window and waits out the rest of the display's frame, as a vsync'ed device does.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms
Imports GdiColor = System.Drawing.Color

Namespace Microsoft.Xna.Framework.Graphics

    Public Enum SpriteEffects
        None = 0
        FlipHorizontally = 1
    End Enum

    Public Enum SpriteBlendMode
        None
        AlphaBlend
    End Enum

    Public Enum SwapEffect
        [Default]
        Discard
    End Enum

    Public Enum DeviceType
        Hardware
    End Enum

    Public Enum GraphicsDeviceStatus
        Normal
        NotReset
    End Enum

    <Serializable()> Public Structure Color
        Public R, G, B, A As Byte

        Public Sub New(r As Byte, g As Byte, b As Byte, a As Byte)
            Me.R = r : Me.G = g : Me.B = b : Me.A = a
        End Sub

        Private Shared Function Named(name As String) As Color
            Dim c As GdiColor = GdiColor.FromName(name)
            Return New Color(c.R, c.G, c.B, c.A)
        End Function

        Public Shared Function Lerp(value1 As Color, value2 As Color, amount As Single) As Color
            Return New Color(Mix(value1.R, value2.R, amount), Mix(value1.G, value2.G, amount), _
                             Mix(value1.B, value2.B, amount), Mix(value1.A, value2.A, amount))
        End Function

        Private Shared Function Mix(a As Byte, b As Byte, amount As Single) As Byte
            Return CByte(Math.Max(0, Math.Min(255, a + (CInt(b) - a) * amount)))
        End Function

        Public Shared ReadOnly White As Color = Named("White"), Black As Color = Named("Black"), Gray As Color = Named("Gray"), _
            DodgerBlue As Color = Named("DodgerBlue"), Yellow As Color = Named("Yellow"), Red As Color = Named("Red"), _
            Coral As Color = Named("Coral"), PaleTurquoise As Color = Named("PaleTurquoise"), LightSalmon As Color = Named("LightSalmon"), _
            LightBlue As Color = Named("LightBlue"), Green As Color = Named("Green"), DarkBlue As Color = Named("DarkBlue"), _
            SandyBrown As Color = Named("SandyBrown"), RoyalBlue As Color = Named("RoyalBlue"), Pink As Color = Named("Pink"), _
            OrangeRed As Color = Named("OrangeRed"), LightGreen As Color = Named("LightGreen"), HotPink As Color = Named("HotPink"), _
            DimGray As Color = Named("DimGray"), DarkViolet As Color = Named("DarkViolet"), DarkRed As Color = Named("DarkRed"), _
            DarkOrange As Color = Named("DarkOrange"), DarkGreen As Color = Named("DarkGreen"), DarkGray As Color = Named("DarkGray"), _
            Brown As Color = Named("Brown"), Blue As Color = Named("Blue"), SlateGray As Color = Named("SlateGray"), _
            Purple As Color = Named("Purple"), MediumOrchid As Color = Named("MediumOrchid"), Maroon As Color = Named("Maroon"), _
            LightGray As Color = Named("LightGray"), LightGoldenrodYellow As Color = Named("LightGoldenrodYellow"), _
            GreenYellow As Color = Named("GreenYellow"), Cyan As Color = Named("Cyan"), Orange As Color = Named("Orange")
    End Structure

    Public Class DisplayMode
        Public RefreshRate As Integer
    End Class

    ''' <summary>The one display. Its refresh rate is 60 Hz unless XNA_STANDIN_REFRESH_RATE gives another.</summary>
    Public Class GraphicsAdapter
        Public ReadOnly CurrentDisplayMode As New DisplayMode
        Public Shared ReadOnly Adapters As New List(Of GraphicsAdapter) From {New GraphicsAdapter}

        Private Sub New()
            Dim rate As Integer
            If Not Integer.TryParse(Environment.GetEnvironmentVariable("XNA_STANDIN_REFRESH_RATE"), rate) OrElse rate <= 0 Then rate = 60
            CurrentDisplayMode.RefreshRate = rate
        End Sub
    End Class

    Public Class PresentationParameters
        Public SwapEffect As SwapEffect
        Public BackBufferWidth, BackBufferHeight As Integer
    End Class

    Public Class GraphicsDevice
        ''' <summary>
        ''' Nothing raises DeviceLost and the status always stays Normal in this stub, whereas an
        ''' XNA device can be lost and then reports another status until it is reset.
        ''' </summary>
        Public Event DeviceLost As EventHandler
        Public ReadOnly GraphicsDeviceStatus As GraphicsDeviceStatus = GraphicsDeviceStatus.Normal
        Private ReadOnly _adapter As GraphicsAdapter
        Private ReadOnly _window As IntPtr
        Private _backBuffer As System.Drawing.Bitmap
        Friend Canvas As System.Drawing.Graphics
        Private ReadOnly _frameClock As Stopwatch = Stopwatch.StartNew()

        Public Sub New(adapter As GraphicsAdapter, type As DeviceType, window As IntPtr, params As PresentationParameters)
            _adapter = adapter
            _window = window
            Reset(params, adapter)
        End Sub

        Public ReadOnly Property DisplayMode As DisplayMode
            Get
                Return _adapter.CurrentDisplayMode
            End Get
        End Property

        Public Sub Reset(params As PresentationParameters, adapter As GraphicsAdapter)
            _backBuffer = New System.Drawing.Bitmap(params.BackBufferWidth, params.BackBufferHeight, PixelFormat.Format32bppPArgb)
            Canvas = System.Drawing.Graphics.FromImage(_backBuffer)
            Canvas.InterpolationMode = InterpolationMode.NearestNeighbor
            Canvas.PixelOffsetMode = PixelOffsetMode.Half
        End Sub

        Public Sub Clear(c As Color)
            Canvas.Clear(GdiColor.FromArgb(c.A, c.R, c.G, c.B))
        End Sub

        Public Sub Present()
            Dim window As Control = Control.FromHandle(_window)
            If window IsNot Nothing AndAlso window.IsHandleCreated AndAlso window.Visible Then
                Using g As System.Drawing.Graphics = window.CreateGraphics()
                    g.InterpolationMode = InterpolationMode.NearestNeighbor
                    g.DrawImage(_backBuffer, New System.Drawing.Rectangle(System.Drawing.Point.Empty, window.ClientSize))
                End Using
            End If
            Dim frameMs As Double = 1000.0 / DisplayMode.RefreshRate
            Dim waitMs As Double = frameMs - _frameClock.Elapsed.TotalMilliseconds
            If waitMs > 0 Then Threading.Thread.Sleep(CInt(Math.Floor(waitMs)))
            _frameClock.Restart()
        End Sub

        Public Sub Dispose()
            Canvas.Dispose()
            _backBuffer.Dispose()
        End Sub
    End Class

    Public Class SpriteFont
    End Class

    Public Class Texture2D
        Private ReadOnly _image As System.Drawing.Bitmap
        Private ReadOnly _tinted As New Dictionary(Of Integer, System.Drawing.Bitmap)

        Private Sub New(image As System.Drawing.Bitmap)
            _image = image
        End Sub

        Public Shared Function FromFile(device As GraphicsDevice, stream As Stream) As Texture2D
            Using decoded As System.Drawing.Image = System.Drawing.Image.FromStream(stream)
                Return New Texture2D(New System.Drawing.Bitmap(decoded))
            End Using
        End Function

        Public ReadOnly Property Width As Integer
            Get
                Return _image.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return _image.Height
            End Get
        End Property

        ''' <summary>The image with each channel multiplied by the tint, as a sprite's colour modulates it.</summary>
        Friend Function Tinted(tint As Color) As System.Drawing.Bitmap
            Dim key As Integer = (CInt(tint.A) << 24) Or (CInt(tint.R) << 16) Or (CInt(tint.G) << 8) Or tint.B
            Dim result As System.Drawing.Bitmap = Nothing
            If _tinted.TryGetValue(key, result) Then Return result
            If _tinted.Count > 256 Then
                For Each old In _tinted.Values
                    old.Dispose()
                Next
                _tinted.Clear()
            End If
            Dim matrix As New ColorMatrix()
            matrix.Matrix00 = tint.R / 255.0F : matrix.Matrix11 = tint.G / 255.0F
            matrix.Matrix22 = tint.B / 255.0F : matrix.Matrix33 = tint.A / 255.0F
            result = New System.Drawing.Bitmap(Width, Height, PixelFormat.Format32bppPArgb)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(result), attributes As New ImageAttributes()
                attributes.SetColorMatrix(matrix)
                g.DrawImage(_image, New System.Drawing.Rectangle(0, 0, Width, Height), 0, 0, Width, Height, System.Drawing.GraphicsUnit.Pixel, attributes)
            End Using
            _tinted(key) = result
            Return result
        End Function
    End Class

    Public Class SpriteBatch
        Private ReadOnly _device As GraphicsDevice

        Public Sub New(device As GraphicsDevice)
            _device = device
        End Sub

        ''' <summary>
        ''' Begin and End do nothing in this stub: each Draw paints at once, the blend mode is
        ''' ignored so sprites are always alpha-blended, and the order of calls is not checked,
        ''' whereas XNA queues sprites until End and throws when Draw comes before Begin.
        ''' </summary>
        Public Sub Begin(blendMode As SpriteBlendMode)
        End Sub

        Public Sub [End]()
        End Sub

        ''' <summary>The stand-in's batch draws straight onto the device and holds nothing to release.</summary>
        Public Sub Dispose()
        End Sub

        Public Sub Draw(texture As Texture2D, destination As Rectangle, tint As Color)
            Draw(texture, destination, Nothing, tint, 0, Vector2.Zero, SpriteEffects.None, 0)
        End Sub

        ''' <summary>
        ''' The texture is scaled to the destination's size, turned by rotation (radians) about origin
        ''' (texture pixels), which lands on the destination's corner, and flipped by effects.
        ''' </summary>
        Public Sub Draw(texture As Texture2D, destination As Rectangle, source As Nullable(Of Rectangle), tint As Color, rotation As Single, origin As Vector2, effects As SpriteEffects, layerDepth As Single)
            ' The source rectangle and layer depth are ignored in this stub, so the whole texture
            ' is always drawn, unlike XNA, which draws only the source part; a null texture is
            ' skipped here, where XNA throws.
            If texture Is Nothing OrElse tint.A = 0 OrElse destination.Width = 0 OrElse destination.Height = 0 Then Exit Sub
            Dim g As System.Drawing.Graphics = _device.Canvas
            Dim saved As GraphicsState = g.Save()
            g.TranslateTransform(destination.X, destination.Y)
            g.RotateTransform(CSng(rotation * 180 / Math.PI))
            g.ScaleTransform(CSng(destination.Width / texture.Width), CSng(destination.Height / texture.Height))
            g.TranslateTransform(-origin.X, -origin.Y)
            If effects = SpriteEffects.FlipHorizontally Then
                g.TranslateTransform(texture.Width, 0)
                g.ScaleTransform(-1, 1)
            End If
            g.DrawImage(texture.Tinted(tint), 0, 0, texture.Width, texture.Height)
            g.Restore(saved)
        End Sub
    End Class

End Namespace
