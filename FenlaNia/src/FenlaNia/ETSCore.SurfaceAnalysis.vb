' Exposes ETSCore's public surface-analysis entry points: line of sight over a polygon Z TIN, peak
' and pit center points from a TIN or polygon Z TIN, raster aspect, slope and hillshade, contour
' lines from a raster, a raster viewshed, and raster cut and fill. Every method follows the same
' sequence. It calls ArcGisHelpers.BypassArcGISGeoprocessing, reads its own name from
' EmbeddedResources for logging, rejects null or wrongly shaped inputs, passes two license gates,
' and then refuses to go on if the output already exists. Only then does it hand the work to a
' worker in TerrainAnalysis, ConversionFlags or ModuleFlags. The worker's result comes back at a
' Line0 label, which writes either a failure entry or a success entry, each followed by the same
' closing entry.
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

    ''' <summary>
    ''' Observers must match one shape type; targets may match that type or a second one. The inputs
    ''' then go unchanged to TerrainAnalysis.ET_VisibilityETTin. The polygon Z TIN is only
    ''' null-checked, never shape-checked. observerFeatures and targetFeatures are ByRef, but this
    ''' method never assigns to them. The defaults here are refraction 0.0 and radio 1.0, while
    ''' ViewshedRaster defaults to 0.13 and 1.333333, so callers that omit them get different
    ''' settings from the two methods.
    ''' </summary>
    Public Function VisibilityPolygonZTin(ByVal inPolygonZTin As IFeatureClass, ByRef observerFeatures As IFeatureClass, _
          ByRef targetFeatures As IFeatureClass, ByVal sOutFName As String, ByVal observerOffsetField As String, _
          ByVal targetOffsetField As String, ByVal bCurvature As Boolean, Optional ByVal dRefraction As Double = 0.0, _
          Optional ByVal dRadio As Double = 1.0) As IFeatureClass
        '**************************************************************************************************
        '
        '       Calculate LOS from observerFeatures to targetFeatures and put it on inPolygonZTin
        '
        '**************************************************************************************************
        Dim functionReturnValue As IFeatureClass = Nothing
        ' ET_VisibilityETTin is not given this variable. Here it is filled only on the
        ' existing-output path, so a Nothing coming back from the worker is logged with an empty
        ' reason.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize.
            '
            ArcGisHelpers.BypassArcGISGeoprocessing()
            ' This is declared inside the Try block, so the Catch block cannot see it and repeats
            ' resource 149443 itself. Changing the id means changing both places.
            Dim TheFunctionName As String = EmbeddedResources.GetString(149443)
            '
            'Validate input parameters.
            '
            If (inPolygonZTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147745), TheFunctionName, True)
                Return Nothing
            End If
            If (observerFeatures Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149504), TheFunctionName, True)
                Return Nothing
            End If
            ' Shape types are compared as strings, so the observer class passes only when
            ' ET_GetShapeType returns exactly the text of resource 3047.
            If (ArcGisHelpers.ET_GetShapeType(observerFeatures) <> EmbeddedResources.GetString(3047)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149583), TheFunctionName, True)
                Return Nothing
            End If
            If (targetFeatures Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149670), TheFunctionName, True)
                Return Nothing
            End If
            ' Targets are accepted when their shape text equals resource 3047 or resource 3030.
            ' With the non-short-circuit And, both comparisons are always evaluated, so
            ' ET_GetShapeType runs twice for the target class.
            If (ArcGisHelpers.ET_GetShapeType(targetFeatures) <> EmbeddedResources.GetString(3047) And ArcGisHelpers.ET_GetShapeType(targetFeatures) <> EmbeddedResources.GetString(3030)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149745), TheFunctionName, True)
                Return Nothing
            End If
            ' This first license gate requires twice entry 5 of SecondaryIndexes plus entries 2
            ' and 9 to total exactly 10. For example, entries 3, 2 and 2 give 6 + 2 + 2 = 10 and
            ' pass, while 3, 2 and 3 give 11 and fail. On failure the license message is shown and
            ' Nothing is returned before Line0.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If
            ' This second gate runs only after the table sum passes. It asks IsLicenseValid about
            ' the state from GetLicenseState. Both gates show the same message, resource 137, so
            ' the user sees no difference between them.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            ' An existing output is never overwritten. The jump skips the worker and leaves the
            ' result Nothing, so Line0 takes the failure branch and logs the reason from resource
            ' 147667.
            If (FieldConverter.ET_FindOutputFile(sOutFName) = True) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '##################################################################################################
            '
            'Calculate the line of sight
            '
            '##################################################################################################
            '
            functionReturnValue = TerrainAnalysis.ET_VisibilityETTin(inPolygonZTin, observerFeatures, targetFeatures, sOutFName, _
                    observerOffsetField, targetOffsetField, bCurvature, dRefraction, dRadio)
