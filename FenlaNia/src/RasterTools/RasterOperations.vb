' Raster helpers of the tools: opening rasters and datasets, pixel types, statistics and pyramids.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Namespace RasterTools

    Friend Module RasterOperations

        ' The raster shown by a raster layer.
        Public Function ETG_OpenRasterFromLayer(ByVal pRasterLayer As IRasterLayer) As IRaster
            Try
                Return pRasterLayer.Raster
            Catch
                Return Nothing
            End Try
        End Function

        ' The dataset behind a raster layer, opened from the layer's file; Nothing when it cannot be opened.
        Public Function ETG_RasterDatasetFromLayer(ByVal pRasterLayer As IRasterLayer) As IRasterDataset2
            Try
                Dim sFile As String = pRasterLayer.FilePath
                Return ETG_OpenRasterDataset(IO.Path.GetDirectoryName(sFile), IO.Path.GetFileName(sFile), String.Empty)
            Catch
                Return Nothing
            End Try
        End Function

        ' Opens sName in the raster workspace sPath; the format is told by the file itself.
        Public Function ETG_OpenRasterDataset(ByVal sPath As String, ByVal sName As String, ByVal sFormat As String) As IRasterDataset2
            Try
                Dim pFactory As IWorkspaceFactory = New RasterWorkspaceFactory
                Dim pWorkspace As IRasterWorkspace = CType(pFactory.OpenFromFile(sPath, 0), IRasterWorkspace)
                Return CType(pWorkspace.OpenRasterDataset(sName), IRasterDataset2)
            Catch
                Return Nothing
            End Try
        End Function

        ' The pixel type of a raster (or of a dataset's full raster) without its "PT_" prefix; iType gets the host's
        ' rstPixelType number (0 to 2 for 1, 2 and 4 bit, 3 to 8 for the 8 to 32 bit integers, 9 for Float32, 10 for
        ' Float64, as the callers' checks against PT_FLOAT read it), or 99 with "UNKNOWN" when the type cannot be read.
        Public Function ETG_GetPixelType(ByVal pRaster As Object, ByRef iType As Integer) As String
            Try
                If TypeOf pRaster Is IRasterDataset2 Then pRaster = CType(pRaster, IRasterDataset2).CreateFullRaster()
                Dim ePixel As rstPixelType = CType(pRaster, IRasterProps).PixelType
                If ePixel <> rstPixelType.PT_UNKNOWN Then
                    iType = ePixel
                    Return ePixel.ToString().Substring(3)
                End If
            Catch
            End Try
            iType = 99
            Return "UNKNOWN"
        End Function

        ' Computes the statistics of every band, then builds pyramids when the dataset has none.
        Public Sub ETG_CalcStatsPyr(ByVal pRasterDataset As Object)
            Try
                Dim pBands As IRasterBandCollection = CType(pRasterDataset, IRasterBandCollection)
                For i As Integer = 0 To pBands.Count - 1
                    pBands.Item(i).ComputeStatsAndHist()
                Next
                Dim pPyramid As IRasterPyramid = TryCast(pRasterDataset, IRasterPyramid)
                If pPyramid IsNot Nothing AndAlso Not pPyramid.Present Then pPyramid.Create()
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETG_CalcStatsPyr", False)
            End Try
        End Sub

    End Module

End Namespace
