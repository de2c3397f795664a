' Wraps several raster operations in public ETSCore functions: cut/fill volume, three curvature
' variants, Euclidean distance and direction, and plain and weighted Voronoi allocation. Each
' function returns a new IRasterDataset2 or Nothing, and each follows the same sequence. It resets
' the progress values, rejects a Nothing input, passes a gate built from
' LookupTables.SecondaryIndexes and a spatial-analyst state check, and asks
' TempRasterManager.ETG_IsValidRasterName whether the output name already exists. Only when the
' name is not taken is the work handed to a ModuleFlags routine, which reports problems through a
' ByRef error string. The result picks one of two log paths, and any exception is logged and
' turned into Nothing.
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools


Namespace FenlaNia
Partial Public Class ETSCore

#Region "Surface Volume"
    ''' <summary>
    ''' Hands a single surface and the constant dLevel to
    ''' ModuleFlags.ETGeoWallStats_ET_Spatial_CutFill, with Nothing in place of a second raster. It
    ''' returns the created dataset, or Nothing after a missing input, a failed gate, an existing
    ''' output name, a routine failure or an exception.
    ''' </summary>
    Public Function VolumeOfRaster(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String, _
                                                                ByVal dLevel As Double, _
                                                                ByVal sOption As String) As IRasterDataset2
        ' Stays Nothing unless the delegated routine runs and returns a dataset. The final Is
        ' Nothing test relies on this starting value, because the existing-name branch never
        ' assigns it.
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        ' Filled by a gate branch, by the existing-name branch or by the delegated routine through
        ' its ByRef argument. The final failure log appends it after the version text and
        ' separator.
        Dim sErrorMessage As String = String.Empty

        Try

            ' The reset runs before any input check, so even a call rejected for a Nothing raster
            ' leaves the progress values cleared.
            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            ' Declared inside Try, so the Catch block cannot see it and fetches the same resource
            ' again for its own log entry.
            Dim sFctName As String = EmbeddedResources.GetString(31483)
            'Check inputs
            If inRasterDataset Is Nothing Then
                ' A Nothing input is logged under the function name and returns at once, without
                ' the trailer entry that the later log paths write.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148734), sFctName, True)
                Return Nothing
            End If

            ' The option is lowercased before the Case below, so the match succeeds only when the
            ' resource text is lowercase too. An option that matches no case is passed on
            ' unchanged, apart from the lowercasing.
            Dim sSurfaceOption As String = LCase(sOption)
            Select Case sSurfaceOption
                ' A single alias: when the lowercased option equals this resource text, it is
                ' replaced by a second resource text before the cut/fill call.
                Case EmbeddedResources.GetString(63465)
                    sSurfaceOption = EmbeddedResources.GetString(63492)
            End Select


            ' The gate sums three entries of LookupTables.SecondaryIndexes, counting the one at
            ' index 5 twice. For example, values 3, 2 and 2 at indexes 5, 2 and 9 give 2*3+2+2 =
            ' 10 and take the first branch. That branch, and a False state in the other, return
            ' Nothing from inside the Select, ahead of the logging block below.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing

                Case Else
                    ' Reached for any sum other than 10. The state reported for the engine from
                    ' LookupTables2.GetSpatialEngine must be True for the function to go on.
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select

            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            ' The workspace, file and dataset names are filled through ByRef arguments. Only
            ' bExists decides what happens next; the returned message is not read here.
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            ' The task runs only when bExists comes back False. True sets the error text and leaves
            ' the output Nothing, so the Nothing branch below logs it.
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' Passing Nothing as the third argument makes this call compare the one surface
                ' with dLevel. The routine writes any failure text into sErrorMessage, which the
                ' next block logs.
                pOutputRasterDataset = ModuleFlags.ETGeoWallStats_ET_Spatial_CutFill(inRasterDataset, sOutRaster, Nothing, sSurfaceOption, dLevel, sErrorMessage)

            End If

            ' Nothing here covers both an output name that already exists and a routine that
            ' produced no dataset. Both cases log the version string, the separator resource and
            ' sErrorMessage under the function name.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                ' Success writes a fixed resource message under the function name, then the same
                ' trailer entry as the failure path, whose last argument is False.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            ' Any exception is logged here and then ends in Nothing, the same as a failed check.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(31483), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow as VolumeOfRaster, but a second surface replaces the constant level and both
    ''' surfaces must be non-Nothing. It logs under the same function-name resource as
    ''' VolumeOfRaster, so log entries from the two calls carry the same name.
    ''' </summary>
    Public Function VolumeBetweenRasters(ByRef baseRasterDataset As IRasterDataset2, ByVal sOutRaster As String, _
                                                         ByRef secondRasterDataset As IRasterDataset2, _
                                                        ByVal sOption As String) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        ' Declared outside Try but only assigned inside it; the Catch block does not read it.
        Dim sSurfaceOption As String
        Try

        ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
        Dim sFctName As String = EmbeddedResources.GetString(31483)
        'Check inputs
        If baseRasterDataset Is Nothing Then
            ' The base raster is checked first, so when both inputs are Nothing only this message
            ' is logged.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(150099), sFctName, True)
            Return Nothing
        End If

        ' The second surface has its own message resource, which is distinct from the base
        ' raster's.
        If secondRasterDataset Is Nothing Then
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(150156), sFctName, True)
            Return Nothing
        End If

        sSurfaceOption = LCase(sOption)

        Select Case sSurfaceOption
            Case EmbeddedResources.GetString(63465)
                sSurfaceOption = EmbeddedResources.GetString(63492)
        End Select

        ' Same SecondaryIndexes gate as in VolumeOfRaster: a sum of 10, or a False spatial-analyst
        ' state, returns Nothing before any log entry is written.
        Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
            Case 10
                Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                sErrorMessage = EmbeddedResources.GetString(147605)
                Return Nothing

            Case Else
                If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147646)
                    Return Nothing
                End If
        End Select


        'Check output raster
        Dim sWorkspace As String = String.Empty
        Dim sFileName As String = String.Empty
        Dim sFormat As String = String.Empty
        Dim bExists As Boolean = False
        ' Only bExists is read after this call. The output strings and the returned message are
        ' unused here.
        Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
        If bExists = True Then
            sErrorMessage = EmbeddedResources.GetString(147667)
        Else
            ' The level is fixed at 0 because the second raster supplies the reference surface.
            ' The base raster goes first and the second raster third, the slot where
            ' VolumeOfRaster passes Nothing.
            pOutputRasterDataset = ModuleFlags.ETGeoWallStats_ET_Spatial_CutFill(baseRasterDataset, sOutRaster, secondRasterDataset, sSurfaceOption, 0, sErrorMessage)
        End If
        ' One failure test covers both the existing-name case and a Nothing result from the
        ' routine, so both produce the same log shape.
        If pOutputRasterDataset Is Nothing Then
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
            'Write Log output
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
            Return Nothing
        Else
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
            'Write Log output
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            Return pOutputRasterDataset
        End If

        Catch ex As Exception
            ' Exceptions are logged and end in Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(31483), True)
            Return Nothing
        End Try

    End Function
#End Region


#Region "Second Order Surface"
    ''' <summary>
    ''' Builds a curvature raster by calling ModuleFlags.ET_GeoSurface_FirstOrder with the mode text
    ''' from resource 62997. ProfileCurvature and GeneralCurvature follow exactly this shape and
    ''' differ only in that mode resource and their function-name resource.
    ''' </summary>
    Public Function PlanCurvature(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String) As IRasterDataset2

        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty


        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            ' Fetched again by the Catch block, because this variable is scoped to the Try block.
            Dim sFctName As String = EmbeddedResources.GetString(39097)
            'Check inputs
            If inRasterDataset Is Nothing Then
                ' This input message resource is shared by all three curvature functions and by
                ' the proximity and allocation functions below.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            ' Gate identical to the volume functions; either failing branch returns Nothing
            ' without logging.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' The third argument selects which result ET_GeoSurface_FirstOrder builds. The
                ' other curvature functions reach the same routine with different resource keys
                ' here.
                pOutputRasterDataset = ModuleFlags.ET_GeoSurface_FirstOrder(inRasterDataset, sOutRaster, EmbeddedResources.GetString(62997), sErrorMessage)

            End If

            ' The routine reports its own failures only through sErrorMessage. A Nothing result
            ' with an empty message still logs the version text and separator.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            ' Uses the same version prefix and separator as the failure log, with the exception
            ' message in place of sErrorMessage.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(39097), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Profile variant of the curvature wrapper: same checks and logging as PlanCurvature, with
    ''' mode resource 63059 and its own function-name resource.
    ''' </summary>
    Public Function ProfileCurvature(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            Dim sFctName As String = EmbeddedResources.GetString(39352)
            'Check inputs
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            ' Gate and state check shared with every function here; a sum of 10 ends the call with
            ' Nothing.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' Only the mode resource differs from the plan and general curvature calls.
                pOutputRasterDataset = ModuleFlags.ET_GeoSurface_FirstOrder(inRasterDataset, sOutRaster, EmbeddedResources.GetString(63059), sErrorMessage)

            End If

            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            ' The function name is fetched again here because sFctName is not in scope in Catch.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(39352), True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' General variant of the curvature wrapper: mode resource 62935 goes to
    ''' ET_GeoSurface_FirstOrder, and the rest matches PlanCurvature.
    ''' </summary>
    Public Function GeneralCurvature(ByRef inRasterDataset As IRasterDataset2, ByVal sOutRaster As String) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            Dim sFctName As String = EmbeddedResources.GetString(38894)
            'Check inputs
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' Mode resource 62935 is what distinguishes this call from the other two curvature
                ' functions.
                pOutputRasterDataset = ModuleFlags.ET_GeoSurface_FirstOrder(inRasterDataset, sOutRaster, EmbeddedResources.GetString(62935), sErrorMessage)

            End If

            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(38894), True)
            Return Nothing
        End Try

    End Function
