Imports OSGeo.GDAL

Namespace DormeRia
''' <summary>
''' One raster band with its cell type and nodata value. Given a nodata value, it is also set on
''' the band; otherwise the band's own value is read.
''' </summary>
Public Class clsBand
    Public band As Band
    Public dataType As DataType
    Public noDataValue As Double

    Public Sub New(ByVal oBand As Band)
        Dim iHasVal As Integer
        band = oBand
        dataType = oBand.DataType
        oBand.GetNoDataValue(noDataValue, iHasVal)
    End Sub

    Public Sub New(ByVal oBand As Band, ByVal dNoData As Double)
        band = oBand
        dataType = oBand.DataType
        noDataValue = dNoData
        oBand.SetNoDataValue(dNoData)
    End Sub
End Class
End Namespace
