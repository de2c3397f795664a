' Wraps seven raster tools behind one guarded pattern: cost allocation and cost distance from
' point or polyline sources, clipping by envelope or polygons, erasing by polygons, and focal
' smoothing. Each public function prepares the workspace, validates its inputs and logs the reason
' for any rejection, then passes two licence gates. It checks that the output raster does not
' already exist, then hands the work to the matching ModuleFlags.ET_ routine, which reports
' failure text through a ByRef sResult string. Outcomes are written to LogFile and the result is
' Nothing on any failure, so no exception reaches the caller.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

    ''' <summary>
    ''' Builds a cost-allocation surface from point sources, passing sIDField, sWeightField,
    ''' dCellSize and dCutOff through unchanged. It returns the new raster, or Nothing on a failed
    ''' check, a rejected output name, a failed tool run or an exception. No error is raised, so
    ''' callers must test for Nothing.
    ''' </summary>
    Public Function CostAllocationSource(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, _
                                        ByVal sIDField As String, ByVal sWeightField As String, ByVal dCellSize As Double, _
                                        Optional ByVal dCutOff As Double = 0) As IRasterDataset2

        ' sResult collects the reason for a failure. It is filled by the name check or by the
        ' ModuleFlags routine and later appended to the failure log entry.
        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing
        Try
            ' This runs inside the Try, so an exception while the workspace is being prepared is
            ' caught and logged like any tool failure.
            Call ArcGisHelpers.SetupWorkSpace()

            ' This tag marks every log entry from this method. It is shared with
            ' CostDistanceSource, so log lines from the two point-source tools cannot be told
            ' apart by tag.
            Dim aSource As String = "DistanceCostAllocation_Source"
            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' Only point feature classes are accepted as sources. Polyline and polygon classes are
            ' logged and rejected here, before any licence message can appear.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Point" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("CostDistanceAnalyst_InputClass_IsNotPolyLine", aSource, True)
                Return Nothing
            End If

            ' This is a licence gate: the weighted sum of three SecondaryIndexes entries must
            ' equal exactly 10. Any other total shows the licence message and returns Nothing. No
            ' run-error entry is written to LogFile on this path.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet1 As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            ' This is the second licence gate, on the extension code from LookupTables2. It runs
            ' only after the index check has passed, and a failure shows the same licence message.
            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            ' bExists is set True when the output raster already exists. The original sOutRaster, not the
            ' split-out workspace, raster name or format, is what gets passed to the tool.
            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' On success the routine returns the new dataset. On failure it returns Nothing
                ' and leaves its reason in sResult, which the check below relies on.
                pNewRaster = ModuleFlags.ET_CostAllocationSource(inFeatureClass, sOutRaster, sIDField, sWeightField, _
                                                     dCellSize, dCutOff, sResult)
            End If

            ' Both rejection paths arrive here. For example, if sOutRaster names an existing
            ' raster, sResult is "ET_InValidateRasterName" and pNewRaster is still Nothing. The
            ' log then gets the version string, then "ET_RunCommandErrorWriteLog", then that
            ' reason, as one entry.
            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, _
                                                 aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", _
                                                        False)
                Return Nothing
            End If

            ' The success path writes the OK entry and then the same
            ' "ET_RunCommandError"/"None"/False entry as the failure path. Callers of the log
            ' therefore see that second entry whatever the outcome.
            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", _
                                                     aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", _
                                                   False)
            Return pNewRaster
        Catch ex As Exception
            ' aSource is declared inside the Try, so it is out of scope in the Catch and the tag
            ' is repeated as a literal. Both must be changed together to keep a method's entries
            ' under one tag.
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "DistanceCostAllocation_Source", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a cost-distance raster from point sources, using sWeightField, dCellSize and dCutOff.
    ''' It runs the same checks and logging as CostAllocationSource but takes no ID field. It
    ''' returns the raster, or Nothing on any rejection or failure.
    ''' </summary>
    Public Function CostDistanceSource(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, _
                                       ByVal sWeightField As String, ByVal dCellSize As Double, _
                                       Optional ByVal dCutOff As Double = 0) As IRasterDataset2

        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing
        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "DistanceCostAllocation_Source"
            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' As in the allocation variant, only "Point" passes. The test is an exact string
            ' comparison against the value ET_GetShapeType returns.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Point" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("CostDistanceAnalyst_InputClass_IsNotPolyLine", aSource, True)
                Return Nothing
            End If

            ' This is the same three-index licence gate as in every method here. It is checked
            ' after the input tests, so a bad input is reported without showing the licence
            ' message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet1 As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            ' An existing output never reaches ModuleFlags. The method records
            ' "ET_InValidateRasterName" and falls through to the failure logging with pNewRaster
            ' still Nothing.
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' The argument order matches the ModuleFlags routine's signature: feature class,
                ' output name, weight field, cell size, cutoff, then the ByRef result text.
                pNewRaster = ModuleFlags.ET_CostDistanceSource(inFeatureClass, sOutRaster, sWeightField, dCellSize, dCutOff, sResult)
            End If

            ' Nothing here means either the name check or the tool run rejected the request. Which
            ' one is recorded only in the sResult text appended to the log entry.
            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            ' The literal here must match aSource above, for the same scoping reason as in
            ' CostAllocationSource.
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "DistanceCostAllocation_Source", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes cost allocation over an existing cost raster from polyline sources, grouped by
    ''' sIDField with an optional dCutOff. The checks run in this order: the feature class exists,
    ''' it is a "Polyline" class, the cost raster is present, and then the licence gates. It returns
    ''' the new raster or Nothing.
    ''' </summary>
    Public Function CostAllocationRaster(ByRef inFeatureClass As IFeatureClass, ByRef costRasterDataset As IRasterDataset2, _
                                         ByVal sOutRaster As String, ByVal sIDField As String, _
                                         Optional ByVal dCutOff As Double = 0) As IRasterDataset2

        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing
        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "DistanceCostAllocation_Raster"
            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' The raster-based variants accept only "Polyline" classes, unlike the source-based
            ' ones, which accept only "Point". A point class passed here is logged and rejected.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("CostDistanceAnalyst_InputClass_IsNotPolyLine", aSource, True)
                Return Nothing
            End If

            ' The cost surface is tested only after the feature class. If both inputs are Nothing,
            ' only "No_InputClass" is logged.
            If costRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("SurfaceAnalyst_No_InputSurface", aSource, True)
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' The cost raster and feature class are passed as given; dCutOff defaults to 0
                ' when the caller omits it.
                pNewRaster = ModuleFlags.ET_CostAllocationRaster(inFeatureClass, costRasterDataset, sOutRaster, sIDField, dCutOff, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "DistanceCostAllocation_Raster", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes cost distance over an existing cost raster from polyline sources. It uses the same
    ''' input order, licence gates, name check and logging as CostAllocationRaster, but takes no ID
    ''' field. The result is the new raster, or Nothing.
    ''' </summary>
    Public Function CostDistanceRaster(ByRef inFeatureClass As IFeatureClass, ByRef costRasterDataset As IRasterDataset2, _
                                         ByVal sOutRaster As String, _
                                         Optional ByVal dCutOff As Double = 0) As IRasterDataset2

        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing
        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "DistanceCostAllocation_Raster"
            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' An exact match on "Polyline" is required. Point and polygon classes both end here,
            ' with the same log key.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("CostDistanceAnalyst_InputClass_IsNotPolyLine", aSource, True)
                Return Nothing
            End If

            ' This is logged under the "SurfaceAnalyst_No_InputSurface" key, which keeps a missing
            ' cost raster distinct from a missing feature class in the log.
            If costRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("SurfaceAnalyst_No_InputSurface", aSource, True)
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' As elsewhere, dCutOff is passed through unchanged; sResult comes back filled
                ' only when the routine reports a problem.
                pNewRaster = ModuleFlags.ET_CostDistanceRaster(inFeatureClass, costRasterDataset, sOutRaster, dCutOff, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "DistanceCostAllocation_Raster", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clips inRasterDataset to the rectangle pExtent and writes the result to sOutRaster. It
    ''' follows the shared pattern of a null check, licence gates, output-name check, tool run and
    ''' logging. It returns the clipped raster, or Nothing.
    ''' </summary>
    Public Function ClipRasterWithEnvelope(ByRef inRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2, _
                                           ByVal sOutRaster As String, ByVal pExtent As IEnvelope) As IRasterDataset2
        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing

        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "Spatial_Analysis_Clip_Envelope"
            ' Only the raster is tested for Nothing here. pExtent is passed to the tool as given.
            If inRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' The envelope goes straight to ModuleFlags.ET_ClipRasterWithEnvelope. Any failure
                ' there comes back as Nothing with text in sResult.
                pNewRaster = ModuleFlags.ET_ClipRasterWithEnvelope(inRasterDataset, sOutRaster, pExtent, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)

            Return pNewRaster
        Catch ex As Exception
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "Spatial_Analysis_Clip_Envelope", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clips inRasterDataset to the shapes of a polygon feature class and writes the result to
    ''' sOutRaster. The feature class is validated before the raster. The method returns the clipped
    ''' raster, or Nothing, after logging the reason.
    ''' </summary>
    Public Function ClipRasterWithPolygons(ByRef inRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2, _
                                           ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String) As IRasterDataset2
        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing

        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "Spatial_Analysis_Clip_Polygon"
            ' The order of checks decides which message is logged. A missing feature class, a
            ' non-polygon class and a missing raster are tested in that sequence. The first and
            ' third share the "No_InputClass" key, so the log does not say which input was absent.
            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' Only an exact "Polygon" shape type passes; point and polyline classes are rejected
            ' with "ET_RequiredInputPoly".
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polygon" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("ET_RequiredInputPoly", aSource, True)
                Return Nothing
            End If
            If inRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' The ModuleFlags routine takes the feature class first and the raster second, the
                ' reverse of this method's own parameter order. Keep that order if either
                ' signature changes.
                pNewRaster = ModuleFlags.ET_ClipRasterWithPolygons(inFeatureClass, inRasterDataset, sOutRaster, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "Spatial_Analysis_Clip_Polygon", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the parts of inRasterDataset covered by the polygons of inFeatureClass and writes
    ''' the result to sOutRaster. It has the same input checks and check order as
    ''' ClipRasterWithPolygons and returns the new raster, or Nothing.
    ''' </summary>
    Public Function EraseRasterWithPolygons(ByRef inRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2, _
                                           ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String) As IRasterDataset2
        Dim sResult As String = String.Empty
        Dim pNewRaster As IRasterDataset2 = Nothing

        Try
            Call ArcGisHelpers.SetupWorkSpace()

            ' Entries from this method are tagged "Clip_Polygon". This tag differs from the
            ' "Spatial_Analysis_Clip_Polygon" tag used by ClipRasterWithPolygons.
            Dim aSource As String = "Clip_Polygon"

            If inFeatureClass Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polygon" Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("ET_RequiredInputPoly", aSource, True)
                Return Nothing
            End If
            If inRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' As with clipping, the feature class comes before the raster in the ModuleFlags
                ' call.
                pNewRaster = ModuleFlags.ET_EraseRasterWithPolygons(inFeatureClass, inRasterDataset, sOutRaster, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            ' The literal repeats aSource, so both must be changed together.
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "Clip_Polygon", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Smooths inRasterDataset over a square neighbourhood chosen by the text sNeighbourhood and
    ''' writes the result to sOutRaster. The text is turned into a cell count before the licence
    ''' gates. That count, not the text, is what reaches ModuleFlags.ET_SmoothRaster, and the method
    ''' returns the new raster or Nothing.
    ''' </summary>
    Public Function SmoothRaster(ByRef inRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2, ByVal sOutRaster As String, _
                                 ByVal sNeighbourhood As String) As IRasterDataset2
        Dim pNewRaster As IRasterDataset2 = Nothing
        Dim sResult As String = String.Empty
        ' This holds the side length of the square window. The Select Case below sets it on every
        ' path that continues.
        Dim iCellNumber As Integer
        Try
            Call ArcGisHelpers.SetupWorkSpace()

            Dim aSource As String = "Spatial_Analysis_Smooth_Raster"
            If inRasterDataset Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry("No_InputClass", aSource, True)
                Return Nothing
            End If
            ' Only the exact strings "3x3" and "5x5" are accepted. For example, "5x5" sets
            ' iCellNumber to 5, and that 5 is what ET_SmoothRaster receives.
            Select Case sNeighbourhood
                Case "3x3"
                    iCellNumber = 3
                Case "5x5"
                    iCellNumber = 5
                ' Any other value, including Nothing or an empty string, is logged with the
                ' "SmoothRaster_Pls_Choose_Neighbourhood" key and rejected. This happens before
                ' the licence gates, so no licence message appears for a bad choice.
                Case Else
                    Dim bRet As Boolean = LogFile.ET_WriteLogEntry("SmoothRaster_Pls_Choose_Neighbourhood", aSource, True)
                    Return Nothing
            End Select

            ' The licence gates run only after the neighbourhood has been resolved to 3 or 5.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_LicenseLevelError"
                Return Nothing
            End If

            If LookupTables2.IsExtensionAvailable(LookupTables2.GetExtensionCode()) = False Then
                Dim bRet As Boolean = ArcGisHelpers.ShowLicenseMessage("ET_LicenseMessage")
                sResult = "ET_ExtensionNotAvailable"
                Return Nothing
            End If

            Dim sOutputWorkSpace As String = String.Empty
            Dim sOutputRaster As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim aValidOutputRaster As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutputWorkSpace, sOutputRaster, sFormat, bExists, True)
            If bExists Then
                sResult = "ET_InValidateRasterName"
            Else
                ' iCellNumber is 3 or 5 here, because every other value returned earlier.
                pNewRaster = ModuleFlags.ET_SmoothRaster(inRasterDataset, sOutRaster, iCellNumber, sResult)
            End If

            If pNewRaster Is Nothing Then
                Dim bRet As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & sResult, aSource, True)
                Dim bRet2 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
                Return Nothing
            End If

            Dim bRet11 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandOK", aSource, True)
            Dim bRet21 As Boolean = LogFile.ET_WriteLogEntry("ET_RunCommandError", "None", False)
            Return pNewRaster
        Catch ex As Exception
            ' This literal must stay in step with aSource above, so that exception entries share
            ' the method's tag.
            Dim bRetEx As Boolean = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_RunCommandErrorWriteLog" & ex.Message, "Spatial_Analysis_Smooth_Raster", True)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
