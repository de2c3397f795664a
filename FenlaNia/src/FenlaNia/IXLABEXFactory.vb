' Exposes a catalogue of geoprocessing tools to the ArcGIS geoprocessing framework through one
' COM-visible factory class that implements IGPFunctionFactory. Registration hooks place the class
' in the geoprocessing function factory component category. After that the framework can ask the
' factory for its identity (alias, name, CLSID), for the list of tool name objects, for one name
' object by key, or for a new tool instance by key. GetFunction and GetFunctionName share the same
' string keys, and GetFunctionNames lists the matching name objects, so all three lists must be
' edited together whenever a tool is added, renamed or removed. The factory holds no fields, and
' every request builds its objects afresh.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
''' <summary>
''' The fixed GUID is the COM identity of the factory, and the CLSID property reads it back at run
''' time through reflection, so the two cannot drift apart. Changing the value gives the factory a
''' new COM identity, and it must then be registered again. ComVisible(True) is what exposes the
''' class when the assembly is registered for COM, which in turn lets the registration routines
''' below run.
''' </summary>
<Guid("D3B58AB1-5BA1-42dd-A095-E96392E3C13B"), ComVisible(True)> _
Public Class IXLABEXFactory
    Implements IGPFunctionFactory

#Region "Class Factory Component Category Registration"
    ' This routine registers the GPFunctionFactory with the Geoprocessing component
    ' category.
    <ComRegisterFunction()> _
    Private Shared Sub GPFunctionFactories_Register(ByVal regKey As String)
        ' Register the COM class as a GPFunctionFactory
        GPFunctionFactories.Register(regKey)
    End Sub

    ' This routine unregisters the Geoprocessing Function Factory from the Geoprocessing
    ' component category.
    <ComUnregisterFunction()> _
    Private Shared Sub GPFunctionFactories_Unregister(ByVal regKey As String)
        ' Unregister the COM class as a GPFunctionFactory
        GPFunctionFactories.Unregister(regKey)
    End Sub

#End Region

#Region "IGPFunctionFactory Members"

    ''' <summary>
    ''' Returns the same constant on every read, and it does not depend on the tool list below, so
    ''' adding or removing tools never changes it.
    ''' </summary>
    Private ReadOnly Property IGPFunctionFactory_Alias() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.Alias
        Get
            Return "Esri_3DAnalystTeam"
        End Get
    End Property

    ''' <summary>
    ''' Builds the UID on each read rather than caching one in a field, so each caller gets its own
    ''' UID object.
    ''' </summary>
    Private ReadOnly Property IGPFunctionFactory_CLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.CLSID
        Get
            Dim pUID As New UIDClass
            ' GetType().GUID yields the value of the Guid attribute on this class, and format "B"
            ' wraps it in braces with hyphens, giving {d3b58ab1-5ba1-42dd-a095-e96392e3c13b], with
            ' Guid.ToString producing lowercase hex digits. Because Me.GetType() is the runtime
            ' type, a subclass carrying its own Guid attribute would report its own value here.
            pUID.Value = Me.GetType().GUID.ToString("B")
            Return pUID
        End Get
    End Property

    Private ReadOnly Property IGPFunctionFactory_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.Name
        Get
            ' A literal that happens to equal the class name; it is not derived from the type, so
            ' renaming the class leaves this value unchanged.
            Return "IXLABEXFactory"
        End Get
    End Property

    ''' <summary>
    ''' Maps a tool key to a freshly constructed tool object. The keys are not always the class
    ''' names: "IDW" yields SurfaceRasterTool, and "ReleaseLicense" yields ET_GPReleaseLicense.
    ''' Callers must therefore pass the key string, not the class name. The function has one exit
    ''' point, and any key without an arm produces Nothing rather than an error.
    ''' </summary>
    Private Function IGPFunctionFactory_GetFunction(ByVal Name As String) As ESRI.ArcGIS.Geoprocessing.IGPFunction Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunction
        ' Starts as Nothing, so the result is already Nothing for an unmatched key before Case
        ' Else sets it again.
        Dim retFun As ESRI.ArcGIS.Geoprocessing.IGPFunction = Nothing
        ' The arms are tested top to bottom and the first match wins. Under the default Option
        ' Compare Binary the test is case-sensitive. For example, GetFunction("Watershed") reaches
        ' the arm near the end and returns a new IXLABEXWatershed, while GetFunction("watershed")
        ' matches no arm and returns Nothing.
        Select Case Name
            ' Every arm uses New, so two calls with the same key return two distinct tool objects
            ' that share no state through this factory.
            Case "BuildESRITINFromPolyZ"
                retFun = New IXLABEXBuildPolygonZTIN()
            Case "PolyzToESRITIN"
                retFun = New IXLABEXEsriTINToPolygonZ()
            Case "AnalyzeTIN"
                retFun = New IXLABEXAnalyzeTIN()
            Case "ContourFromPolyzTIN"
                retFun = New IXLABEXContoursFromPolygonZTIN()
            Case "ContourFromEsriTIN"
                retFun = New IXLABEXContoursFromEsriTIN()
            Case "CleanBoundaries"
                retFun = New IXLABEXCleanBoundaries
            Case "SmoothRaster"
                retFun = New IXLABEXSmoothRaster
            Case "ChangeRasterType"
                retFun = New IXLABEXChangeRasterType
            Case "ClipRasterWithPolygons"
                retFun = New IXLABEXClipRasterWithPolygons()
            Case "EraseRasterWithPolygons"
                retFun = New IXLABEXEraseRasterWithPolygons()
            Case "ConstantRaster"
                retFun = New IXLABEXConstantRaster
            Case "RandomRaster"
                retFun = New IXLABEXRandomRaster
            Case "ClipRasterWithEnvelope"
                retFun = New IXLABEXClipRasterWithEnvelope()
            Case "ContourToRaster"
                retFun = New IXLABEXContourToRaster
            ' The "IDW" key is served by SurfaceRasterTool, whose name lacks the IXLABEX prefix.
            ' GetFunctionName maps the same key to the same class, and the two must be changed
            ' together.
            Case "IDW"
                retFun = New SurfaceRasterTool()
            Case "EdgesEsriTIN"
                retFun = New IXLABEXEdgesEsriTIN
            Case "PeaksAndSinksEsriTIN"
                retFun = New IXLABEXPeaksAndSinksEsriTIN
            Case "NodesEsriTIN"
                retFun = New IXLABEXNodesEsriTIN
            Case "EdgesPolygonZTIN"
                retFun = New IXLABEXEdgesPolygonZTIN
            Case "PeaksAndSinksPolygonZTIN"
                retFun = New IXLABEXPeaksAndSinksPolygonZTIN
            Case "NodesPolygonZTIN"
                retFun = New IXLABEXNodesPolygonZTIN
            Case "ESRITINToRaster"
                retFun = New IXLABEXEsriTINToRaster
            Case "MultipatchToPolygon"
                retFun = New IXLABEXMultipatchToPolygon
            Case "Polygon3dCharsEsriTIN"
                retFun = New IXLABEXPolygon3dCharsEsriTIN
            Case "Polygon3dCharsPolygonZTIN"
                retFun = New IXLABEXPolygon3dCharsPolygonZTIN()
            Case "PolygonToMultipatchEsriTIN"
                retFun = New IXLABEXPolygonToMultipatchEsriTIN
            Case "PolygonToMultipatchPolygonZTIN"
                retFun = New IXLABEXPolygonToMultipatchPolygonZTIN
            Case "FeaturesTo3DEsriTIN"
                retFun = New IXLABEXFeaturesTo3DEsriTIN
            Case "FeaturesTo3DPolygonZTIN"
                retFun = New IXLABEXFeaturesTo3DPolygonZTIN
            Case "FeaturesTo3DRaster"
                retFun = New IXLABEXFeaturesTo3DRaster
            Case "FeaturesToRaster"
                retFun = New IXLABEXFeaturesToRaster
            Case "PolylineZChars"
                retFun = New IXLABEXPolylineZChars
            Case "CleanContourGaps"
                retFun = New IXLABEXCleanContourGaps
            Case "SplitPolylineBySlope"
                retFun = New IXLABEXSplitPolylineBySlope
            Case "CleanPolylineZSpikes"
                retFun = New IXLABEXCleanPolylineZSpikes
            Case "OffsetZs"
                retFun = New IXLABEXOffsetZs
            Case "MultiplyZs"
                retFun = New IXLABEXMultiplyZs
            Case "AspectFromEsriTIN"
                retFun = New IXLABEXAspectFromEsriTIN
            Case "AspectFromPolygonZTIN"
                retFun = New IXLABEXAspectFromPolygonZTIN
            Case "SlopeFromEsriTIN"
                retFun = New IXLABEXSlopeFromEsriTIN
            Case "SlopeFromPolygonZTIN"
                retFun = New IXLABEXSlopeFromPolygonZTIN
            Case "VolumeOfEsriTIN"
                retFun = New IXLABEXVolumeOfEsriTIN
            Case "VolumeOfPolygonZTIN"
                retFun = New IXLABEXVolumeOfPolygonZTIN()
            Case "VolumeOfPolygonsEsriTIN"
                retFun = New IXLABEXVolumeOfPolygonsEsriTIN()
            Case "VolumeOfPolygonsPolygonZTIN"
                retFun = New IXLABEXVolumeOfPolygonsPolygonZTIN()
            Case "CutFillEsriTIN"
                retFun = New IXLABEXCutFillEsriTIN()
            Case "CutFillPolygonZTIN"
                retFun = New IXLABEXCutFillPolygonZTIN()
            Case "VisibilityEsriTIN"
                retFun = New IXLABEXVisibilityEsriTIN()
            Case "VisibilityPolygonZTIN"
                retFun = New IXLABEXVisibilityPolygonZTIN
            Case "RasterSlope"
                retFun = New IXLABEXRasterSlope()
            Case "RasterAspect"
                retFun = New IXLABEXRasterAspect()
            Case "RasterHillshade"
                retFun = New IXLABEXRasterHillshade()
            Case "ContoursFromRaster"
                retFun = New IXLABEXContoursFromRaster
            Case "RasterVolume"
                retFun = New IXLABEXRasterVolume()
            ' VolumeBetweenRasters sits here between RasterVolume and RasterCutFill, while
            ' GetFunctionName and GetFunctionNames place it last. Arm order has no effect on
            ' lookup, but in GetFunctionNames the order sets where a tool appears in the returned
            ' enumeration.
            Case "VolumeBetweenRasters"
                retFun = New IXLABEXVolumeBetweenRasters
            Case "RasterCutFill"
                retFun = New IXLABEXRasterCutFill
            Case "Viewshed"
                retFun = New IXLABEXViewshed()
            ' EUCDistance and EUCDirection map to classes with an ETS_ prefix. They are created
            ' here and listed below in the same way as the IXLABEX classes.
            Case "EUCDistance"
                retFun = New ETS_GPEUCDistance
            Case "EUCDirection"
                retFun = New ETS_GPEUCDirection
            Case "Voronoi"
                retFun = New IXLABEXVoronoi
            Case "CostDistanceSource"
                retFun = New IXLABEXCostDistanceSource()
            Case "CostAllocationSource"
                retFun = New IXLABEXCostAllocationSource
            Case "WeightedVoronoi"
                retFun = New IXLABEXWeightedVoronoi
            Case "CostAllocationRaster"
                retFun = New IXLABEXCostAllocationRaster
            Case "CostDistanceRaster"
                retFun = New IXLABEXCostDistanceRaster
            Case "ZonalStatistics"
                retFun = New IXLABEXZonalStatistics
            Case "Density"
                retFun = New IXLABEXDensity()
            Case "RasterCalculator"
                retFun = New IXLABEXRasterCalculator()
            Case "ReplaceNoData"
                retFun = New IXLABEXReplaceNoData
            ' ReleaseLicense is dispatched like any other tool. Whatever it does lives in
            ' ET_GPReleaseLicense, and the factory treats it no differently.
            Case "ReleaseLicense"
                retFun = New ET_GPReleaseLicense
            Case "GeneralCurvature"
                retFun = New IXLABEXGeneralCurvature
            Case "PlanCurvature"
                retFun = New IXLABEXPlanCurvature()
            Case "ProfileCurvature"
                retFun = New IXLABEXProfileCurvature
            Case "FocalStatistics"
                retFun = New IXLABEXFocalStatistics
            Case "PointStatistics"
                retFun = New IXLABEXPointStatistics()
            Case "InvertRaster"
                retFun = New IXLABEXInvertRaster()
            Case "BuildESRITIN"
                retFun = New IXLABEXBuildESRITIN
            Case "PolygonZToEsriTIN"
                retFun = New IXLABEXPolygonZToEsriTIN
            Case "ModifyESRITIN"
                retFun = New IXLABEXModifyESRITIN
            Case "ModifyPolygonZTIN"
                retFun = New IXLABEXModifyPolygonZTIN
            Case "ResampleRaster"
                retFun = New IXLABEXResampleRaster
            Case "NoFlowAreas"
                retFun = New IXLABEXNoFlowAreas
            Case "FillDepressions"
                retFun = New IXLABEXFillDepressions
            Case "FlowDirectionD8"
                retFun = New IXLABEXFlowDirectionD8
            Case "FlowDirectionDinf"
                retFun = New IXLABEXFlowDirectionDinf
            Case "FlowAccumulationD8"
                retFun = New IXLABEXFlowAccumulationD8
            Case "FlowAccumulationDinf"
                retFun = New IXLABEXFlowAccumulationDinf
            Case "ExtractOutlets"
                retFun = New IXLABEXExtractOutlets
            Case "CreateStreamRaster"
                retFun = New IXLABEXCreateStreamRaster
            Case "StrahlerStreamOrder"
                retFun = New IXLABEXStrahlerStreamOrder
            Case "StreamLink"
                retFun = New IXLABEXStreamLink
            Case "StreamRasterToFeatures"
                retFun = New IXLABEXStreamRasterToFeatures
            Case "SnapPourPoints"
                retFun = New IXLABEXSnapPourPoints
            Case "Watershed"
                retFun = New IXLABEXWatershed
            Case "StreamsAndWatershed"
                retFun = New IXLABEXStreamsAndWatershed

            ' Any key without an arm lands here, and so does Nothing, which Visual Basic string
            ' comparison treats as an empty string. No exception is raised, so the caller gets
            ' Nothing and must check for it.
            Case Else
                retFun = Nothing
        End Select

        ' Single exit point: either the instance built by the matching arm or Nothing.
        Return retFun
    End Function

    ''' <summary>
    ''' Returns Nothing on every call, so this factory supplies no environment settings of its own.
    ''' </summary>
    Private Function IGPFunctionFactory_GetFunctionEnvironments() As ESRI.ArcGIS.Geoprocessing.IEnumGPEnvironment Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunctionEnvironments
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the name object of one tool without creating the tool itself, using the same keys as
    ''' GetFunction. Each branch asks the tool class for its name object through its IXLABEXTool
    ''' member, so what that name object holds is defined by each tool class and not here.
    ''' </summary>
    Private Function IGPFunctionFactory_GetFunctionName(ByVal Name As String) As ESRI.ArcGIS.Geodatabase.IGPName Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunctionName
        ' Matching follows the same rules as GetFunction: exact, case-sensitive under the default
        ' binary comparison, first arm wins, and Nothing for anything unknown. Each arm calls the
        ' shared IXLABEXTool member of the tool class and reads FullName from its result. For
        ' example, GetFunctionName("IDW") returns SurfaceRasterTool.IXLABEXTool().FullName, and
        ' the factory itself never uses New here.
        Select Case Name
            Case "BuildESRITINFromPolyZ"
                Return IXLABEXBuildPolygonZTIN.IXLABEXTool().FullName
            Case "PolyzToESRITIN"
                Return IXLABEXEsriTINToPolygonZ.IXLABEXTool().FullName
            Case "AnalyzeTIN"
                Return IXLABEXAnalyzeTIN.IXLABEXTool().FullName
            Case "ContourFromPolyzTIN"
                Return IXLABEXContoursFromPolygonZTIN.IXLABEXTool().FullName
            Case "ContourFromEsriTIN"
                Return IXLABEXContoursFromEsriTIN.IXLABEXTool().FullName
            Case "CleanBoundaries"
                Return IXLABEXCleanBoundaries.IXLABEXTool().FullName
            Case "SmoothRaster"
                Return IXLABEXSmoothRaster.IXLABEXTool().FullName
            Case "ChangeRasterType"
                Return IXLABEXChangeRasterType.IXLABEXTool().FullName
            Case "ClipRasterWithPolygons"
                Return IXLABEXClipRasterWithPolygons.IXLABEXTool().FullName
            Case "EraseRasterWithPolygons"
                Return IXLABEXEraseRasterWithPolygons.IXLABEXTool().FullName
            Case "ConstantRaster"
                Return IXLABEXConstantRaster.IXLABEXTool().FullName
            Case "RandomRaster"
                Return IXLABEXRandomRaster.IXLABEXTool().FullName
            Case "ClipRasterWithEnvelope"
                Return IXLABEXClipRasterWithEnvelope.IXLABEXTool().FullName
            Case "ContourToRaster"
                Return IXLABEXContourToRaster.IXLABEXTool().FullName
            ' As in GetFunction, "IDW" resolves to SurfaceRasterTool. If the key or the class
            ' changes in one method, it must change in the other, or the name lookup and the tool
            ' lookup will disagree for that key.
            Case "IDW"
                Return SurfaceRasterTool.IXLABEXTool().FullName
            Case "EdgesEsriTIN"
                Return IXLABEXEdgesEsriTIN.IXLABEXTool().FullName
            Case "PeaksAndSinksEsriTIN"
                Return IXLABEXPeaksAndSinksEsriTIN.IXLABEXTool().FullName
            Case "NodesEsriTIN"
                Return IXLABEXNodesEsriTIN.IXLABEXTool().FullName
            Case "EdgesPolygonZTIN"
                Return IXLABEXEdgesPolygonZTIN.IXLABEXTool().FullName
            Case "PeaksAndSinksPolygonZTIN"
                Return IXLABEXPeaksAndSinksPolygonZTIN.IXLABEXTool().FullName
            Case "NodesPolygonZTIN"
                Return IXLABEXNodesPolygonZTIN.IXLABEXTool().FullName
            Case "ESRITINToRaster"
                Return IXLABEXEsriTINToRaster.IXLABEXTool().FullName
            Case "MultipatchToPolygon"
                Return IXLABEXMultipatchToPolygon.IXLABEXTool().FullName
            Case "Polygon3dCharsEsriTIN"
                Return IXLABEXPolygon3dCharsEsriTIN.IXLABEXTool().FullName
            Case "Polygon3dCharsPolygonZTIN"
                Return IXLABEXPolygon3dCharsPolygonZTIN.IXLABEXTool().FullName
            Case "PolygonToMultipatchEsriTIN"
                Return IXLABEXPolygonToMultipatchEsriTIN.IXLABEXTool().FullName
            Case "PolygonToMultipatchPolygonZTIN"
                Return IXLABEXPolygonToMultipatchPolygonZTIN.IXLABEXTool().FullName
            Case "FeaturesTo3DEsriTIN"
                Return IXLABEXFeaturesTo3DEsriTIN.IXLABEXTool().FullName
            Case "FeaturesTo3DPolygonZTIN"
                Return IXLABEXFeaturesTo3DPolygonZTIN.IXLABEXTool().FullName
            Case "FeaturesTo3DRaster"
                Return IXLABEXFeaturesTo3DRaster.IXLABEXTool().FullName
            Case "FeaturesToRaster"
                Return IXLABEXFeaturesToRaster.IXLABEXTool().FullName
            Case "PolylineZChars"
                Return IXLABEXPolylineZChars.IXLABEXTool().FullName
            Case "CleanContourGaps"
                Return IXLABEXCleanContourGaps.IXLABEXTool().FullName
            Case "SplitPolylineBySlope"
                Return IXLABEXSplitPolylineBySlope.IXLABEXTool().FullName
            Case "CleanPolylineZSpikes"
                Return IXLABEXCleanPolylineZSpikes.IXLABEXTool().FullName
            Case "OffsetZs"
                Return IXLABEXOffsetZs.IXLABEXTool().FullName
            Case "MultiplyZs"
                Return IXLABEXMultiplyZs.IXLABEXTool().FullName
            Case "AspectFromEsriTIN"
                Return IXLABEXAspectFromEsriTIN.IXLABEXTool().FullName
            Case "AspectFromPolygonZTIN"
                Return IXLABEXAspectFromPolygonZTIN.IXLABEXTool().FullName
            Case "SlopeFromEsriTIN"
                Return IXLABEXSlopeFromEsriTIN.IXLABEXTool().FullName
            Case "SlopeFromPolygonZTIN"
                Return IXLABEXSlopeFromPolygonZTIN.IXLABEXTool().FullName
            Case "VolumeOfEsriTIN"
                Return IXLABEXVolumeOfEsriTIN.IXLABEXTool().FullName
            Case "VolumeOfPolygonZTIN"
                Return IXLABEXVolumeOfPolygonZTIN.IXLABEXTool().FullName
            Case "VolumeOfPolygonsEsriTIN"
                Return IXLABEXVolumeOfPolygonsEsriTIN.IXLABEXTool().FullName
            Case "VolumeOfPolygonsPolygonZTIN"
                Return IXLABEXVolumeOfPolygonsPolygonZTIN.IXLABEXTool().FullName
            Case "CutFillEsriTIN"
                Return IXLABEXCutFillEsriTIN.IXLABEXTool().FullName
            Case "CutFillPolygonZTIN"
                Return IXLABEXCutFillPolygonZTIN.IXLABEXTool().FullName
            Case "VisibilityEsriTIN"
                Return IXLABEXVisibilityEsriTIN.IXLABEXTool().FullName
            Case "VisibilityPolygonZTIN"
                Return IXLABEXVisibilityPolygonZTIN.IXLABEXTool().FullName
            Case "RasterSlope"
                Return IXLABEXRasterSlope.IXLABEXTool().FullName
            Case "RasterAspect"
                Return IXLABEXRasterAspect.IXLABEXTool().FullName
            Case "RasterHillshade"
                Return IXLABEXRasterHillshade.IXLABEXTool().FullName
            Case "ContoursFromRaster"
                Return IXLABEXContoursFromRaster.IXLABEXTool().FullName
            Case "RasterVolume"
                Return IXLABEXRasterVolume.IXLABEXTool().FullName
            Case "RasterCutFill"
                Return IXLABEXRasterCutFill.IXLABEXTool().FullName
            Case "Viewshed"
                Return IXLABEXViewshed.IXLABEXTool().FullName
            Case "EUCDistance"
                ' The ETS_ classes expose the same shared IXLABEXTool member as the IXLABEX
                ' classes, which lets every arm here read FullName the same way.
                Return ETS_GPEUCDistance.IXLABEXTool().FullName
            Case "EUCDirection"
                Return ETS_GPEUCDirection.IXLABEXTool().FullName
            Case "Voronoi"
                Return IXLABEXVoronoi.IXLABEXTool().FullName
            Case "CostDistanceSource"
                Return IXLABEXCostDistanceSource.IXLABEXTool().FullName
            Case "CostAllocationSource"
                Return IXLABEXCostAllocationSource.IXLABEXTool().FullName
            Case "WeightedVoronoi"
                Return IXLABEXWeightedVoronoi.IXLABEXTool().FullName
            Case "CostAllocationRaster"
                Return IXLABEXCostAllocationRaster.IXLABEXTool().FullName
            Case "CostDistanceRaster"
                Return IXLABEXCostDistanceRaster.IXLABEXTool().FullName
            Case "ZonalStatistics"
                Return IXLABEXZonalStatistics.IXLABEXTool().FullName
            Case "Density"
                Return IXLABEXDensity.IXLABEXTool().FullName
            Case "RasterCalculator"
                Return IXLABEXRasterCalculator.IXLABEXTool().FullName
            Case "ReplaceNoData"
                Return IXLABEXReplaceNoData.IXLABEXTool().FullName
            Case "ReleaseLicense"
                Return ET_GPReleaseLicense.IXLABEXTool().FullName
            Case "GeneralCurvature"
                Return IXLABEXGeneralCurvature.IXLABEXTool().FullName
            Case "PlanCurvature"
                Return IXLABEXPlanCurvature.IXLABEXTool().FullName
            Case "ProfileCurvature"
                Return IXLABEXProfileCurvature.IXLABEXTool().FullName
            Case "FocalStatistics"
                Return IXLABEXFocalStatistics.IXLABEXTool().FullName
            Case "PointStatistics"
                Return IXLABEXPointStatistics.IXLABEXTool().FullName
            Case "InvertRaster"
                Return IXLABEXInvertRaster.IXLABEXTool().FullName
            Case "BuildESRITIN"
                Return IXLABEXBuildESRITIN.IXLABEXTool().FullName
            Case "PolygonZToEsriTIN"
                Return IXLABEXPolygonZToEsriTIN.IXLABEXTool().FullName
            Case "ModifyESRITIN"
                Return IXLABEXModifyESRITIN.IXLABEXTool().FullName
            Case "ModifyPolygonZTIN"
                Return IXLABEXModifyPolygonZTIN.IXLABEXTool().FullName
            Case "ResampleRaster"
                Return IXLABEXResampleRaster.IXLABEXTool().FullName
            Case "NoFlowAreas"
                Return IXLABEXNoFlowAreas.IXLABEXTool().FullName
            Case "FillDepressions"
                Return IXLABEXFillDepressions.IXLABEXTool().FullName
            Case "FlowDirectionD8"
                Return IXLABEXFlowDirectionD8.IXLABEXTool().FullName
            Case "FlowDirectionDinf"
                Return IXLABEXFlowDirectionDinf.IXLABEXTool().FullName
            Case "FlowAccumulationD8"
                Return IXLABEXFlowAccumulationD8.IXLABEXTool().FullName
            Case "FlowAccumulationDinf"
                Return IXLABEXFlowAccumulationDinf.IXLABEXTool().FullName
            Case "ExtractOutlets"
                Return IXLABEXExtractOutlets.IXLABEXTool().FullName
            Case "CreateStreamRaster"
                Return IXLABEXCreateStreamRaster.IXLABEXTool().FullName
            Case "StrahlerStreamOrder"
                Return IXLABEXStrahlerStreamOrder.IXLABEXTool().FullName
            Case "StreamLink"
                Return IXLABEXStreamLink.IXLABEXTool().FullName
            Case "StreamRasterToFeatures"
                Return IXLABEXStreamRasterToFeatures.IXLABEXTool().FullName
            Case "SnapPourPoints"
                Return IXLABEXSnapPourPoints.IXLABEXTool().FullName
            Case "Watershed"
                Return IXLABEXWatershed.IXLABEXTool().FullName
            Case "StreamsAndWatershed"
                Return IXLABEXStreamsAndWatershed.IXLABEXTool().FullName
            ' VolumeBetweenRasters is the last arm here, but in GetFunction it sits beside
            ' RasterVolume. Arm order does not affect which name object is returned.
            Case "VolumeBetweenRasters"
                Return IXLABEXVolumeBetweenRasters.IXLABEXTool().FullName
            ' Unknown keys return Nothing instead of raising an error, matching GetFunction. A
            ' caller therefore cannot tell an unknown key apart from a tool whose FullName is
            ' Nothing.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Builds the full list on each call. A new EnumGPNameClass is filled in a fixed order and
    ''' handed back, so each caller gets its own enumeration, and the order of the Add calls is the
    ''' order the names come out. That order is the same as the arms of GetFunctionName. A tool that
    ''' has arms in both lookup methods but no Add here can still be reached by key, yet it is
    ''' absent from this list.
    ''' </summary>
    Private Function IGPFunctionFactory_GetFunctionNames() As ESRI.ArcGIS.Geodatabase.IEnumGPName Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunctionNames
        ' The object is held through IArray only to use its Add method. The cast at the end relies
        ' on the same object also implementing IEnumGPName.
        Dim functionNames As IArray = New EnumGPNameClass
        ' Each entry calls the shared IXLABEXTool member of a tool class and adds its FullName.
        ' There is no error handling here, so if any of these calls throws, the exception leaves
        ' the method and no list is returned at all.
        functionNames.Add(IXLABEXBuildPolygonZTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXEsriTINToPolygonZ.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXAnalyzeTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXContoursFromPolygonZTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXContoursFromEsriTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXCleanBoundaries.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXSmoothRaster.IXLABEXTool().FullName)
        ' From here on IXLABEXTool is called without parentheses. Visual Basic treats both forms as
        ' the same call, so the mix does not change which name object is added.
        functionNames.Add(IXLABEXChangeRasterType.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXClipRasterWithPolygons.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXEraseRasterWithPolygons.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXConstantRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRandomRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXClipRasterWithEnvelope.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXContourToRaster.IXLABEXTool.FullName)
        ' SurfaceRasterTool is the class behind the "IDW" key in both lookup methods, so its name
        ' object appears here in the same slot it holds in GetFunctionName.
        functionNames.Add(SurfaceRasterTool.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXEdgesEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPeaksAndSinksEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXNodesEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXEdgesPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPeaksAndSinksPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXNodesPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXEsriTINToRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXMultipatchToPolygon.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPolygon3dCharsEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPolygon3dCharsPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPolygonToMultipatchEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPolygonToMultipatchPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXFeaturesTo3DEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXFeaturesTo3DPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXFeaturesTo3DRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXFeaturesToRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPolylineZChars.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCleanContourGaps.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXSplitPolylineBySlope.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCleanPolylineZSpikes.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXOffsetZs.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXMultiplyZs.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXAspectFromEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXAspectFromPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXSlopeFromEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXSlopeFromPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVolumeOfEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVolumeOfPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVolumeOfPolygonsEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVolumeOfPolygonsPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCutFillEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCutFillPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVisibilityEsriTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVisibilityPolygonZTIN.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterSlope.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterAspect.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterHillshade.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXContoursFromRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterVolume.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterCutFill.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXViewshed.IXLABEXTool.FullName)
        ' These two entries come from the ETS_ classes behind the EUCDistance and EUCDirection
        ' keys, and they keep the same position as in GetFunctionName.
        functionNames.Add(ETS_GPEUCDistance.IXLABEXTool.FullName)
        functionNames.Add(ETS_GPEUCDirection.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXVoronoi.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCostDistanceSource.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCostAllocationSource.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXWeightedVoronoi.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCostAllocationRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXCostDistanceRaster.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXZonalStatistics.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXDensity.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXRasterCalculator.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXReplaceNoData.IXLABEXTool.FullName)
        ' ET_GPReleaseLicense is listed like the other tools, so its name appears in the
        ' enumeration between ReplaceNoData and GeneralCurvature.
        functionNames.Add(ET_GPReleaseLicense.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXGeneralCurvature.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPlanCurvature.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXProfileCurvature.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXFocalStatistics.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXPointStatistics.IXLABEXTool.FullName)
        functionNames.Add(IXLABEXInvertRaster.IXLABEXTool.FullName)
        ' The remaining entries continue in the order of the later arms of GetFunctionName, from
        ' BuildESRITIN through the hydrology keys to VolumeBetweenRasters.
        functionNames.Add(IXLABEXBuildESRITIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXPolygonZToEsriTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXModifyESRITIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXModifyPolygonZTIN.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXResampleRaster.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXNoFlowAreas.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXFillDepressions.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXFlowDirectionD8.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXFlowDirectionDinf.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXFlowAccumulationD8.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXFlowAccumulationDinf.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXExtractOutlets.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXCreateStreamRaster.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXStrahlerStreamOrder.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXStreamLink.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXStreamRasterToFeatures.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXSnapPourPoints.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXWatershed.IXLABEXTool().FullName)
        functionNames.Add(IXLABEXStreamsAndWatershed.IXLABEXTool().FullName)
        ' Added last, after StreamsAndWatershed, which puts VolumeBetweenRasters at the end of the
        ' enumeration even though GetFunction places it beside RasterVolume.
        functionNames.Add(IXLABEXVolumeBetweenRasters.IXLABEXTool().FullName)

        ' Returns the filled collection through the enumeration interface that the
        ' IGPFunctionFactory contract declares. CType succeeds only because EnumGPNameClass
        ' supports IEnumGPName as well as IArray.
        Return CType(functionNames, IEnumGPName)
    End Function

#End Region

End Class
End Namespace
