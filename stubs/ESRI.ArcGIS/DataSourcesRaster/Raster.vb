' Part of the ArcObjects stand-in: ESRI.ArcGIS.DataSourcesRaster (raster datasets, rasters and bands, read through GDAL).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports OSGeo.GDAL
Namespace ESRI.ArcGIS.DataSourcesRaster
    Public Interface IRaster2
        Function GetPixelValue(iBand As Integer, iColumn As Integer, iRow As Integer) As Object
        Function ToPixelColumn(dX As Double) As Integer
        Function ToPixelRow(dY As Double) As Integer
    End Interface
    Public Interface IRasterWorkspace
        Function OpenRasterDataset(Name As String) As IRasterDataset
    End Interface
    Public Interface IRasterBandCollection
        ReadOnly Property Count As Integer
        Function Item(Index As Integer) As IRasterBand
    End Interface
    Public Interface IRasterPyramid
        ReadOnly Property Present As Boolean
        Sub Create()
    End Interface
    Public Interface IRasterPyramid2 : Inherits IRasterPyramid : End Interface
    Public Interface IRasterProps
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
        ReadOnly Property MeanCellSize As IPnt
        ReadOnly Property NoDataValue As Object
        ReadOnly Property PixelType As rstPixelType
        ReadOnly Property IsInteger As Boolean
    End Interface
    Public Interface IRasterBand
        ReadOnly Property Statistics As IRasterStatistics
        Sub ComputeStatsAndHist()
    End Interface
    Public Interface IRasterStatistics
        ReadOnly Property Minimum As Double
        ReadOnly Property Maximum As Double
        Sub Recalculate()
    End Interface
    Public Interface IRasterDatasetEdit2
        Sub ComputeStats(bandIndex As Integer)
    End Interface

    ' What GDAL reports of a raster file.
    Friend Class RasterInfo
        Public Width, Height, Bands As Integer
        Public Transform(5) As Double
        Public Wkt As String
        Public DataType As DataType
        Public NoData() As Double
    End Class
    Friend Module RasterStore
        Public Function Open(path As String, Optional update As Boolean = False) As Dataset
            Gdal.AllRegister()
            Return Gdal.Open(path, If(update, Access.GA_Update, Access.GA_ReadOnly))
        End Function
        Public Function Info(path As String) As RasterInfo
            Using ds = Open(path)
                Dim r As New RasterInfo With {.Width = ds.RasterXSize, .Height = ds.RasterYSize, .Bands = ds.RasterCount, .Wkt = ds.GetProjectionRef()}
                ds.GetGeoTransform(r.Transform)
                r.DataType = ds.GetRasterBand(1).DataType
                ReDim r.NoData(r.Bands - 1)
                For b = 1 To r.Bands
                    Dim v As Double, has As Integer
                    ds.GetRasterBand(b).GetNoDataValue(v, has)
                    r.NoData(b - 1) = If(has <> 0, v, Double.NaN)
                Next
                Return r
            End Using
        End Function
        Public Function PixelType(t As DataType) As rstPixelType
            Select Case t
                Case DataType.GDT_Byte : Return rstPixelType.PT_UCHAR
                Case DataType.GDT_UInt16 : Return rstPixelType.PT_USHORT
                Case DataType.GDT_Int16 : Return rstPixelType.PT_SHORT
                Case DataType.GDT_UInt32 : Return rstPixelType.PT_ULONG
                Case DataType.GDT_Int32 : Return rstPixelType.PT_LONG
                Case DataType.GDT_Float32 : Return rstPixelType.PT_FLOAT
                Case DataType.GDT_Float64 : Return rstPixelType.PT_DOUBLE
            End Select
            Return rstPixelType.PT_UNKNOWN
        End Function
        ' GDAL cannot write ArcInfo grids (its AIG driver only reads them): a GRID output is written as a GeoTIFF
        ' under the grid's name. Rasters in a geodatabase are not written either.
        Public Function DriverName(fmt As String) As String
            Select Case fmt.ToUpperInvariant()
                Case "TIFF", "GRID" : Return "GTiff"
                Case "IMAGINE IMAGE" : Return "HFA"
                Case "BMP", "PNG" : Return fmt.ToUpperInvariant()
                Case "JPG" : Return "JPEG"
            End Select
            Return Nothing
        End Function
        ' Overviews at factors 2, 4, 8, ... down to about 256 cells, into GDAL's external .ovr file.
        Public Sub BuildPyramids(path As String)
            Using ds = Open(path)
                Dim levels As New List(Of Integer), size = Math.Max(ds.RasterXSize, ds.RasterYSize)
                Do While size \ (2 << levels.Count) >= 128
                    levels.Add(2 << levels.Count)
                Loop
                If levels.Count = 0 Then levels.Add(2)
                If ds.BuildOverviews("NEAREST", levels.ToArray(), Nothing, Nothing) <> 0 Then Throw New InvalidOperationException("Building pyramids for " & path & " failed")
            End Using
        End Sub
    End Module

    Public Class RasterDatasetClass
        Implements IRasterDataset2, IGeoDataset, IDataset, IRasterPyramid2, IRasterBandCollection, ISaveAs2, IRasterDatasetEdit2
        Public ReadOnly Property CompleteName As String Implements IRasterDataset.CompleteName
        Private m_info As RasterInfo
        Public Sub New(path As String)
            CompleteName = path
        End Sub
        Friend ReadOnly Property Info As RasterInfo
            Get
                If m_info Is Nothing Then m_info = RasterStore.Info(CompleteName)
                Return m_info
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(CompleteName)
            End Get
        End Property
        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return IO.Path.GetFileNameWithoutExtension(CompleteName)
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return New WorkspaceClass(IO.Path.GetDirectoryName(CompleteName), esriWorkspaceType.esriFileSystemWorkspace)
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim t = Info.Transform, e As New EnvelopeClass With {.SpatialReference = SpatialReference}
                e.PutCoords(t(0), t(3) + Info.Height * t(5), t(0) + Info.Width * t(1), t(3))
                Return e
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return SpatialReferenceBase.FromWkt(Info.Wkt)
            End Get
        End Property
        Public Function CreateFullRaster() As IRaster Implements IRasterDataset2.CreateFullRaster
            Return New RasterClass(Me)
        End Function
        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return IO.File.Exists(CompleteName) OrElse IO.Directory.Exists(CompleteName)
        End Function
        Public Sub Delete() Implements IDataset.Delete
            If IO.Directory.Exists(CompleteName) Then IO.Directory.Delete(CompleteName, True) Else DatasetStore.Delete(CType(Workspace, WorkspaceClass), Name)
        End Sub
        Public ReadOnly Property Present As Boolean Implements IRasterPyramid.Present
            Get
                Return IO.File.Exists(CompleteName & ".ovr") OrElse IO.File.Exists(IO.Path.ChangeExtension(CompleteName, ".rrd"))
            End Get
        End Property
        Public Sub Create() Implements IRasterPyramid.Create
            RasterStore.BuildPyramids(CompleteName)
        End Sub
        Public ReadOnly Property Count As Integer Implements IRasterBandCollection.Count
            Get
                Return Info.Bands
            End Get
        End Property
        Public Function Item(Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Return New RasterBandClass(Me, Index + 1)
        End Function
        Public Function CanSaveAs(fmt As String) As Boolean Implements ISaveAs.CanSaveAs
            Dim d = RasterStore.DriverName(fmt)
            Return d IsNot Nothing AndAlso Gdal.GetDriverByName(d) IsNot Nothing
        End Function
        Public Function SaveAs(Name As String, Workspace As IWorkspace, fmt As String) As IDataset Implements ISaveAs.SaveAs
            If RasterStore.DriverName(fmt) Is Nothing OrElse Workspace.Type <> esriWorkspaceType.esriFileSystemWorkspace Then Throw New NotSupportedException("ISaveAs.SaveAs (raster format " & fmt & " in " & Workspace.PathName & ")")
            Dim target = IO.Path.Combine(Workspace.PathName, Name)
            Using src = RasterStore.Open(CompleteName)
                Gdal.GetDriverByName(RasterStore.DriverName(fmt)).CreateCopy(target, src, 0, Nothing, Nothing, Nothing).Dispose()
            End Using
            Return New RasterDatasetClass(target)
        End Function
        Public Sub ComputeStats(bandIndex As Integer) Implements IRasterDatasetEdit2.ComputeStats
            For b = 0 To Count - 1
                CType(Item(b), RasterBandClass).ComputeStatsAndHist()
            Next
        End Sub
    End Class

    ' A raster: the full extent of one raster dataset.
    Public Class RasterClass : Implements IRaster, IRaster2, IGeoDataset, IRasterProps, IRasterBandCollection, ISaveAs2
        Friend ReadOnly Dataset As RasterDatasetClass
        Friend Sub New(ds As RasterDatasetClass)
            Dataset = ds
        End Sub
        Public ReadOnly Property Width As Integer Implements IRasterProps.Width
            Get
                Return Dataset.Info.Width
            End Get
        End Property
        Public ReadOnly Property Height As Integer Implements IRasterProps.Height
            Get
                Return Dataset.Info.Height
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IRasterProps.Extent, IGeoDataset.Extent
            Get
                Return Dataset.Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IRasterProps.SpatialReference, IGeoDataset.SpatialReference
            Get
                Return Dataset.SpatialReference
            End Get
        End Property
        Public ReadOnly Property MeanCellSize As IPnt Implements IRasterProps.MeanCellSize
            Get
                Return New DblPntClass With {.X = Math.Abs(Dataset.Info.Transform(1)), .Y = Math.Abs(Dataset.Info.Transform(5))}
            End Get
        End Property
        ' One value per band, as ArcObjects hands it out.
        Public ReadOnly Property NoDataValue As Object Implements IRasterProps.NoDataValue
            Get
                Return Dataset.Info.NoData.Clone()
            End Get
        End Property
        Public ReadOnly Property PixelType As rstPixelType Implements IRasterProps.PixelType
            Get
                Return RasterStore.PixelType(Dataset.Info.DataType)
            End Get
        End Property
        Public ReadOnly Property IsInteger As Boolean Implements IRasterProps.IsInteger
            Get
                Return PixelType < rstPixelType.PT_FLOAT
            End Get
        End Property
        Public Function ToPixelColumn(dX As Double) As Integer Implements IRaster2.ToPixelColumn
            Return CInt(Math.Floor((dX - Dataset.Info.Transform(0)) / Dataset.Info.Transform(1)))
        End Function
        Public Function ToPixelRow(dY As Double) As Integer Implements IRaster2.ToPixelRow
            Return CInt(Math.Floor((dY - Dataset.Info.Transform(3)) / Dataset.Info.Transform(5)))
        End Function
        ' The cell value, or Nothing for NoData and cells outside the raster.
        Public Function GetPixelValue(iBand As Integer, iColumn As Integer, iRow As Integer) As Object Implements IRaster2.GetPixelValue
            If iColumn < 0 OrElse iRow < 0 OrElse iColumn >= Width OrElse iRow >= Height Then Return Nothing
            Dim buf(0) As Double
            Using ds = RasterStore.Open(Dataset.CompleteName)
                ds.GetRasterBand(iBand + 1).ReadRaster(iColumn, iRow, 1, 1, buf, 1, 1, 0, 0)
            End Using
            Dim nd = Dataset.Info.NoData(iBand)
            Return If(buf(0) = nd OrElse (Double.IsNaN(nd) AndAlso Double.IsNaN(buf(0))), Nothing, CObj(buf(0)))
        End Function
        Public ReadOnly Property Count As Integer Implements IRasterBandCollection.Count
            Get
                Return Dataset.Count
            End Get
        End Property
        Public Function Item(Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Return Dataset.Item(Index)
        End Function
        Public Function CanSaveAs(fmt As String) As Boolean Implements ISaveAs.CanSaveAs
            Return Dataset.CanSaveAs(fmt)
        End Function
        Public Function SaveAs(Name As String, Workspace As IWorkspace, fmt As String) As IDataset Implements ISaveAs.SaveAs
            Return Dataset.SaveAs(Name, Workspace, fmt)
        End Function
    End Class

    Public Class RasterBandClass : Implements IRasterBand, IRasterStatistics, IRasterProps
        Private ReadOnly m_ds As RasterDatasetClass, m_band As Integer
        Private m_min As Double = Double.NaN, m_max As Double = Double.NaN
        Friend Sub New(ds As RasterDatasetClass, band As Integer)
            m_ds = ds : m_band = band
        End Sub
        ' A band has the properties of its dataset's raster.
        Private ReadOnly Property Props As IRasterProps
            Get
                Return New RasterClass(m_ds)
            End Get
        End Property
        Public ReadOnly Property Width As Integer Implements IRasterProps.Width
            Get
                Return Props.Width
            End Get
        End Property
        Public ReadOnly Property Height As Integer Implements IRasterProps.Height
            Get
                Return Props.Height
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IRasterProps.Extent
            Get
                Return Props.Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IRasterProps.SpatialReference
            Get
                Return Props.SpatialReference
            End Get
        End Property
        Public ReadOnly Property MeanCellSize As IPnt Implements IRasterProps.MeanCellSize
            Get
                Return Props.MeanCellSize
            End Get
        End Property
        Public ReadOnly Property NoDataValue As Object Implements IRasterProps.NoDataValue
            Get
                Return Props.NoDataValue
            End Get
        End Property
        Public ReadOnly Property PixelType As rstPixelType Implements IRasterProps.PixelType
            Get
                Return Props.PixelType
            End Get
        End Property
        Public ReadOnly Property IsInteger As Boolean Implements IRasterProps.IsInteger
            Get
                Return Props.IsInteger
            End Get
        End Property
        Public ReadOnly Property Statistics As IRasterStatistics Implements IRasterBand.Statistics
            Get
                If Double.IsNaN(m_min) Then Recalculate()
                Return Me
            End Get
        End Property
        Public Sub ComputeStatsAndHist() Implements IRasterBand.ComputeStatsAndHist
            Recalculate()
            Dim mean As Double, sd As Double
            Using ds = RasterStore.Open(m_ds.CompleteName, True)
                Dim b = ds.GetRasterBand(m_band)
                b.ComputeStatistics(False, m_min, m_max, mean, sd, Nothing, Nothing)
                b.SetStatistics(m_min, m_max, mean, sd)
            End Using
        End Sub
        Public Sub Recalculate() Implements IRasterStatistics.Recalculate
            Dim mean As Double, sd As Double
            Using ds = RasterStore.Open(m_ds.CompleteName)
                ds.GetRasterBand(m_band).ComputeStatistics(False, m_min, m_max, mean, sd, Nothing, Nothing)
            End Using
        End Sub
        Public ReadOnly Property Minimum As Double Implements IRasterStatistics.Minimum
            Get
                Return m_min
            End Get
        End Property
        Public ReadOnly Property Maximum As Double Implements IRasterStatistics.Maximum
            Get
                Return m_max
            End Get
        End Property
    End Class

    <Runtime.InteropServices.ProgId("esriDataSourcesRaster.RasterWorkspaceFactory")> Public Class RasterWorkspaceFactoryClass : Inherits WorkspaceFactoryBase : Implements RasterWorkspaceFactory
        Public Sub New()
            MyBase.New(esriWorkspaceType.esriFileSystemWorkspace)
        End Sub
        Protected Overrides ReadOnly Property ProgID As String = "esriDataSourcesRaster.RasterWorkspaceFactory"
    End Class
    <Runtime.InteropServices.CoClass(GetType(RasterWorkspaceFactoryClass))> Public Interface RasterWorkspaceFactory : Inherits IWorkspaceFactory : End Interface
End Namespace