' Both the normal path and the existing-output jump meet here, and only the result variable
' decides which branch runs.
Line0:
            If (functionReturnValue Is Nothing) Then
                ' The failure entry is built from the version string, resource 50695 and
                ' sErrorMsg, in that order, and logged under this method's name with True as the
                ' last argument.
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                ' The same closing entry is written on both branches, under the category from
                ' resource 3394 and with False as the last argument. So every run that reaches
                ' Line0 ends its log with it.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                ' The success entry uses resource 67427 and carries no detail about the output.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return functionReturnValue
            End If
        Catch e As Exception
            ' Callers only see Nothing. The exception is logged like a failed run.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(149443), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns an ITin into a point feature class of peak and pit centers through
    ''' ConversionFlags.PeakAndSinkCentersTin. This method checks only a null TIN, the two license
    ''' gates and an existing output. bZ and bNoFlat both default to False and reach the worker
    ''' unchanged.
    ''' </summary>
    Public Function PeaksAndSinksFromESRITin(ByVal inTin As ITin, _
                                             ByVal sOutFName As String, _
                                             Optional ByVal bZ As Boolean = False, _
                                             Optional ByVal bNoFlat As Boolean = False) As IFeatureClass
        '**********************************************************************************************
        '
        'This function returns a point featureclass for peak and pit centers from inTIN
        '
        '**********************************************************************************************
        Dim pOutFclass As IFeatureClass = Nothing
        ' This is passed ByRef to PeakAndSinkCentersTin, so any reason the worker sets appears in
        ' the failure entry at Line0. It stays empty when the worker sets none.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            Call ArcGisHelpers.BypassArcGISGeoprocessing()
            ' TheFunctionName is out of scope in the Catch block, which therefore repeats resource
            ' 21706.
            Dim TheFunctionName As String = EmbeddedResources.GetString(21706)
            '
            'Validate input parameters
            '
            If (inTin Is Nothing) Then
                ' The same message, resource 149133, is used by PeaksAndSinksFromPolygonZTin, so
                ' only the function name in the entry tells the two callers apart.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149133), TheFunctionName, True)
                Return Nothing
            End If

            ' This is the same table-sum license gate as in the other methods: the weighted sum
            ' must be exactly 10, or the method returns Nothing without reaching Line0.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate is checked only after the table sum passes.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            ' ET_FindOutputFile is the existence test for feature-class outputs. When it returns
            ' True, the worker is skipped and the existing file is left untouched.
            If (FieldConverter.ET_FindOutputFile(sOutFName) = True) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '################################################################################################
            '
            'Generate the peak and pit center points from inTin
            '
            '################################################################################################
            '
            pOutFclass = ConversionFlags.PeakAndSinkCentersTin(inTin, sOutFName, bZ, bNoFlat, sErrorMsg)
