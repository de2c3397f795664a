' Calls the Hydrology library's public API on a small DEM that it writes, and prints the result code.
Imports OSGeo.GDAL

Module Program
    Function Main(ByVal args() As String) As Integer
        Dim sDir As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), "hydrology_example"))
        IO.Directory.CreateDirectory(sDir)
        Dim sDem As String = IO.Path.Combine(sDir, "dem.tif")
        Dim sSlope As String = IO.Path.Combine(sDir, "slope.tif")
        Gdal.AllRegister()
        Dim dem(99) As Single
        For i As Integer = 0 To 99
            dem(i) = CSng(2 * (i Mod 10) + (i \ 10))
        Next
        Using ds As Dataset = Gdal.GetDriverByName("GTiff").Create(sDem, 10, 10, 1, DataType.GDT_Float32, Nothing)
            ds.SetGeoTransform(New Double() {500000, 10, 0, 4000000, 0, -10})
            ds.GetRasterBand(1).WriteRaster(0, 0, 10, 10, dem, 10, 10, 0, 0)
        End Using
        Dim iRet As Integer = DormeRia.gCommon.giSlopeRaster(sDem, sSlope, True, False, 0)
        Console.WriteLine("giSlopeRaster(" & sDem & ", " & sSlope & ") returned " & iRet)
        Return 0
    End Function
End Module
