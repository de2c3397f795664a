' Exposes watershed, stream, raster calculator, NoData replacement, point, zonal and focal
' statistics, and polygon-against-surface 3D operations as guarded entry points on ETSCore. Each
' one hands the real work to a single helper in ModuleFlags, ModuleFlags2 or TinVolumeCalculator.
' Every method runs the same steps in order: ArcGisHelpers.InitializeTool, null and shape checks
' on its inputs, two license gates, an output-name or package screen, then the helper call. A
' failed output screen jumps to a label so that it shares the result handling with the helper
' call. That shared block logs either the message with the version string or CREATED, then writes
' a closing PROCESS_RASTER or PROCESS_FEATURECLASS entry. Failures come back as a Nothing return
' rather than an exception, because each body sits in a Try/Catch that logs the error and yields
' Nothing.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

#Region "Hydrology Tools"
    ''' <summary>
    ''' Builds a watershed raster named sOutRaster from a D8 flow-direction raster, optionally with
    ''' outlets taken from outletFC. Returns the new dataset, or Nothing on any rejected input,
    ''' failed gate or exception.
    ''' </summary>
    Function Watershed(ByRef flowDirD8Raster As IRasterDataset2, ByVal sOutRaster As String, Optional ByVal outletFC As IFeatureClass = Nothing, Optional ByVal sOutletField As String = "") As IRasterDataset2
        ' Stays Nothing on every early exit. The block after NextRaster judges success only by
        ' whether the helper call set it.
        Dim pOutRaster As IRasterDataset2 = Nothing
        Dim sMsg As String = String.Empty
        Try
            ' Runs before any validation, so it is called even when the inputs are rejected
            ' afterwards.
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.WatershedGRID"

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If flowDirD8Raster Is Nothing Then
                ' Returns before the license gates and before the closing PROCESS_RASTER entry is
                ' written.
                LogFile.ET_WriteLogEntry("INPUT_FLOW_DIRECTION_RASTER_IS_NOTHING", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure an outlet field was passed in with the outlet feature class
            '-------------------------------------------------
            If Not outletFC Is Nothing AndAlso sOutletField = String.Empty Then
                ' The field name is required only when an outlet feature class is given. outletFC
                ' = Nothing with sOutletField = "ID" passes, while a feature class with an empty
                ' field name ends here.
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' Reached when 2*SecondaryIndexes(5) + SecondaryIndexes(2) + SecondaryIndexes(9)
                ' differs from 10. For example, values 3, 2 and 2 give 6 + 2 + 2 = 10 and pass,
                ' while 3, 2 and 3 give 11 and land here. This return skips the shared logging
                ' block below.
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            ' Asked only after the first gate passes. Availability of the extension returned by
            ' GetRequiredExtension decides it.
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to be sure Raster Name is a Valid Raster Name
            '-------------------------------------------------
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            ' Initializing a Boolean to Nothing gives False, so the output name counts as usable
            ' unless ETG_IsValidRasterName sets the flag.
            Dim bExists As Boolean = Nothing
            ' Only the bExists flag decides here. A True value counts as an invalid output name and
            ' skips the tool call.
            Dim sStatusMsg As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, bExists, True)
            If bExists = True Then
                sMsg = "INVALID_RASTER_NAME"
                ' Leaves pOutRaster as Nothing, so a rejected name is logged through the same path
                ' as a helper failure.
                GoTo NextRaster
            End If

            ' All four inputs go to ModuleFlags2.FM_Watershed together with sMsg. If the result is
            ' Nothing, whatever sMsg then holds is the text logged after NextRaster.
            pOutRaster = ModuleFlags2.FM_Watershed(flowDirD8Raster, sOutRaster, outletFC, sOutletField, sMsg)

NextRaster:
            ' Success is judged only by a non-Nothing dataset. The text of sMsg is not consulted,
            ' so any returned dataset is logged as CREATED.
            If pOutRaster Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                ' The closing PROCESS_RASTER entry is written with False and no procedure name on
                ' both branches.
                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)
                Return Nothing
            Else
                ' CREATED is logged under sProcedure, followed by the same closing entry as the
                ' failure branch.
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)

                Return pOutRaster
            End If

        Catch ex As Exception

            ' Exceptions are logged here and the call returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.WatershedGRID", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Derives a stream feature class named sOutStream from demRaster using the chosen method and
    ''' threshold. Optional node and watershed output names are passed along.
    ''' </summary>
    Function StreamsAndWatershed(ByRef demRaster As IRasterDataset2, ByVal sMethod As String, ByVal dThreshhold As Double, ByVal sOutStream As String, Optional ByVal sOutNode As String = "", Optional ByVal sWatershedRaster As String = "") As IFeatureClass
        Dim pOutFeaClass As IFeatureClass = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.StreamsAndWatershed"

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If demRaster Is Nothing Then
                ' The DEM null check comes before the method check, so a Nothing DEM with an
                ' unknown method reports the raster problem.
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            Dim sMeth As String = String.Empty
            ' The method name is matched case-insensitively and normalized to lower case, so
            ' "Area" or "AREA" becomes "area". Any other text, an empty string included, is
            ' rejected before the license gates.
            If LCase(sMethod) = "area" Then
                sMeth = "area"
            ElseIf LCase(sMethod) = "distance" Then
                sMeth = "distance"
            Else
                LogFile.ET_WriteLogEntry("INVALID_METHOD", sProcedure, True)
                Return Nothing
            End If


            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' Same weighted-sum license gate as in Watershed. Like there, the return skips the
                ' logging block at NextFeatureClassEx.
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure the output is not inside a package
            '-------------------------------------------------
            If FieldConverter.IsInAPackage(sOutStream) Then
                ' Only sOutStream is screened for a package. sOutNode and sWatershedRaster reach
                ' the helper unchecked, and no raster-name validity check is made in this method.
                sMsg = "OUTPUT_IN_PACKAGE"
                ' Jumps to the shared block with pOutFeaClass still Nothing, so OUTPUT_IN_PACKAGE
                ' is the logged text.
                GoTo NextFeatureClassEx
            End If

            ' The normalized sMeth reaches the helper, not the caller's spelling. dThreshhold is
            ' passed through without a range check, so zero or negative values go on as given.
            pOutFeaClass = ModuleFlags2.FM_StreamsAndWatershed(demRaster, sOutStream, sMeth, dThreshhold, sOutNode, sWatershedRaster, sMsg)

NextFeatureClassEx:
            ' Same success rule as the raster tools, but the closing entry is
            ' PROCESS_FEATURECLASS.
            If pOutFeaClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)

                Return pOutFeaClass
            End If

        Catch ex As Exception

            ' The procedure name is repeated as a literal because sProcedure is declared inside
            ' the Try block and is not in scope in Catch.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.StreamsAndWatershed", True)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Spatial Analyst Tools"

    ''' <summary>
    ''' Passes sExpression and the four input rasters to ModuleFlags.GP_RasterCalculator and writes
    ''' the result to sOutRaster.
    ''' </summary>
    Function RasterCalculator(ByRef rasterDatasetA As IRasterDataset2, ByRef rasterDatasetB As IRasterDataset2, ByRef rasterDatasetC As IRasterDataset2, _
                                ByRef rasterDatasetD As IRasterDataset2, ByVal sOutRaster As String, ByVal sExpression As String) As IRasterDataset2
        Dim pOutRaster As IRasterDataset2 = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.RasterCalculator"
            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If rasterDatasetA Is Nothing Then
                ' Only rasterDatasetA is required. B, C and D are passed on as given, Nothing
                ' included.
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' Same two license gates as the hydrology tools, checked after the input null
                ' check.
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If


            '-------------------------------------------------
            'Check to be sure Raster Name is a Valid Raster Name
            '-------------------------------------------------
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = Nothing
            Dim sStatusMsg As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, bExists, True)
            If bExists = True Then
                ' An output name flagged by ETG_IsValidRasterName blocks the calculation before
                ' the helper runs.
                sMsg = "INVALID_RASTER_NAME"
                GoTo NextRaster
            End If

            ' Unlike the other helpers, this call takes no sMsg. When it returns Nothing, the log
            ' entry carries only the version string and the initial sMsg. The output name comes
            ' first here, and three False flags follow the expression.
            pOutRaster = ModuleFlags.GP_RasterCalculator(sOutRaster, rasterDatasetA, rasterDatasetB, rasterDatasetC, rasterDatasetD, sExpression, False, False, False)

NextRaster:
            If pOutRaster Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)

                Return pOutRaster
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.RasterCalculator", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Produces sOutRaster from inRasterDataset, handing the optional replacement raster and
    ''' replacement value to ModuleFlags.FM_ReplaceNoData.
    ''' </summary>
    Function ReplaceNoData(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String, Optional ByRef replaceRasterDataset As IRasterDataset2 = Nothing, Optional ByVal dValue As Double = 0) As IRasterDataset2
        Dim pOutRaster As IRasterDataset2 = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.ReplaceNoData"

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If inRasterDataset Is Nothing Then
                ' Only the input raster is checked. The replacement raster may be Nothing.
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to be sure Raster Name is a Valid Raster Name
            '-------------------------------------------------
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = Nothing
            Dim sStatusMsg As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, bExists, True)
            If bExists = True Then
                sMsg = "INVALID_RASTER_NAME"
                GoTo NextRaster
            End If

            ' replaceRasterDataset may be Nothing and dValue is 0 when omitted. Both are passed as
            ' received, so the helper sees 0 whether the caller passed 0 or nothing.
            pOutRaster = ModuleFlags.FM_ReplaceNoData(inRasterDataset, sOutRaster, replaceRasterDataset, dValue, sMsg)

NextRaster:
            If pOutRaster Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)

                Return pOutRaster
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.ReplaceNoData", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks a point feature class and a raster, then passes sKernelType, iSize and sPrefix
    ''' unchanged to ModuleFlags.FM_PointStatistics to write sOutFeature.
    ''' </summary>
    Function PointStatistics(ByRef pointFeatureClass As IFeatureClass, ByRef inRasterDataset As IRasterDataset2, ByVal sOutFeature As String, _
                                ByVal sKernelType As String, ByVal iSize As Integer, ByVal sPrefix As String) As IFeatureClass
        ' Assigning the function name sets the value returned if control reaches End Function
        ' without a Return, which is what the Catch block relies on.
        PointStatistics = Nothing
        Dim pOutFeaClass As IFeatureClass = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.PointStatistics"

            '-------------------------------------------------
            'Check to make sure input is valid
            '-------------------------------------------------
            If pointFeatureClass Is Nothing Then
                ' Both inputs are required, and the point feature class is tested first.
                LogFile.ET_WriteLogEntry("INVALID_POINT_LAYER", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input is a point feature class
            '-------------------------------------------------
            If ArcGisHelpers.ET_GetShapeType(pointFeatureClass) <> "Point" Then
                ' The shape type must equal "Point" exactly. This check runs after both null
                ' checks, so a missing raster is reported before a wrong shape.
                LogFile.ET_WriteLogEntry("RASTER_NOT_DEM", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If


            '-------------------------------------------------
            'Check to make sure the output is not inside a package
            '-------------------------------------------------
            If FieldConverter.IsInAPackage(sOutFeature) Then
                ' Output inside a package is reported as OUTPUT_IN_PACKAGE through the shared
                ' block.
                sMsg = "OUTPUT_IN_PACKAGE"
                GoTo NextFeatureClassEx
            End If

            ' iSize is not range-checked here, so zero or negative sizes reach the helper as
            ' given.
            pOutFeaClass = ModuleFlags.FM_PointStatistics(pointFeatureClass, inRasterDataset, sOutFeature, sKernelType, iSize, sPrefix, sMsg)

NextFeatureClassEx:
            If pOutFeaClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)

                Return pOutFeaClass
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.PointStatistics", True)
            ' No Return follows, so the function ends at End Function with the Nothing assigned
            ' here.
            PointStatistics = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Zonal statistics of inRasterDataset over the polygons of polygonFeatureClass, written to
    ''' sOutFeature with sPrefix. Only feature classes whose shape type is exactly "Polygon" pass.
    ''' </summary>
    Function ZonalStatistics(ByRef polygonFeatureClass As IFeatureClass, ByRef inRasterDataset As IRasterDataset2, ByVal sOutFeature As String, _
                                ByVal sPrefix As String) As IFeatureClass
        Dim pOutFeaClass As IFeatureClass = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.ZonalStatistics"

            '-------------------------------------------------
            'Check to make sure input feature class actually exists
            '-------------------------------------------------
            If polygonFeatureClass Is Nothing Then
                ' Both inputs must be non-Nothing before the shape type is read.
                LogFile.ET_WriteLogEntry("INVALID_POINT_LAYER", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input is a polygon feature class
            '-------------------------------------------------
            If ArcGisHelpers.ET_GetShapeType(polygonFeatureClass) <> "Polygon" Then
                ' Checked after both null checks, so a missing raster is reported before a
                ' non-polygon input.
                LogFile.ET_WriteLogEntry("FEATURE_NOT_POLYGON", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure the output is not inside a package
            '-------------------------------------------------
            If FieldConverter.IsInAPackage(sOutFeature) Then
                sMsg = "OUTPUT_IN_PACKAGE"
                GoTo NextFeatureClassEx
            End If

            ' sPrefix goes through unchanged. The sMsg handed to FM_ZonalStatistics is logged only
            ' if it returns Nothing.
            pOutFeaClass = ModuleFlags.FM_ZonalStatistics(polygonFeatureClass, inRasterDataset, sOutFeature, sPrefix, sMsg)

NextFeatureClassEx:
            If pOutFeaClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)

                Return pOutFeaClass
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.ZonalStatistics", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes sOutRaster from inRasterDataset via ModuleFlags.FM_FocalStatistics. sStatsType,
    ''' sNeighborhoodType and iSize are not validated here.
    ''' </summary>
    Function FocalStatistics(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String, ByVal sStatsType As String, ByVal sNeighborhoodType As String, ByVal iSize As Integer) As IRasterDataset2
        ' Fallback return for the Catch path, which assigns it again and falls through to End
        ' Function.
        FocalStatistics = Nothing
        Dim pOutRaster As IRasterDataset2 = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "ETSCore.FocalStatistics"

            '-------------------------------------------------
            'Check to make sure input raster actually exists
            '-------------------------------------------------
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry("INVALID_RASTER_DATASET", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to be sure Raster Name is a Valid Raster Name
            '-------------------------------------------------
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = Nothing
            Dim sStatusMsg As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, bExists, True)
            ' As in the other raster tools, only the existence flag from ETG_IsValidRasterName
            ' stops the run.
            If bExists = True Then
                sMsg = "INVALID_RASTER_NAME"
                GoTo NextRaster
            End If

            ' Receives sMsg, whose content is logged with the version string when the result is
            ' Nothing.
            pOutRaster = ModuleFlags.FM_FocalStatistics(inRasterDataset, sOutRaster, sStatsType, sNeighborhoodType, iSize, sMsg)

NextRaster:
            If pOutRaster Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_RASTER", "", False)

                Return pOutRaster
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "ETSCore.FocalStatistics", True)
            FocalStatistics = Nothing
        End Try
    End Function
#End Region

#Region "3D Analyst Tools"
    ''' <summary>
    ''' Computes 3D characteristics of the polygons in inFeatureClass against an ITin surface
    ''' through TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN, writing sOutFeature.
    ''' </summary>
    Function Polygon3DCharsEsriTIN(ByRef inFeatureClass As IFeatureClass, ByVal inTin As ITin, ByVal sOutFeature As String) As IFeatureClass
        Dim pOutFC As IFeatureClass = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            ' This procedure name carries the namespace prefix, and the Catch block repeats the
            ' same prefixed literal.
            Dim sProcedure As String = "FenlaNia.ETSCore.Polygon3DCharsEsriTIN"

            '-------------------------------------------------
            'Check to make sure input feature class actually exists
            '-------------------------------------------------
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("INVALID_INFEATURE_CLASS", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure data type is supported by this function
            '-------------------------------------------------
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polygon" Then
                ' Shape type is checked before the TIN null check, so a non-polygon input with no
                ' TIN reports INVALID_SHAPE_TYPE.
                LogFile.ET_WriteLogEntry("INVALID_SHAPE_TYPE", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input Tin actually exists
            '-------------------------------------------------
            If inTin Is Nothing Then
                ' The TIN is the third input check and is tested only for Nothing.
                LogFile.ET_WriteLogEntry("INVALID_INPUT_ESRITIN", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure the output is not inside a package
            '-------------------------------------------------
            If FieldConverter.IsInAPackage(sOutFeature) Then
                ' An output inside a package is reported here as INVALID_FEATURE_NAME. The jump
                ' lands on NextTin with pOutFC still Nothing.
                sMsg = "INVALID_FEATURE_NAME"
                GoTo NextTin
            End If

            ' The only place pOutFC can become non-Nothing. Success after NextTin depends on this
            ' result alone.
            pOutFC = TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN(inFeatureClass, inTin, sOutFeature, sMsg)

NextTin:
            If pOutFC Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)

                Return pOutFC
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "FenlaNia.ETSCore.Polygon3DCharsEsriTIN", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same sequence as Polygon3DCharsEsriTIN, but the surface is a feature class rather than an
    ''' ITin. The work goes to TinVolumeCalculator.ETS_Polygon3DCharsETTin.
    ''' </summary>
    Function Polygon3DCharsPolygonZTIN(ByRef inFeatureClass As IFeatureClass, ByVal polygonZTin As IFeatureClass, ByVal sOutFeature As String) As IFeatureClass
        Dim pOutFC As IFeatureClass = Nothing
        Dim sMsg As String = String.Empty
        Try
            ArcGisHelpers.InitializeTool()
            Dim sProcedure As String = "FenlaNia.ETSCore.Polygon3DCharsPolygonZTIN"

            '-------------------------------------------------
            'Check to make sure input feature class actually exists
            '-------------------------------------------------
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("INVALID_INFEATURE_CLASS", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure data type is supported by this function
            '-------------------------------------------------
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polygon" Then
                LogFile.ET_WriteLogEntry("INVALID_SHAPE_TYPE", sProcedure, True)
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure input Tin actually exists
            '-------------------------------------------------
            If polygonZTin Is Nothing Then
                ' The surface feature class is tested only for Nothing. Its shape type is not
                ' checked here.
                LogFile.ET_WriteLogEntry("INVALID_INPUT_ESRITIN", sProcedure, True)
                Return Nothing
            End If

            '----------------------------------------------------------
            'License checking
            '----------------------------------------------------------
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = "LICENSE_NOT_AVAILABLE:  ESRI_ADVANCED_LICENSE"
                Return Nothing
            End If
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then
                ArcGisHelpers.ShowLicenseMessage("")
                sMsg = ""
                Return Nothing
            End If

            '-------------------------------------------------
            'Check to make sure the output is not inside a package
            '-------------------------------------------------
            If FieldConverter.IsInAPackage(sOutFeature) Then
                ' Same package rule and message as the ITin variant, jumping to NextFC with pOutFC
                ' still Nothing.
                sMsg = "INVALID_FEATURE_NAME"
                GoTo NextFC
            End If

            ' inFeatureClass, polygonZTin and sOutFeature go to the helper with sMsg, which is
            ' logged only when the result is Nothing.
            pOutFC = TinVolumeCalculator.ETS_Polygon3DCharsETTin(inFeatureClass, polygonZTin, sOutFeature, sMsg)

NextFC:
            If pOutFC Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & _
                                       sMsg, sProcedure, True)

                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry("CREATED", sProcedure, True)
                LogFile.ET_WriteLogEntry("PROCESS_FEATURECLASS", "", False)

                Return pOutFC
            End If

        Catch ex As Exception

            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "  " & ex.Message, "FenlaNia.ETSCore.Polygon3DCharsPolygonZTIN", True)
            Return Nothing
        End Try
    End Function
#End Region

End Class
End Namespace