' Both the worker path and the existing-output jump arrive here with pOutFclass deciding the
' branch.
Line0:
            ' A Nothing result is logged with sErrorMsg, which holds either the existing-output
            ' message or whatever the worker wrote into it.
            If (pOutFclass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutFclass
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(21706), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as PeaksAndSinksFromESRITin but starts from a polygon Z TIN feature class
    ''' and calls ConversionFlags.PeakAndSinkCentersPolygonZTin. Unlike the observer and target
    ''' classes in VisibilityPolygonZTin, this input's shape type is not checked here. Any such
    ''' check is left to the worker.
    ''' </summary>
    Public Function PeaksAndSinksFromPolygonZTin(ByVal polygonZTin As IFeatureClass, _
                                                 ByVal sOutFName As String, _
                                                 Optional ByVal bZ As Boolean = False, _
                                                 Optional ByVal bNoFlat As Boolean = False) As IFeatureClass
        '************************************************************************************
        '
        'This function transform polygonZTin to point feature class for peak and pit centers
        '
        '************************************************************************************
        Dim pOutFClass As IFeatureClass = Nothing
        ' This is passed ByRef to PeakAndSinkCentersPolygonZTin, so the worker's reason, if it
        ' gives one, lands in the failure entry.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            Call ArcGisHelpers.BypassArcGISGeoprocessing()
            ' The Catch block repeats resource 22739 because this local is not visible there.
            Dim TheFunctionName As String = EmbeddedResources.GetString(22739)
            '
            'Validate input parameters
            '
            If (polygonZTin Is Nothing) Then
                ' A null feature class is logged with message 149133, the text also used for a
                ' null ITin.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149133), TheFunctionName, True)
                Return Nothing
            End If

            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            ' An existing output jumps to Line0 with pOutFClass still Nothing, giving a failure
            ' entry instead of replacing the file.
            If (FieldConverter.ET_FindOutputFile(sOutFName) = True) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '#########################################################################################################
            '
            'Generate the peak and pit center points from polygonZTin
            '
            '#########################################################################################################
            '
            pOutFClass = ConversionFlags.PeakAndSinkCentersPolygonZTin(polygonZTin, sOutFName, bZ, bNoFlat, sErrorMsg)
' Only pOutFClass decides the branch here; sErrorMsg is read only in the failure branch.
Line0:
            If (pOutFClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutFClass
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(22739), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds an aspect raster from inRasterDataset through
    ''' ModuleFlags.RasterAspectFromRasterDataset. Raster outputs are checked with
    ''' TempRasterManager.ETG_IsValidRasterName, not with the FieldConverter.ET_FindOutputFile test
    ''' used for feature-class outputs. inRasterDataset is ByRef, but this method never assigns to
    ''' it.
    ''' </summary>
    Public Function RasterAspect(ByRef inRasterDataset As IRasterDataset2, _
                                 ByVal sOutRaster As String) As IRasterDataset2
        '**************************************************************************************************
        '
        'This function produces aspect map as layer and requires the following inputs:
        '
        '      (1) inRasterDataset       : The GRID layer
        '      (2) sOutRaster            : The output aspect map
        '
        'One level lower than this function is:
        '
        '      (1) RasterAspect          : Using only the filename.
        '
        '**************************************************************************************************
        Dim pOutRasterDataset As IRasterDataset2 = Nothing
        ' This is passed ByRef to RasterAspectFromRasterDataset, so the worker's reason reaches
        ' the failure entry at Line0.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            Call ArcGisHelpers.BypassArcGISGeoprocessing()
            ' Resource 30837 is repeated in the Catch block, where this local is out of scope.
            Dim TheFunctionName As String = EmbeddedResources.GetString(30837)
            '
            'Validate input parameters
            '
            If (inRasterDataset Is Nothing) Then
                ' The null-raster message, resource 147916, is shared by aspect, slope, hillshade
                ' and contours, so the function name is what identifies the caller in the log.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), TheFunctionName, True)
                Return Nothing
            End If

            ' This is the table-sum license gate; any total other than 10 shows the license
            ' message and returns Nothing.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate runs only when the table gate has passed.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            '
            'Check the output raster dataset
            '
            Dim pFolder As String = String.Empty
            ' These locals receive the parts that ETG_IsValidRasterName splits out of sOutRaster.
            Dim pRasterDatasetName As String = String.Empty
            Dim pExtension As String = String.Empty
            Dim bExists As Boolean = False
            ' The folder, name and extension outputs are not read further. Only bExists
            ' decides whether to go on.
            Call TempRasterManager.ETG_IsValidRasterName(sOutRaster, pFolder, pRasterDatasetName, pExtension, bExists, True)

            ' An existing output raster is not replaced: the jump leaves pOutRasterDataset
            ' Nothing, so the failure entry records resource 147667.
            If (bExists) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '##################################################################################################
            '
            'Begin to create an aspect grid dataset
            '
            '##################################################################################################
            '
            pOutRasterDataset = ModuleFlags.RasterAspectFromRasterDataset(inRasterDataset, sOutRaster, sErrorMsg)
' Both the worker path and the existing-output jump meet here, and pOutRasterDataset alone picks
' the log branch.
Line0:
            If (pOutRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                  EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutRasterDataset
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(30837), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Produces a slope raster through ModuleFlags.RasterSlopeFromRasterDataset. bDegrees is passed
    ''' through unchanged and picks degrees when True and percent when False, as the header states.
    ''' Apart from the worker call, the flow is the same as RasterAspect.
    ''' </summary>
    Public Function RasterSlope(ByRef inRasterDataset As IRasterDataset2, _
                                ByVal sOutRaster As String, _
                                ByVal bDegrees As Boolean) As IRasterDataset2
        '***************************************************************************************************
        'This function produces slope map as layer and requires the following inputs:
        '
        '      (1) inRasterDataset       : The GRID layer
        '      (2) sOutRaster            : The output slope map
        '      (3) bDegrees              : TRUE if the output from is in degrees, FALSE if in percent
        '
        'Levels of this function are:
        '
        '      (1) RasterSlope     : Using only the filename.
        '
        '****************************************************************************************************
        Dim pOutRasterDataset As IRasterDataset2 = Nothing
        ' This is handed ByRef to RasterSlopeFromRasterDataset so the worker can explain a Nothing
        ' result.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            Call ArcGisHelpers.BypassArcGISGeoprocessing()
            ' The Catch block cannot see this local and repeats resource 30701 itself.
            Dim TheFunctionName As String = EmbeddedResources.GetString(30701)
            '
            'Validate input parameters
            '
            If (inRasterDataset Is Nothing) Then
                ' A null raster stops here before either license gate is consulted.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), TheFunctionName, True)
                Return Nothing
            End If

            ' This table-sum license gate must total exactly 10 for the method to continue.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate is the second of the two, reached only after the table sum
            ' passes.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            '
            'Check the output raster dataset
            '
            Dim pFolder As String = String.Empty
            Dim pRasterDatasetName As String = String.Empty
            Dim pExtension As String = String.Empty
            Dim bExists As Boolean = False
            ' The call's own return value is discarded, and only the bExists out value is used to
            ' decide whether to continue.
            Call TempRasterManager.ETG_IsValidRasterName(sOutRaster, pFolder, pRasterDatasetName, pExtension, bExists, True)

            ' When bExists is True, the slope worker never runs and the existing raster stays as
            ' it is.
            If (bExists) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '###################################################################################
            '
            'Begin to create a slope grid dataset with slope values
            '
            '###################################################################################
            '
            pOutRasterDataset = ModuleFlags.RasterSlopeFromRasterDataset(inRasterDataset, sOutRaster, bDegrees, sErrorMsg)
' The result is still Nothing here after the existing-output jump, so that case is logged as a
' failure.
Line0:
            If (pOutRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                  EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutRasterDataset
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(30701), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Produces a hillshade raster through ModuleFlags.RasterHillshadeFromRasterDataset. If the
    ''' caller omits them, azimuth defaults to 315 and altitude to 45. Neither value is
    ''' range-checked here, so an azimuth of 400 or a negative altitude reaches the worker as given.
    ''' </summary>
    Public Function RasterHillshade(ByRef inRasterDataset As IRasterDataset2, _
                                     ByVal sOutRaster As String, _
                                     Optional ByVal dAzimuth As Double = 315, _
                                     Optional ByVal dAltitude As Double = 45) As IRasterDataset2
        '***************************************************************************************************
        '
        'This function produces hillshade map as layer and requires the following inputs:
        '
        '      (1) inRasterDataset       : The GRID layer
        '      (2) sOutRaster            : The output hillshade map
        '      (3) dAzimuth              : The direction of Azimuth for calculation
        '      (4) dAltitude             : The Altitude for calculation
        '
        'Levels of this function are:
        '
        '      (1) RasterHillshade       : Using user-specific azimuth and altitude
        '
        '**************************************************************************************************
        Dim pOutRasterDataset As IRasterDataset2 = Nothing
        ' This is passed ByRef to the hillshade worker, so a reason it sets is shown in the
        ' failure entry.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            Call ArcGisHelpers.BypassArcGISGeoprocessing()
            ' Resource 31078 also appears in the Catch block because this local is not in scope
            ' there.
            Dim TheFunctionName As String = EmbeddedResources.GetString(31078)
            '
            'Validate input parameters
            '
            If (inRasterDataset Is Nothing) Then
                ' A null raster is rejected before the license gates and before any output check.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), TheFunctionName, True)
                Return Nothing
            End If

            ' This is the table-sum license gate, with the same required total of 10 as the other
            ' methods.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' Failing the license-state gate returns Nothing without any entry under this method's
            ' name.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            '
            'Check the output raster dataset
            '
            Dim pFolder As String = String.Empty
            Dim pRasterDatasetName As String = String.Empty
            Dim pExtension As String = String.Empty
            Dim bExists As Boolean = False
            ' The trailing True is passed unchanged to ETG_IsValidRasterName, and only bExists is
            ' read afterwards.
            Call TempRasterManager.ETG_IsValidRasterName(sOutRaster, pFolder, pRasterDatasetName, pExtension, bExists, True)

            ' An existing hillshade output causes a jump past the worker, so dAzimuth and
            ' dAltitude are never used on that path.
            If (bExists) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '###################################################################################
            '
            'Begin to create a hillshade grid dataset
            '
            '###################################################################################
            '
            pOutRasterDataset = ModuleFlags.RasterHillshadeFromRasterDataset(inRasterDataset, sOutRaster, dAzimuth, dAltitude, sErrorMsg)
' pOutRasterDataset is still Nothing after the existing-output jump, which sends that case into
' the failure branch.
Line0:
            If (pOutRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                  EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutRasterDataset
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(31078), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds contour lines from a raster through ModuleFlags.InterpolateContoursRasterDataset.
    ''' baseC and contInt are not validated here, so a zero or negative interval goes to the worker
    ''' unchanged. A fixed 0 is passed between contInt and bZ, so callers of this method cannot set
    ''' that argument. The worker is given no error string, so its failures are logged with an empty
    ''' reason.
    ''' </summary>
    Public Function InterpolateContoursRaster(ByRef inRasterDataset As IRasterDataset2, _
                                              ByVal sOutFName As String, _
                                              ByVal baseC As Double, _
                                              ByVal contInt As Double, _
                                              Optional ByVal bZ As Boolean = False) As IFeatureClass
        '*******************************************************************************************
        '
        'This function interpolate a specific 2D contour line from inRasterDataset, which requires
        'the following inputs:
        '
        '          (1) inRasterDataset         : Raster dataset
        '          (2) sOutFName               : The output contour line Featureclass
        '          (3) bZ                      : TRUE if neeed to valid Z-aware
        '          (4) baseC                   : Base contour
        '          (5) contInt                 : Contour intervals
        '
        'Levels of this function are:
        '
        '    (1)   InterpolateContours          :   Using file name or ID field
        '
        '*******************************************************************************************
        Dim pOutFClass As IFeatureClass = Nothing
        ' Only the existing-output path fills this, because the contour worker is not given it.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            ArcGisHelpers.BypassArcGISGeoprocessing()
            ' The Catch block repeats resource 149852, since this local is declared inside Try.
            Dim TheFunctionName As String = EmbeddedResources.GetString(149852)
            '
            'Validate input parameters
            '
            If inRasterDataset Is Nothing Then
                ' The null-raster check uses the shared message 147916, so the function name is
                ' what identifies this method in the log.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), TheFunctionName, True)
                Return Nothing
            End If

            ' This table-sum license gate requires the weighted total to equal exactly 10.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate runs only after the table gate has passed.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            ' Contours are a feature-class output, so existence is tested with ET_FindOutputFile
            ' rather than ETG_IsValidRasterName.
            If FieldConverter.ET_FindOutputFile(sOutFName) = True Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '#########################################################################################
            '
            'Interpolate segments with a specific heigh for contours
            '
            '#########################################################################################
            '
            pOutFClass = ModuleFlags.InterpolateContoursRasterDataset(inRasterDataset, sOutFName, baseC, contInt, 0, bZ)
' Both the worker call and the existing-output jump arrive here, and pOutFClass alone picks the
' log branch.
Line0:
            If pOutFClass Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutFClass
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(149852), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Computes a raster viewshed from observer points over inRasterDataset through
    ''' ModuleFlags.ViewAnalysisRaster. Observer heights come from a field, while the target offset
    ''' is one number applied as given. All curvature, refraction, radio and cut-off values pass
    ''' through unchanged. Its defaults of 0.13 and 1.333333 differ from those of
    ''' VisibilityPolygonZTin.
    ''' </summary>
    Public Function ViewshedRaster(ByRef inFeatureClass As IFeatureClass, _
                                   ByRef inRasterDataset As IRasterDataset2, _
                                   ByVal sOutRaster As String, _
                                   ByVal observerOffsetField As String, _
                                   ByVal targetOffset As Double, _
                                   Optional ByVal bCurv As Boolean = False, _
                                   Optional ByVal dRetraction As Double = 0.13, _
                                   Optional ByVal dRadio As Double = 1.333333, _
                                   Optional ByVal dCutOff As Double = 0.0) As IRasterDataset2
        '***************************************************************************************************
        '
        'This function returns a classified raster dataset for lines of sight between the Observer and the 
        'DEM surface. Requires the following inputs:
        '
        '       (1) inFeatureClass            : The input point file
        '       (2) inRasterDataset           : The input grid file
        '       (3) sOutRaster                : The output layer
        '       (4) observerOffsetField       : The OffsetA field name
        '       (5) targetOffset              : The OffsetB offset values   
        '       (6) bCurv                     : True = Account for earth curvature and refraction
        '       (7) dRetraction               : The refraction (0.13 is default)
        '       (8) dRadio                    : The radio 4/3 (1.333333 is default)
        '       (9) dCutOff                   : Result above dCutOff are assigned the 
        '                                       value "0", and below assigned "1"
        '
        'One level of this function is:
        '
        '       (1) ViewshedRaster           : User-defined parameters and results
        '
        '****************************************************************************************************
        Dim pOutRasterDataset As IRasterDataset2 = Nothing
        ' This is passed ByRef to ViewAnalysisRaster, so the viewshed worker can supply the
        ' failure reason.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            ArcGisHelpers.BypassArcGISGeoprocessing()
            ' Resource 149889 is repeated in the Catch block, where this local is out of scope.
            Dim TheFunctionName As String = EmbeddedResources.GetString(149889)
            '
            'Validate the input parameters 
            '
            If (inFeatureClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149920), TheFunctionName, True)
                Return Nothing
            End If
            ' Observer points must have the same shape text, resource 3047, required of observers
            ' in VisibilityPolygonZTin.
            If (ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3047)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149999), TheFunctionName, True)
                Return Nothing
            End If
            If (inRasterDataset Is Nothing) Then
                ' Message 148734 for a null raster is shared with RasterCutFill.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148734), TheFunctionName, True)
                Return Nothing
            End If

            ' This is the table-sum license gate; a total other than 10 ends the method with
            ' Nothing.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate is reached only after every input check and the table sum
            ' have passed.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            '
            'Check the output GRID
            '
            Dim pFolder As String = String.Empty
            Dim pRasterDatasetName As String = String.Empty
            Dim pExtension As String = String.Empty
            Dim bExists As Boolean = False
            ' Only bExists is read after this call; the folder, name and extension outputs are not
            ' used afterwards.
            Call TempRasterManager.ETG_IsValidRasterName(sOutRaster, pFolder, pRasterDatasetName, pExtension, bExists, True)

            ' An existing viewshed raster is kept, and the run is logged as a failure with
            ' resource 147667.
            If (bExists) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '###########################################################################################################
            '
            'Calculate lines of sight from the observer to the terrain surface or target points
            '
            '###########################################################################################################
            '
            pOutRasterDataset = ModuleFlags.ViewAnalysisRaster(inFeatureClass, inRasterDataset, sOutRaster, observerOffsetField, _
                targetOffset, bCurv, dRetraction, dRadio, dCutOff, sErrorMsg)
' pOutRasterDataset decides the branch; after the existing-output jump it is still Nothing.
Line0:
            If (pOutRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutRasterDataset
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(149889), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Computes a cut-and-fill raster from a polygon feature class with an elevation field against
    ''' inRasterDataset, through ModuleFlags.CutFillRaster. The feature class must match the shape
    ''' text in resource 3015, not the 3047 that the viewshed and visibility methods require.
    ''' sElField is not checked here and reaches the worker as given.
    ''' </summary>
    Public Function RasterCutFill(ByRef inFeatureClass As IFeatureClass, _
                                  ByRef inRasterDataset As IRasterDataset2, _
                                  ByVal sOutRaster As String, _
                                  ByVal sElField As String) As IRasterDataset2
        '***********************************************************************************************
        '
        'This function outputs a raster dataset of Cut and Fill between the original GRID and the modified 
        'Polygon_EleZ-tin.
        '
        '       (1) inFeatureClass          : The input polygon feature class or shapefile
        '       (2) inRasterDataset         : The input grid file
        '       (3) sOutRaster              : The output layer
        '       (4) sElField                : Elevation field for inFeatureClass
        '
        'One level of this function is:
        '
        '       (1) RasterCutFill           : User-defined parameters to manipulate rasters
        '
        '***********************************************************************************************
        Dim pOutRasterDataset As IRasterDataset2 = Nothing
        ' This is handed ByRef to CutFillRaster, so the worker's reason reaches the failure entry.
        Dim sErrorMsg As String = String.Empty
        Try
            '
            'Initialize
            '
            ArcGisHelpers.BypassArcGISGeoprocessing()
            ' The Catch block repeats resource 150064 because this local is declared inside Try.
            Dim TheFunctionName As String = EmbeddedResources.GetString(150064)
            '
            'Validate the input parameters
            '
            If (inFeatureClass Is Nothing) Then
                ' The null feature-class message, resource 149920, is shared with ViewshedRaster.
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149920), TheFunctionName, True)
                Return Nothing
            End If
            ' A wrong shape type is logged with message 149239 and stops the method before the
            ' raster is even null-checked.
            If (ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149239), TheFunctionName, True)
                Return Nothing
            End If
            If (inRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148734), TheFunctionName, True)
                Return Nothing
            End If

            ' This table-sum license gate must total exactly 10, as in the other methods.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            ' The license-state gate is the last check before the output-existence test.
            If (Not LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState())) Then
                Call ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                sErrorMsg = EmbeddedResources.GetString(147646)
                Return Nothing
            End If
            '
            'Check the output GRID
            '
            Dim pFolder As String = String.Empty
            Dim pRasterDatasetName As String = String.Empty
            Dim pExtension As String = String.Empty
            Dim bExists As Boolean = False
            ' The trailing True is passed unchanged, and only bExists is used afterwards to decide
            ' whether to continue.
            Call TempRasterManager.ETG_IsValidRasterName(sOutRaster, pFolder, pRasterDatasetName, pExtension, bExists, True)

            ' An existing cut-and-fill raster is left untouched, and the jump skips CutFillRaster.
            If (bExists) Then
                sErrorMsg = EmbeddedResources.GetString(147667)
                GoTo Line0
            End If
            '
            '####################################################################################################
            '
            'Calculate surface cut and fill between the original DEM and the modified Polygon_EleZ-TIN
            '
            '####################################################################################################
            '
            pOutRasterDataset = ModuleFlags.CutFillRaster(inFeatureClass, inRasterDataset, sOutRaster, sElField, sErrorMsg)
' This is the last Line0 in the document, reached by both the worker call and the existing-output
' jump.
Line0:
            ' A Nothing result is logged with sErrorMsg, which holds either the existing-output
            ' message or the worker's reason.
            If (pOutRasterDataset Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                  EmbeddedResources.GetString(50695) & sErrorMsg, TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), TheFunctionName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return pOutRasterDataset
            End If
        Catch e As Exception
            ' An exception is logged and returns Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & e.Message, EmbeddedResources.GetString(150064), True)
            Return Nothing
        End Try

    End Function

End Class

End Namespace
