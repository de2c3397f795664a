Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace RasterTools

    ''' <summary>
    ''' Name objects of the geoprocessing tools, by tool index. Each tool's FullName asks for its own
    ''' index under a name of its own; all of them hand out the same kind of name object.
    ''' </summary>
    Friend Module NameFactory

        ' The keys of IXLABEXFactory.GetFunction, in the order its GetFunctionNames lists the tools:
        ' a tool's index is its place in that list (BuildPolygonZTIN 0 ... VolumeBetweenRasters 94).
        Private ReadOnly ToolNames() As String = {"BuildESRITINFromPolyZ", "PolyzToESRITIN", "AnalyzeTIN", "ContourFromPolyzTIN", "ContourFromEsriTIN", "CleanBoundaries", _
            "SmoothRaster", "ChangeRasterType", "ClipRasterWithPolygons", "EraseRasterWithPolygons", "ConstantRaster", "RandomRaster", _
            "ClipRasterWithEnvelope", "ContourToRaster", "IDW", "EdgesEsriTIN", "PeaksAndSinksEsriTIN", "NodesEsriTIN", _
            "EdgesPolygonZTIN", "PeaksAndSinksPolygonZTIN", "NodesPolygonZTIN", "ESRITINToRaster", "MultipatchToPolygon", "Polygon3dCharsEsriTIN", _
            "Polygon3dCharsPolygonZTIN", "PolygonToMultipatchEsriTIN", "PolygonToMultipatchPolygonZTIN", "FeaturesTo3DEsriTIN", "FeaturesTo3DPolygonZTIN", "FeaturesTo3DRaster", _
            "FeaturesToRaster", "PolylineZChars", "CleanContourGaps", "SplitPolylineBySlope", "CleanPolylineZSpikes", "OffsetZs", _
            "MultiplyZs", "AspectFromEsriTIN", "AspectFromPolygonZTIN", "SlopeFromEsriTIN", "SlopeFromPolygonZTIN", "VolumeOfEsriTIN", _
            "VolumeOfPolygonZTIN", "VolumeOfPolygonsEsriTIN", "VolumeOfPolygonsPolygonZTIN", "CutFillEsriTIN", "CutFillPolygonZTIN", "VisibilityEsriTIN", _
            "VisibilityPolygonZTIN", "RasterSlope", "RasterAspect", "RasterHillshade", "ContoursFromRaster", "RasterVolume", _
            "RasterCutFill", "Viewshed", "EUCDistance", "EUCDirection", "Voronoi", "CostDistanceSource", _
            "CostAllocationSource", "WeightedVoronoi", "CostAllocationRaster", "CostDistanceRaster", "ZonalStatistics", "Density", _
            "RasterCalculator", "ReplaceNoData", "ReleaseLicense", "GeneralCurvature", "PlanCurvature", "ProfileCurvature", _
            "FocalStatistics", "PointStatistics", "InvertRaster", "BuildESRITIN", "PolygonZToEsriTIN", "ModifyESRITIN", _
            "ModifyPolygonZTIN", "ResampleRaster", "NoFlowAreas", "FillDepressions", "FlowDirectionD8", "FlowDirectionDinf", _
            "FlowAccumulationD8", "FlowAccumulationDinf", "ExtractOutlets", "CreateStreamRaster", "StrahlerStreamOrder", "StreamLink", _
            "StreamRasterToFeatures", "SnapPourPoints", "Watershed", "StreamsAndWatershed", "VolumeBetweenRasters"}

        ' The name object the factory opens by its key, as its GetFunctionName hands it out.
        Private Function GPNameOf(ByVal index As Integer) As IName
            Dim gpName As IGPName = New GPFunctionNameClass
            gpName.Name = ToolNames(index)
            gpName.Factory = New Global.FenlaNia.IXLABEXFactory
            Return CType(gpName, IName)
        End Function

        Friend Function CreateName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CreateFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CreateGPFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CreateGPToolFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CreateToolName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CreateToolboxName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function CastIName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETG_GetFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETS_GetFuncName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETS_GetGPToolName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETS_MakeToolName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ETTargetFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_FullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_FunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_GetFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_GetNameObj_FromName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_GetToolFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_GetToolName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ET_Info(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function FullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GPT_GetName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetATool(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetDomainEnvironment(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetETName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetFullNam(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetFullNameObject(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetFunctionFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetGPFunctionName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetIGPFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetLocalizedName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetNameObject(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetToolInfo(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function GetToolName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function IXLABEXToolNameObject(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function IXLABEX_ToolByID(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function LoadNativeTool_FullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function MakeFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function Pub_gFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ToolFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ToolboxGPFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function XQ_GetName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function ap_GetGPFuncName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function getEditorName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function get_ToolboxGPFullName(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

        Friend Function qy(ByVal index As Integer) As IName
            Return GPNameOf(index)
        End Function

    End Module

End Namespace