#End Region

#Region "Proximity & Allocation"
    ''' <summary>
    ''' Computes a distance raster from the features of a feature class at dCellSize through
    ''' ModuleFlags.ET_DistanceMapping_EucledeanDistance. The cell size is passed as given and no
    ''' range check happens here, so a zero or negative value is left to the routine.
    ''' </summary>
    Public Function EucledeanDistance(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, ByVal dCellSize As Double) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            ' Distance has its own function-name resource, which is used both here and in Catch.
            Dim sFctName As String = EmbeddedResources.GetString(150217)
            'Check inputs
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            ' Same gate as the raster functions, even though the input here is a feature class
            ' rather than a raster.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' The feature class, output name and cell size go to the routine in signature
                ' order; failure text comes back through sErrorMessage.
                pOutputRasterDataset = ModuleFlags.ET_DistanceMapping_EucledeanDistance(inFeatureClass, sOutRaster, dCellSize, sErrorMessage)

            End If

            ' An existing output name and a routine failure log through the same line, told apart
            ' only by the message text in sErrorMessage.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(150217), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Mirrors EucledeanDistance step for step and differs only in its function-name resource and
    ''' the ModuleFlags direction routine it calls.
    ''' </summary>
    Public Function EucledeanDirection(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, ByVal dCellSize As Double) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            Dim sFctName As String = EmbeddedResources.GetString(150254)
            'Check inputs
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' Same arguments as the distance call; only the routine differs.
                pOutputRasterDataset = ModuleFlags.ET_DistanceMapping_EucledeanDirection(inFeatureClass, sOutRaster, dCellSize, sErrorMessage)

            End If

            ' Failure and success paths both end with the trailer entry under resource 3394, so
            ' the log looks alike on either path apart from the first line.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(150254), True)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Allocates raster cells among the features of a feature class, passing sIDField to
    ''' ModuleFlags.ET_Allocation_VoronoiAllocation. No check on the field name happens here, so an
    ''' unknown field is left to the routine.
    ''' </summary>
    Public Function VoronoiAllocation(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, ByVal sIDField As String, ByVal dCellSize As Double) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            ' Allocation has its own function-name resource, which is reused by the Catch block.
            Dim sFctName As String = EmbeddedResources.GetString(150293)
            'Check inputs
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' The routine takes the cell size before the ID field, the reverse of this
                ' function's own parameter order, so both must be kept aligned if either signature
                ' changes.
                pOutputRasterDataset = ModuleFlags.ET_Allocation_VoronoiAllocation(inFeatureClass, sOutRaster, dCellSize, sIDField, sErrorMessage)

            End If

            ' A Nothing result here may come from the existing-name branch, which never calls the
            ' routine.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(150293), True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Weighted form of VoronoiAllocation that also needs a weight field and an optional cut-off.
    ''' dCutOff defaults to 0 when omitted and is forwarded unchanged.
    ''' </summary>
    Public Function WeightedVoronoiAllocation(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, ByVal sIDField As String, ByVal sWeightField As String, ByVal dCellSize As Double, Optional ByVal dCutOff As Double = 0) As IRasterDataset2
        Dim pOutputRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMessage As String = String.Empty

        Try

            ArcGisHelpers.ET_GeoSurface_ResetProcessBarValues()
            Dim sFctName As String = EmbeddedResources.GetString(35792)
            'Check inputs
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFctName, True)
                Return Nothing
            End If

            ' The shape type is compared as text with a resource string. A feature class whose
            ' type text differs is logged and rejected here, so the gate and name checks never run
            ' for it.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3047) Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(150330), sFctName, True)
                Return Nothing
            End If


            ' Runs only after the shape test passes; otherwise it is the same gate used
            ' throughout.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                    Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                    sErrorMessage = EmbeddedResources.GetString(147605)
                    Return Nothing
                Case Else
                    If LookupTables2.ETG_GetSpatialAnalystState(LookupTables2.GetSpatialEngine()) = False Then
                        Dim bSupportRasterType As Boolean = ArcGisHelpers.ET_GeoSurface_IsRasterStorageSupported(EmbeddedResources.GetString(137))
                        sErrorMessage = EmbeddedResources.GetString(147646)
                        Return Nothing
                    End If
            End Select


            'Check output raster
            Dim sWorkspace As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            Dim sMessage As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sWorkspace, sFileName, sFormat, bExists, True)
            If bExists = True Then
                sErrorMessage = EmbeddedResources.GetString(147667)
            Else
                ' Arguments follow the public signature order here: ID field, weight field, cell
                ' size, then cut-off, unlike the plain allocation call.
                pOutputRasterDataset = ModuleFlags.ET_Allocation_WeightedVoronoiAllocation(inFeatureClass, sOutRaster, sIDField, sWeightField, dCellSize, dCutOff, sErrorMessage)

            End If

            ' Same failure logging as the other functions; only the function-name resource
            ' changes.
            If pOutputRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorMessage, sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFctName, True)
                'Write Log output
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return pOutputRasterDataset
            End If

        Catch ex As Exception
            ' Exceptions, including any raised by the shape type check, are logged and end in
            ' Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, EmbeddedResources.GetString(35792), True)
            Return Nothing
        End Try

    End Function

#End Region

End Class
End Namespace
