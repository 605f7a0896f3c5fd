' Stand-in for DotSpatial.Data, which is not served for this framework: the rectangle of a map extent.
Namespace DotSpatial.Data
    Public Class Extent
        Public Property MinX As Double
        Public Property MinY As Double
        Public Property MaxX As Double
        Public Property MaxY As Double
        Public Sub New(minX As Double, minY As Double, maxX As Double, maxY As Double)
            Me.MinX = minX
            Me.MinY = minY
            Me.MaxX = maxX
            Me.MaxY = maxY
        End Sub
    End Class
End Namespace
