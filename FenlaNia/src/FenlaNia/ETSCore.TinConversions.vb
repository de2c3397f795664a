Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.Catalog
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

#Region "TIN and feature class functions"
    ''' <summary>
    ''' Builds a TIN named sOutTinName from a PolygonZ feature class. It returns the TIN, or Nothing
    ''' for a missing input, a wrong shape type, a failed precondition, an existing output, a worker
    ''' failure or any exception, so callers can only test the result for Nothing.
    ''' </summary>
    Public Function PolygonZTin2ESRITin(ByRef inFeatureClass As IFeatureClass, ByVal sOutTinName As String) As ITin
        Dim outTin As ITin = Nothing
        Dim sFuncName As String = String.Empty
        Dim sErrMsg As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            ' sFuncName is set straight after initialization so that every log entry below carries
            ' it, including the one for a null input.
            sFuncName = EmbeddedResources.GetString(148102)  ' Create TIN from ArcGIS polygonZ input feature class 

            ' The null test has to come before ET_GetShapeType, because that call is handed the
            ' feature class.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148151), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            ' 3.5 Check shapefile type, only accept polygonZ
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015) Then ' "PolygonZ" 
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148210), sFuncName, True)  ' Input feature class type is invalid
                Return Nothing
            End If
            ' 4. Parse function arguments

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' When this sum is anything but 10, the method stops here after ETErrorMessageEnt.
                ' Nothing is written through LogFile, and no output is touched.
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            ' This runs only after the geodatabase check passes, so a call shows at most one of
            ' the two precondition messages.
            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_TinOrDirExists(sOutTinName) Then
                ' When the output exists, the worker is skipped and outTin stays Nothing. The
                ' failure branch below then logs this message, so an existing TIN is never
                ' overwritten.
                sErrMsg = EmbeddedResources.GetString(147667)  ' Output TIN/Feature class already exists
            Else
                ' The worker receives sErrMsg. Whatever text that variable holds afterward is
                ' appended to the failure log line.
                outTin = ConversionFlags.PolygonZ2ESRITin(inFeatureClass, sOutTinName, sErrMsg)
            End If

            ' 8. Check return code of called function
            If outTin Is Nothing Then
                ' The failure entry joins the version string, resource 50695 and sErrMsg into one
                ' line under sFuncName.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & EmbeddedResources.GetString(50695) & sErrMsg, sFuncName, True)
                ' The success path writes the same closing entry, so every call that reaches the
                ' worker step ends with it.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return outTin

        Catch ex As Exception
            ' Any exception lands here, including one from InitializeFunction or the worker. It is
            ' logged and yields Nothing, which looks the same to the caller as a rejected input.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the edges of inTin to the feature class sOutFeature. bZ is passed to the worker
    ''' unchanged, and sOption chooses which edges are written.
    ''' </summary>
    Public Function EdgesESRITin(ByVal inTin As ITin, ByVal sOutFeature As String, ByVal bZ As Boolean, _
                                 ByVal sOption As String) As IFeatureClass
        Dim outFeatureClass As IFeatureClass = Nothing
        Dim sFuncName As String = String.Empty
        Dim errString As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148251)  ' Create 2D/3D feature class from TIN edges 

            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147694), sFuncName, True)  ' Input TIN is empty
                Return Nothing
            End If

            ' 4. Parse function arguments
            Dim sSelectOption As String
            ' Matching is case-insensitive, but the value passed on keeps the caller's casing. For
            ' example, "ALL" matches here and reaches the worker as "ALL".
            If LCase(sOption) = EmbeddedResources.GetString(10489) Then '"all"
                sSelectOption = sOption
            ElseIf LCase(sOption) = EmbeddedResources.GetString(133325) Then '"no_hull" 
                sSelectOption = sOption
            ElseIf LCase(sOption) = EmbeddedResources.GetString(133334) Then ' "only_hull" 
                sSelectOption = sOption
            ElseIf LCase(sOption) = EmbeddedResources.GetString(148286) Then '"only_breaklines" 
                sSelectOption = sOption
            Else
                ' A value that matches none of the four options is replaced by resource 50059
                ' rather than rejected.
                sSelectOption = EmbeddedResources.GetString(50059)
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' Same precondition as in the TIN method: any sum other than 10 ends the call
                ' before the existence test.
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                errString = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                errString = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                ' Unlike the TIN builder, this method tests the output with ET_FileOrDirExists. An
                ' existing output skips the worker and is reported through the failure branch
                ' below.
                errString = EmbeddedResources.GetString(147667)
            Else
                ' The parsed sSelectOption is passed here, not the raw sOption, so an unmatched
                ' option reaches the worker only as the default.
                outFeatureClass = ConversionFlags.ESRITin2Edges(inTin, sOutFeature, bZ, sSelectOption, errString)
            End If

            ' 8. Check return code of called function
            If outFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & errString, sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return outFeatureClass

        Catch ex As Exception
            ' Every exception is logged and becomes Nothing, the same as the early returns.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the edges of a PolygonZ feature class to sOutFeature. It makes the same checks, in
    ''' the same order, as PolygonZTin2ESRITin, and bZ is passed through.
    ''' </summary>
    Public Function EdgesPolygonZTin(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, _
                                     ByVal bZ As Boolean) As IFeatureClass
        Dim outFeatureClass As IFeatureClass = Nothing
        Dim sFuncName As String = String.Empty
        Dim sErrMsg As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148301)  ' Create 2D/3D feature class from PolygonZ edge 

            ' 3.5 Check shapefile type, only accept polygonZ
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148151), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            ' Only the exact shape-type string from resource 3015 passes. Any other type is logged
            ' and refused before the geodatabase and application checks run.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015) Then ' "PolygonZ" 
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148210), sFuncName, True)  ' Input feature class type is invalid
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output TIN/Feature class already exists
            Else
                ' This is reached only when all checks pass and sOutFeature does not exist. A
                ' Nothing result is logged with whatever the worker left in sErrMsg.
                outFeatureClass = ConversionFlags.PolygonZTinEdges2Feature(inFeatureClass, sOutFeature, bZ, sErrMsg)
            End If


            ' 8. Check return code of called function
            If outFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return outFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the nodes of inTin to sOutFeature, with bZ passed through. Unlike EdgesESRITin, there
    ''' is no option argument to parse.
    ''' </summary>
    Public Function NodesESRITin(ByVal inTin As ITin, ByVal sOutFeature As String, ByVal bZ As Boolean) _
    As IFeatureClass
        Dim pOutFeatureClass As IFeatureClass = Nothing
        Dim sFuncName As String = String.Empty
        Dim sErrMsg As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148344)  ' Create 2D/3D feature class from TIN node

            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147694), sFuncName, True)  ' Input TIN is empty
                Return Nothing
            End If

            ' 4. Parse function arguments

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            ' The application check follows the geodatabase check, and both return before the
            ' existence test. A failed precondition therefore never reaches FieldConverter.
            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667)
            Else
                pOutFeatureClass = ConversionFlags.ESRITin2Nodes(inTin, sOutFeature, bZ, sErrMsg)
            End If


            ' 8. Check return code of called function
            If pOutFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return pOutFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The node counterpart of EdgesPolygonZTin: it takes the same PolygonZ input checks and the
    ''' same flow from existence test to worker.
    ''' </summary>
    Public Function NodesPolygonZTin(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, _
                                     ByVal bZ As Boolean) As IFeatureClass
        Dim pOutFeatureClass As IFeatureClass = Nothing
        Dim sFuncName As String = String.Empty
        Dim sErrMsg As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148379)  ' Create 2D/3D feature class from PolygonZ node 

            ' 3.5 Check shapefile type, only accept polygonZ
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148151), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            ' A non-PolygonZ class is refused here, so the worker below only ever sees PolygonZ
            ' input.
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015) Then ' "PolygonZ" 
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148210), sFuncName, True)  ' Input feature class type is invalid
                Return Nothing
            End If

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output TIN/Feature class already exists
            Else
                pOutFeatureClass = ConversionFlags.PolygonZTinNodes2Feature(inFeatureClass, sOutFeature, bZ, sErrMsg)
            End If


            ' 8. Check return code of called function
            If pOutFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return pOutFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts the polygons of inFeatureClass to a multipatch feature class named sOutFeature
    ''' using inTin. Both inputs must be non-Nothing, and the polygons must pass the PolygonZ type
    ''' check.
    ''' </summary>
    Public Function PolygonToMultipatchEsriTIN(ByVal inFeatureClass As IFeatureClass, _
                                               ByVal inTin As ITin, ByVal sOutFeature As String) _
                                                As IFeatureClass
        Dim pOutFeatureClass As IFeatureClass = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFuncName As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148422)  ' Convert polygon to ESRI_TIN MultiPatch

            If inFeatureClass Is Nothing Then
                ' A missing inFeatureClass is logged with resource 147491 here, not the 148151
                ' used by the PolygonZ edge and node methods.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            ' 3.5 Check shapefile type
            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015) Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148210), sFuncName, True)  ' Input feature class type is invalid
                Return Nothing
            End If

            ' inTin is tested after the shape type, so a wrong shape type is the message logged
            ' even when inTin is also Nothing.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147694), sFuncName, True)  ' Input TIN is empty
                Return Nothing
            End If

            ' 4. Parse function arguments
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output TIN/Feature class already exists
            Else
                ' The call is reached only when sOutFeature does not exist. The worker gets both
                ' inputs and sErrMsg, whose text is logged if it returns Nothing.
                pOutFeatureClass = TinVolumeCalculator.ETS_PolygonToMultipatchEsriTIN(inFeatureClass, inTin, _
                                                                    sOutFeature, sErrMsg)
            End If

            ' 8. Check return code of called function
            If pOutFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, _
                                               sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return pOutFeatureClass
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as PolygonToMultipatchEsriTIN, but the surface is a PolygonZ feature class. Only
    ''' inFeatureClass gets the shape-type check; polygonZTin is tested only for Nothing.
    ''' </summary>
    Public Function PolygonToMultipatchPolygonZTIN(ByVal inFeatureClass As IFeatureClass, _
                                                   ByVal polygonZTin As IFeatureClass, _
                                                   ByVal sOutFeature As String) As IFeatureClass
        Dim pOutFeatureClass As IFeatureClass = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFuncName As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148483)  ' Convert polygon to PolygonZTinMultiPatch

            ' 3.5 Check shapefile type
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            If ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015) Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148210), sFuncName, True)  ' Input feature class type is invalid
                Return Nothing
            End If

            If polygonZTin Is Nothing Then
                ' A missing polygonZTin is logged with resource 148151, while a missing
                ' inFeatureClass uses 147491, so the log tells the two apart.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148151), sFuncName, True)  ' Input PolygonZTin is empty
                Return Nothing
            End If

            ' 4. Parse function arguments

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + _
                LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output TIN/Feature class already exists
            Else
                ' The call is reached only after both inputs pass and the output name is free. Any
                ' failure message comes back through sErrMsg.
                pOutFeatureClass = TinVolumeCalculator.ETS_PolygonToMultipatchETTIN(inFeatureClass, polygonZTin, _
                                                                   sOutFeature, sErrMsg)
            End If


            ' 8. Check return code of called function
            If pOutFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, _
                                               sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If


            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return pOutFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a 3D polygon feature class to 2D polygons in sOutFeature. No shape-type check is
    ''' made here, so any non-Nothing feature class reaches the worker.
    ''' </summary>
    Public Function MultipatchToPolygon(ByVal inFeatureClass As IFeatureClass, ByVal sOutFeature As String) _
                                        As IFeatureClass
        Dim outFeatureClass As IFeatureClass = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFuncName As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148552)  ' Convert 3d polygon to 2d polygon

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)  ' Input feature class is empty
                Return Nothing
            End If

            ' 4. Parse function arguments

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + _
                LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            If FieldConverter.ET_FileOrDirExists(sOutFeature) Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output TIN/Feature class already exists
            Else
                ' The output name is checked with ET_FileOrDirExists first. An existing output
                ' leaves outFeatureClass as Nothing and is reported by the failure branch.
                outFeatureClass = TinConverter.ETS_MultipatchToPolygons(inFeatureClass, sOutFeature, sErrMsg)
            End If
            ' 8. Check return code of called function
            If outFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, _
                                               sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If

            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return outFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Raster functions"
    ''' <summary>
    ''' Writes sOutRaster from inFeatureClass with values from sElevationField, or thickness when
    ''' bThick is True. The optional arguments are passed to the worker unchanged, with defaults "",
    ''' Nothing and False.
    ''' </summary>
    Public Function FeaturesToRaster(ByRef inFeatureClass As IFeatureClass, ByVal sOutRaster As String, _
                                     ByVal sElevationField As String, ByVal dCellSize As Double, _
                                     Optional ByVal sPriorityField As String = "", _
                                     Optional ByRef extentRaster As IRaster = Nothing, _
                                     Optional ByVal bThick As Boolean = False) As IRasterDataset2
        Dim outputRaster As IRasterDataset2 = Nothing
        Dim sFuncName As String = String.Empty
        Dim sErrMsg As String = String.Empty

        Try
            ' 3. Initialize Function
            ArcGisHelpers.InitializeFunction()
            sFuncName = EmbeddedResources.GetString(148595)  ' Convert polygon to Raster representing Thickness or Elevation Surface

            ' Only Nothing is refused here. The shape type, sElevationField and dCellSize are not
            ' checked, so a zero or negative cell size reaches the worker.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147916), sFuncName, True)  ' Input Feature Class is empty
                Return Nothing
            End If

            ' 4. Parse function arguments

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147605)  ' No geodatabase currently opened
                Return Nothing
            End If

            If Not LookupTables2.ET_ArcMapOpened(LookupTables2.et_CurrentApplication) Then
                Dim ETReturn As Boolean = ArcGisHelpers.ETErrorMessageEnt(EmbeddedResources.GetString(137))
                sErrMsg = EmbeddedResources.GetString(147646)  ' ArcMap is not open
                Return Nothing
            End If

            ' 7. Call worker function
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            ' Existence is decided by ETG_IsValidRasterName through bExists, not by the file test
            ' the feature methods use. Of its outputs, only bExists is read below.
            Dim sValidName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, _
                                                                bExists, True)
            If bExists Then
                sErrMsg = EmbeddedResources.GetString(147667) ' Output Raster file already exists
            Else
                ' The worker is given sOutRaster as the caller passed it, along with the optional
                ' arguments and sErrMsg.
                outputRaster = ModuleFlags.FeaturesToRaster(inFeatureClass, sOutRaster, sElevationField, _
                                                                dCellSize, sPriorityField, extentRaster, _
                                                                bThick, sErrMsg)
            End If

            ' 8. Check return code of called function
            If outputRaster Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrMsg, _
                                                sFuncName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return Nothing
            End If
            ' 11. Write function parameters to reporting log
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sFuncName, True)
            ' The success path writes the same two-entry ending as every method here: resource
            ' 67427 under sFuncName, then the closing entry.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            ' 13. Create Return
            Return outputRaster
        Catch ex As Exception
            ' An exception from the name check or the worker ends here. It is logged and the
            ' caller gets Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try
    End Function
#End Region

End Class

End Namespace
