' Assembly-private value types for a 3-D coordinate and an axis-aligned 2-D extent.
Namespace RasterTools
    Friend Structure Vector3
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Friend Structure Bounds
        Public MinX As Double
        Public MinY As Double
        Public MaxX As Double
        Public MaxY As Double
    End Structure
End Namespace
