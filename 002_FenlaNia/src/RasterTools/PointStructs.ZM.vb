' Validity of a point's Z (bZ) or M value, for the geometry helpers.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module PointStructs

        ' False for Nothing and for a missing (NaN) or infinite value.
        Public Function IsValidZM(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
            If pPoint Is Nothing Then Return False
            Dim dValue As Double = If(bZ, pPoint.Z, pPoint.M)
            Return Not Double.IsNaN(dValue) AndAlso Not Double.IsInfinity(dValue)
        End Function

    End Module

End Namespace
