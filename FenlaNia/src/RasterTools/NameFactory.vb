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
        Private Function GPNameOf(ByVal iIndex As Integer) As IName
            Dim pGPName As IGPName = New GPFunctionNameClass
            pGPName.Name = ToolNames(iIndex)
            pGPName.Factory = New Global.FenlaNia.IXLABEXFactory
            Return CType(pGPName, IName)
        End Function

        Friend Function CreateName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CreateFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CreateGPFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CreateGPToolFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CreateToolName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CreateToolboxName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function CastIName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETG_GetFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETS_GetFuncName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETS_GetGPToolName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETS_MakeToolName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ETTargetFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_FullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_FunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_GetFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_GetNameObj_FromName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_GetToolFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_GetToolName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ET_Info(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function FullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GPT_GetName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetATool(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetDomainEnvironment(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetETName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetFullNameObject(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetFunctionFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetGPFunctionName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetIGPFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetLocalizedName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetNameObject(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetToolInfo(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function GetToolName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function IXLABEXToolNameObject(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function IXLABEX_ToolByID(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function LoadNativeTool_FullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function MakeFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function Pub_gFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ToolFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ToolboxGPFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function XQ_GetName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function ap_GetGPFuncName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function getEditorName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

        Friend Function get_ToolboxGPFullName(ByVal iIndex As Integer) As IName
            Return GPNameOf(iIndex)
        End Function

    End Module

End Namespace
