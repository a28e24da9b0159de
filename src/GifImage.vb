' Reads the frames of a System.Drawing image along its first frame dimension. GetFrame changes the
' stored image's active frame, then returns a clone taken after that selection.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class GifImage
    Public gifImage As System.Drawing.Image

    Private dimension As FrameDimension
    Public frameCount As Integer

    Public Sub New(ByRef img As System.Drawing.Image)
        gifImage = img
        dimension = New FrameDimension(gifImage.FrameDimensionsList(0))
        frameCount = gifImage.GetFrameCount(dimension)
    End Sub

    Public Function GetFrame(ByVal index As Integer) As System.Drawing.Image
        gifImage.SelectActiveFrame(dimension, index)
        Return gifImage.Clone
    End Function
End Class
