' Builds new feature classes from terrain data: it splits Z-enabled polylines into runs of
' consecutive segments that share a class string, counts how many observers can see each target
' over a TIN surface, and wraps external converters to produce slope and aspect layers. The
' visibility functions chain the helpers further down: non-point targets become vertex points
' through ET_PolygonToPointBasic, ETS_PointsToLines joins each observer to each target, an
' external helper samples those lines onto the surface, and ETS_Point2PointVis, with EarthCurv2
' and ET_MetersPerCoordUnit, tests each sampled line. Intermediate feature classes get GUID-based
' names and are deleted once the next stage has consumed them. The feature-looping builders share
' one pattern: a step progressor sized to the input count, an insert cursor with one reused
' feature buffer, releases in Finally, and Nothing returned after logging on failure or cancel.
Imports System.IO
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Framework


Namespace RasterTools
    Partial Module TerrainAnalysis

        ''' <summary>
        ''' Walks each input polyline segment by segment and asks ZValueProcessing.ET_Get2PZChars
        ''' for the segment's azimuth, an increment that is summed per run, and a class string.
        ''' Consecutive segments with the same class string are gathered into one output polyline. A
        ''' run is written when the class string changes and again after the feature's last segment,
        ''' so one input line yields one output feature per run. Each run stores its Z and azimuth
        ''' extremes, its length, a slope from ET_GetSlopeFromNumbers, and its start and end
        ''' distance along the source line. Optional split points go into pPointFC.
        ''' </summary>
        Public Function ET_SplitPolylinesZBySlope(pInFeatureClass As IFeatureClass, sOutFName As String, _
                                                  lLinPrec As Long, lAngPrec As Long, dNodata As Double, _
                                                  sMessage As String, _
                                                  bPercent As Boolean, _
                                                  Optional sPointFN As String = "", Optional ByRef pPointFC As IFeatureClass = Nothing) _
                                                  As IFeatureClass

            '*********************************************************************************
            'Purpose:	Split the lines where the Z class of the segments changes.
            'Inputs:	FeatureClass and precisions
            'Returns:	Output feature class if sucessful or Nothing if unsuccessful
            'Comments:
            '*Feature Class is a line
            '*Optionally a point is created at every split position
            'bPercent used for the slope
            '*********************************************************************************

            Dim sOutType As String
            Dim sPointType As String
            Dim pOutputFC As IFeatureClass
            Dim pFcDs As IGeoDataset
            Dim pFLSRef As ISpatialReference
            Dim bZ As Boolean, bM As Boolean
            Dim bSplitPoints As Boolean
            Dim bCharsOK As Boolean
            Dim pListInFields As IFields
            Dim pListOutFields As IFields
            Dim pListInField As IField
            Dim pInFCursor As IFeatureCursor = Nothing
            Dim pOutFFCursor As IFeatureCursor = Nothing
            Dim pOutPtFCursor As IFeatureCursor = Nothing
            Dim pInFeature As IFeature
            Dim pFBuffer As IFeatureBuffer = Nothing
            Dim pFPointBuffer As IFeatureBuffer = Nothing
            Dim lMapFieldDic As Dictionary(Of String, String)
            Dim lIncSumField As Integer, lLengthField As Integer
            Dim lZMaxField As Integer, lZMinField As Integer, lZChangeField As Integer, lClassField As Integer
            Dim lMaxAzField As Integer, lMinAzField As Integer, lSlopeField As Integer
            Dim lStartDistField As Integer, lEndDistField As Integer
            Dim lPntZField As Integer, lPntClassField As Integer, lPntDistField As Integer
            Dim lInFLDstField As Integer
            Dim j As Integer

            'Progress dialog variables
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim bProgOK As Boolean
            Dim lNumFeat As Integer, lCounter As Integer, lStepValue As Integer
            Dim sTitle As String
            Dim sAddInfo As String

            'Geometry creation
            Dim pInLineCurve As IPolycurve
            Dim pInLineGeom As ISegmentCollection
            Dim pInLineSeg As ISegment
            Dim pOutLineSegC As ISegmentCollection
            Dim pToPoint As IPoint, pFromPoint As IPoint
            Dim pZAware As IZAware
            Dim pMAware As IMAware

            Dim dMax As Double, dMin As Double
            Dim dAz As Double, dInc As Double, dSlope As Double
            Dim dIncSum As Double
            Dim dMaxAz As Double, dMinAz As Double, dPrevAz As Double
            Dim dOLLeng As Double, dStartDist As Double, dEndDist As Double
            Dim sTmpAct As String
            Dim sPrevAct As String
            Dim z As Integer
            Dim lSegIdx As Integer

            Try

                '*********************************************************************************
                'Initialize some stuff
                '*********************************************************************************

                sTitle = "Splitting lines"
                ' The token for the output path is kept because the attribute copy below uses it
                ' to choose between replacing nulls through ET_FixNullValues and copying only
                ' editable fields.
                sOutType = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                '*********************************************************************************
                'Check Input Layer
                '*********************************************************************************

                'Check the Input Feature Class
                lNumFeat = pInFeatureClass.FeatureCount(Nothing)
                ' The count is taken before any output exists, so an empty input leaves nothing
                ' behind in the workspace and returns Nothing.
                If lNumFeat = 0 Then
                    sMessage = "Input feature layer has no features. Function will exit"
                    LogFile.ET_WriteLogEntry("Input feature layer has no features. Function will exit", EmbeddedResources.GetString(127449), False)
                    ET_SplitPolylinesZBySlope = Nothing
                    Exit Function
                End If

                'Check if input FC has Z
                If ArcGisHelpers.ET_FCHasZ(pInFeatureClass) = False Then
                    sMessage = "Input feature layer has no Z. Function will exit"
                    LogFile.ET_WriteLogEntry("Input feature layer has no Z. Function will exit", EmbeddedResources.GetString(127449), False)
                    ET_SplitPolylinesZBySlope = Nothing
                    Exit Function
                End If

                'The output lines always have Z
                bZ = True

                'Check if input feature class has m
                bM = ArcGisHelpers.ET_FCHasM(pInFeatureClass)

                'Get the Feature Class Spatial reference
                pFcDs = pInFeatureClass
                ' The input's spatial reference is reused for the line output and the optional
                ' point output, so split points line up with the split lines without any
                ' projection.
                pFLSRef = pFcDs.SpatialReference

                '*********************************************************************************
                ' Create output FC of polylines
                '*********************************************************************************

                'a new output FC, using the Input FC as a template
                lMapFieldDic = New Dictionary(Of String, String)
                ' The template copy fills lMapFieldDic with input field names mapped to their
                ' names in the new class; the attribute copy relies on this map. Z is forced on
                ' because bZ was set to True above, and M follows the input class.
                pOutputFC = FieldConverter.ET_CreateFeatureClassByTemplate(pInFeatureClass, sOutFName, _
                                                       EmbeddedResources.GetString(3030), _
                                                       EmbeddedResources.GetString(9310), _
                                                       lMapFieldDic, pFLSRef, bZ, bM)

                'Add the needed fields
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(9626), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                ' The numeric arguments go straight to ET_AddField. Distance, length and Z-type
                ' fields get the linear precision lLinPrec, the three fields that later receive
                ' the azimuth extremes and slope get lAngPrec, and the class field uses a
                ' different type resource with no precision.
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(9652), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(9671), EmbeddedResources.GetString(9645), 8, lLinPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(9682), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59352), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59365), EmbeddedResources.GetString(9850), 6, 0, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59384), EmbeddedResources.GetString(9645), 12, lAngPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59403), EmbeddedResources.GetString(9645), 12, lAngPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59422), EmbeddedResources.GetString(9645), 12, lAngPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59433), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(59448), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)

                'Indexes of interest
                lIncSumField = pOutputFC.FindField(EmbeddedResources.GetString(9626))
                ' Indexes are resolved once, before the loop, so the per-feature writes only index
                ' into the buffer. The names must match those passed to ET_AddField just above.
                lLengthField = pOutputFC.FindField(EmbeddedResources.GetString(9652))
                lZMaxField = pOutputFC.FindField(EmbeddedResources.GetString(9671))
                lZMinField = pOutputFC.FindField(EmbeddedResources.GetString(9682))
                lZChangeField = pOutputFC.FindField(EmbeddedResources.GetString(59352))
                lClassField = pOutputFC.FindField(EmbeddedResources.GetString(59365))
                lMaxAzField = pOutputFC.FindField(EmbeddedResources.GetString(59384))
                lMinAzField = pOutputFC.FindField(EmbeddedResources.GetString(59403))
                lSlopeField = pOutputFC.FindField(EmbeddedResources.GetString(59422))
                lStartDistField = pOutputFC.FindField(EmbeddedResources.GetString(59433))
                lEndDistField = pOutputFC.FindField(EmbeddedResources.GetString(59448))

                ' A -1 here means a field was not created. The function stops before any cursor is
                ' opened, so there is nothing to release except the progressor, which is still
                ' unset.
                If lIncSumField = -1 Or lLengthField = -1 Or lZMaxField = -1 Or lZMinField = -1 Or _
                lZChangeField = -1 Or lClassField = -1 Or lMaxAzField = -1 Or lMinAzField = -1 Or _
                lSlopeField = -1 Then
                    sMessage = "Error adding fields to output polyline, function will exit"
                    LogFile.ET_WriteLogEntry("Input feature layer has no features. Function will exit", EmbeddedResources.GetString(127555), False)
                    ET_SplitPolylinesZBySlope = Nothing
                    Exit Function
                End If

                'Fields of input and output FC
                pListInFields = pInFeatureClass.Fields
                ' pListInFields drives the attribute copy, while pListOutFields is searched for
                ' the destination index of each copied field.
                pListOutFields = pOutputFC.Fields

                '*********************************************************************************
                ' Create output FC of Points if requested
                '*********************************************************************************

                If Len(Trim(sPointFN)) > 0 Then
                    ' A blank or all-space sPointFN skips the point output entirely, leaving
                    ' bSplitPoints False and pPointFC untouched.
                    sPointType = WorkspaceTypeResolver.ET_PathKindToken(sPointFN)
                    ' The helper is chosen from the path kind of the point file name.
                    ' ET_CreateFeatureClassShp is used when the token equals resource 2614, the
                    ' same resource that selects null replacement for the line output; otherwise
                    ' ET_CreateFeatureClassGdb is used.
                    If sPointType = EmbeddedResources.GetString(2614) Then
                        pPointFC = FieldConverter.ET_CreateFeatureClassShp(sPointFN, EmbeddedResources.GetString(56796), _
                                                       EmbeddedResources.GetString(3047), pFLSRef, _
                                                       EmbeddedResources.GetString(9310), bZ, bM, Nothing)
                    Else
                        pPointFC = FieldConverter.ET_CreateFeatureClassGdb(sPointFN, EmbeddedResources.GetString(56796), _
                                                       EmbeddedResources.GetString(3047), pFLSRef, _
                                                       EmbeddedResources.GetString(9310), bZ, bM, Nothing)
                    End If

                    'Check if output feature class was created and it is not null
                    If pPointFC Is Nothing Then
                        ' A failed point class only disables the split points; line splitting
                        ' still runs.
                        bSplitPoints = False
                    Else

                        'Add needed fields
                        WorkspaceTypeResolver.ET_AddField(pPointFC, EmbeddedResources.GetString(10716), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)
                        WorkspaceTypeResolver.ET_AddField(pPointFC, EmbeddedResources.GetString(50243), EmbeddedResources.GetString(9850), 8, 0, "", 0)
                        WorkspaceTypeResolver.ET_AddField(pPointFC, EmbeddedResources.GetString(59459), EmbeddedResources.GetString(9645), 12, lLinPrec, "", 0)

                        'Indexes of interest
                        lPntZField = pPointFC.FindField(EmbeddedResources.GetString(10716))
                        lPntClassField = pPointFC.FindField(EmbeddedResources.GetString(50243))
                        lPntDistField = pPointFC.FindField(EmbeddedResources.GetString(59459))

                        ' The point class is deleted when either the Z or class field is missing,
                        ' so split points are dropped while the lines are still produced.
                        If lPntZField = -1 Or lPntClassField = -1 Then
                            WorkspaceTypeResolver.ET_DeleteFC(pPointFC)
                            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(127590), EmbeddedResources.GetString(127555), False)
                            bSplitPoints = False
                        Else
                            bSplitPoints = True
                            ' The insert cursor and its buffer are opened once and reused for
                            ' every split point of every feature.
                            pOutPtFCursor = pPointFC.Insert(True)
                            '----------> Create feature buffer <-----------------
                            pFPointBuffer = pPointFC.CreateFeatureBuffer
                        End If
                    End If

                End If

                '-------------------------------------------------------
                'Step prog
                lStepValue = 1
                sAddInfo = "Analyzing lines: "
                ' The progressor is sized to the input feature count with a step of 1, so it
                ' advances once per input line, whether the line is processed or skipped.
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, pTrackCancel, _
                                       lNumFeat, lStepValue, sTitle, sAddInfo, _
                                       True)


                '*********************************************************************************
                'Create Output Line Feature Class
                '*********************************************************************************

                'Loop on input lines

                pInFCursor = pInFeatureClass.Search(Nothing, True)
                ' Search with True returns a recycling cursor, so pInFeature is the same object
                ' refilled by each NextFeature. Shape and attribute values must be used before the
                ' next call, which is why the geometry is taken with ShapeCopy.
                pInFeature = pInFCursor.NextFeature

                'Create a Feature Buffer
                pOutFFCursor = pOutputFC.Insert(True)
                ' One buffer serves every output run. Any field the loop stops writing would keep
                ' the value left by the previous insert.
                pFBuffer = pOutputFC.CreateFeatureBuffer

                lCounter = 0

                sTmpAct = String.Empty
                sPrevAct = String.Empty

                ' Per feature: the segments are classified, runs are flushed when the class
                ' changes, and the final run is flushed after the segment loop.
                While Not pInFeature Is Nothing

                    'UPDATE THE STEPPROGRESSOR
                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                      EmbeddedResources.GetString(4701)
                    'Check if the user pressed the cancel button
                    bProgOK = pTrackCancel.Continue
                    'Step the progressor in step value (1)
                    pStepProg.Step()

                    ' Cancelling leaves the loop at once. The check after the loop then returns
                    ' Nothing, while the output class created above stays in its workspace.
                    If bProgOK = False Then
                        Exit While
                    End If

                    'With a valid line
                    If pInFeature.Shape Is Nothing Then
                        GoTo skipFeature
                    End If

                    'Work with a copy, so we don't modify the original.
                    pInLineCurve = pInFeature.ShapeCopy

                    'If the line is null then skip the feature
                    If Not (pInLineCurve.Length > 0) Then
                        ' A null shape or a zero-length curve is skipped without writing anything.
                        ' Since the length is positive, at least one segment below has positive
                        ' length, so pOutLineSegC is never empty when the last run is written.
                        GoTo skipFeature
                    End If

                    pInLineGeom = pInLineCurve
                    ' A fresh polyline per feature collects the segments of the current run. Runs
                    ' never cross from one input feature to the next.
                    pOutLineSegC = New ESRI.ArcGIS.Geometry.PolylineClass
                    ' lSegIdx counts only segments of positive length. A leading zero-length
                    ' segment therefore does not become the first segment of the run.
                    lSegIdx = 0
                    'Go through the segments, splitting each time the class changes
                    For z = 0 To pInLineGeom.SegmentCount - 1

                        pInLineSeg = pInLineGeom.Segment(z)
                        ' Zero-length segments are skipped entirely: they add no length, no Z
                        ' values and no class change.
                        If pInLineSeg.Length > 0 Then
                            pFromPoint = pInLineSeg.FromPoint
                            pToPoint = pInLineSeg.ToPoint
                            'Get the data
                            bCharsOK = ZValueProcessing.ET_Get2PZChars(pInLineSeg, dAz, dInc, dSlope, _
                                                  sTmpAct, bPercent, dNodata)

                            ' The first kept segment opens a run. Later segments either extend it,
                            ' when their class string equals sPrevAct, or close it and open a new
                            ' one.
                            If lSegIdx = 0 Then

                                '__________________
                                'First segment
                                '__________________

                                sPrevAct = sTmpAct
                                dPrevAz = dAz
                                dMaxAz = dAz
                                dMinAz = dAz
                                ' The sentinels lie outside any expected elevation, so the first Z
                                ' that is not dNodata replaces them. If both endpoints equal
                                ' dNodata, the sentinels stay until a later segment of the run
                                ' supplies a valid Z.
                                dMax = -10000000009999.0
                                dMin = 9999999999999.0
                                'from Point
                                If pFromPoint.Z <> dNodata Then
                                    If pFromPoint.Z > dMax Then
                                        dMax = pFromPoint.Z
                                    End If
                                    If pFromPoint.Z < dMin Then
                                        dMin = pFromPoint.Z
                                    End If
                                End If
                                'to point 
                                If pToPoint.Z <> dNodata Then
                                    If pToPoint.Z > dMax Then
                                        dMax = pToPoint.Z
                                    End If
                                    If pToPoint.Z < dMin Then
                                        dMin = pToPoint.Z
                                    End If
                                End If

                                ' Example: a first segment 10 long with increment 2 gives dIncSum
                                ' 2, dOLLeng 10, dStartDist 0 and dEndDist 10.
                                dIncSum = dInc
                                dOLLeng = pInLineSeg.Length
                                dStartDist = 0
                                dEndDist = pInLineSeg.Length

                                'Add the segment as is
                                pOutLineSegC.AddSegment(pInLineSeg)

                            ElseIf sPrevAct = sTmpAct Then

                                'same class as previous segment
                                If dAz > dMaxAz Then
                                    dMaxAz = dAz
                                End If
                                If dAz < dMinAz Then
                                    dMinAz = dAz
                                End If

                                'from point
                                If pFromPoint.Z <> dNodata Then
                                    If pFromPoint.Z > dMax Then
                                        dMax = pFromPoint.Z
                                    End If
                                    If pFromPoint.Z < dMin Then
                                        dMin = pFromPoint.Z
                                    End If
                                End If

                                'to point
                                If pToPoint.Z <> dNodata Then
                                    If pToPoint.Z > dMax Then
                                        dMax = pToPoint.Z
                                    End If
                                    If pToPoint.Z < dMin Then
                                        dMin = pToPoint.Z
                                    End If
                                End If

                                'Add the segment to line
                                dIncSum = dIncSum + dInc
                                ' Extending a run adds the segment's increment and length and
                                ' widens the Z and azimuth ranges. Continuing the example, a
                                ' second segment 5 long with increment 1 gives dIncSum 3, dOLLeng
                                ' 15 and dEndDist 15.
                                dOLLeng = dOLLeng + pInLineSeg.Length
                                pOutLineSegC.AddSegment(pInLineSeg)
                                dPrevAz = dAz
                                dEndDist = dEndDist + pInLineSeg.Length

                            Else

                                'The previous line is over

                                '__________________________
                                'New polyline
                                pZAware = pOutLineSegC
                                ' The run geometry is made Z-aware to match the output class,
                                ' which was created with bZ = True. M awareness follows the input
                                ' class.
                                pZAware.ZAware = True
                                pMAware = pOutLineSegC
                                pMAware.MAware = bM
                                'Add Geometry to Feature
                                pFBuffer.Shape = pOutLineSegC

                                'Add valid values for required fields
                                For j = 0 To pListInFields.FieldCount - 1
                                    ' The input attributes are copied onto every run, so each run
                                    ' carries its parent's values. This block is repeated for the
                                    ' last run after the segment loop; any change here must be
                                    ' made in both places.
                                    pListInField = pListInFields.Field(j)
                                    Select Case pListInField.Type
                                        Case esriFieldType.esriFieldTypeGeometry

                                        Case esriFieldType.esriFieldTypeOID
                                            ' The input OID cannot be written to the output's own
                                            ' OID, so it goes into the field named by resource
                                            ' 3967. If that field is absent, the copy is skipped.
                                            lInFLDstField = pListOutFields.FindField(EmbeddedResources.GetString(3967))
                                            If lInFLDstField = -1 Then Continue For
                                            pFBuffer.Value(lInFLDstField) = pInFeature.OID

                                        Case Else
                                            ' Dictionary.Item throws KeyNotFoundException when an
                                            ' input name has no entry in lMapFieldDic. The outer
                                            ' Catch then turns this into a Nothing result for the
                                            ' whole call.
                                            lInFLDstField = pListOutFields.FindField(lMapFieldDic.Item(pListInField.Name))
                                            If lInFLDstField = -1 Then Continue For
                                            ' When the output path kind matches resource 2614,
                                            ' null inputs are replaced through ET_FixNullValues.
                                            ' For other kinds, values are copied as they are,
                                            ' including nulls, but only into editable fields.
                                            If sOutType = EmbeddedResources.GetString(2614) Then
                                                If IsDBNull(pInFeature.Value(j)) Then
                                                    pFBuffer.Value(lInFLDstField) = ET_FixNullValues(pInFeature, j)
                                                Else
                                                    pFBuffer.Value(lInFLDstField) = pInFeature.Value(j)
                                                End If
                                            Else
                                                If pListOutFields.Field(lInFLDstField).Editable = True Then
                                                    pFBuffer.Value(lInFLDstField) = pInFeature.Value(j)
                                                End If
                                            End If
                                    End Select
                                Next

                                'Add Z of the Line
                                pFBuffer.Value(lIncSumField) = dIncSum
                                pFBuffer.Value(lLengthField) = dOLLeng
                                pFBuffer.Value(lZMaxField) = dMax
                                pFBuffer.Value(lZMinField) = dMin
                                ' ZChange is the span between the run's highest and lowest valid
                                ' Z, independent of which end is higher. For example, Z values 100
                                ' and 112 give 12.
                                pFBuffer.Value(lZChangeField) = System.Math.Abs(dMax - dMin)
                                ' The run being closed carries sPrevAct. sTmpAct already holds the
                                ' class of the segment that opens the next run.
                                pFBuffer.Value(lClassField) = sPrevAct
                                pFBuffer.Value(lMaxAzField) = dMaxAz
                                pFBuffer.Value(lMinAzField) = dMinAz
                                ' The slope uses the run's Z extremes over its full length, not
                                ' its endpoint heights. With dMax 112, dMin 100 and length 240,
                                ' the percent slope is 12 / 240 × 100 = 5.
                                pFBuffer.Value(lSlopeField) = ET_GetSlopeFromNumbers(dMax, dMin, dOLLeng, bPercent)
                                ' The distances are cumulative along the input line, counting only
                                ' positive-length segments. With runs of 15 and 8, the second run
                                ' is written with start 15 and end 23.
                                pFBuffer.Value(lStartDistField) = dStartDist
                                pFBuffer.Value(lEndDistField) = dEndDist

                                'Add the line to the feature class
                                pOutFFCursor.InsertFeature(pFBuffer)

                                'Create the point for the line split
                                If bSplitPoints = True Then
                                    'Basic geometry
                                    pZAware = pFromPoint
                                    ' The split point is the from point of the segment that opens
                                    ' the new run, which is the vertex shared with the end of the
                                    ' closed run.
                                    pZAware.ZAware = True
                                    pMAware = pFromPoint
                                    pMAware.MAware = bM
                                    pFPointBuffer.Shape = pFromPoint
                                    pFPointBuffer.Value(lPntZField) = pFromPoint.Z
                                    ' The label depends first on the class being left and then on
                                    ' the class being entered. A run leaving the class of resource
                                    ' 9996 gets the same label as a run entering the class of
                                    ' resource 10005, and the reverse holds. Any other pair gets
                                    ' resource 4901.
                                    If sPrevAct = EmbeddedResources.GetString(9996) Then
                                        pFPointBuffer.Value(lPntClassField) = EmbeddedResources.GetString(127740)
                                    ElseIf sPrevAct = EmbeddedResources.GetString(10005) Then
                                        pFPointBuffer.Value(lPntClassField) = EmbeddedResources.GetString(127753)
                                    ElseIf sTmpAct = EmbeddedResources.GetString(9996) Then
                                        pFPointBuffer.Value(lPntClassField) = EmbeddedResources.GetString(127753)
                                    ElseIf sTmpAct = EmbeddedResources.GetString(10005) Then
                                        pFPointBuffer.Value(lPntClassField) = EmbeddedResources.GetString(127740)
                                    Else
                                        pFPointBuffer.Value(lPntClassField) = EmbeddedResources.GetString(4901)
                                    End If
                                    ' dEndDist has not yet been advanced for the current segment,
                                    ' so it still holds the distance of the boundary vertex. In
                                    ' the example above, it is 15.
                                    pFPointBuffer.Value(lPntDistField) = dEndDist
                                    pOutPtFCursor.InsertFeature(pFPointBuffer)

                                End If

                                ' The new run is seeded exactly like the first-segment branch,
                                ' starting from the segment that caused the split.
                                pOutLineSegC = New ESRI.ArcGIS.Geometry.PolylineClass
                                sPrevAct = sTmpAct
                                dPrevAz = dAz
                                dMaxAz = dAz
                                dMinAz = dAz
                                dMax = -10000000009999.0
                                dMin = 9999999999999.0
                                If pFromPoint.Z <> dNodata Then
                                    If pFromPoint.Z > dMax Then
                                        dMax = pFromPoint.Z
                                    End If
                                    If pFromPoint.Z < dMin Then
                                        dMin = pFromPoint.Z
                                    End If
                                End If
                                If pToPoint.Z <> dNodata Then
                                    If pToPoint.Z > dMax Then
                                        dMax = pToPoint.Z
                                    End If
                                    If pToPoint.Z < dMin Then
                                        dMin = pToPoint.Z
                                    End If
                                End If

                                dIncSum = dInc
                                dOLLeng = pInLineSeg.Length
                                ' The new run starts where the closed run ended, so consecutive
                                ' runs tile the line's length with no gap.
                                dStartDist = dEndDist
                                dEndDist = dEndDist + pInLineSeg.Length

                                'Add the segment as is
                                pOutLineSegC.AddSegment(pInLineSeg)

                            End If

                            ' The counter advances only for kept segments, which keeps the
                            ' first-segment branch tied to the first positive-length segment.
                            lSegIdx = lSegIdx + 1

                        End If

                    Next

                    'Last line of the feature
                    pZAware = pOutLineSegC
                    ' The run still open when the segments end has no class change to trigger it,
                    ' so it is written here. It gets no split point, because no boundary follows
                    ' it.
                    pZAware.ZAware = True
                    pMAware = pOutLineSegC
                    pMAware.MAware = bM
                    'Add Geometry to Feature
                    pFBuffer.Shape = pOutLineSegC

                    'Add valid values for required fields
                    For j = 0 To pListInFields.FieldCount - 1
                        ' This mirrors the copy used when a run closes mid-line, including the OID
                        ' field, the dictionary lookup and the null rules that depend on the path
                        ' kind.
                        pListInField = pListInFields.Field(j)
                        Select Case pListInField.Type
                            Case esriFieldType.esriFieldTypeGeometry

                            Case esriFieldType.esriFieldTypeOID
                                lInFLDstField = pListOutFields.FindField(EmbeddedResources.GetString(3967))
                                If lInFLDstField = -1 Then Continue For
                                pFBuffer.Value(lInFLDstField) = pInFeature.OID

                            Case Else
                                lInFLDstField = pListOutFields.FindField(lMapFieldDic.Item(pListInField.Name))
                                If lInFLDstField = -1 Then Continue For
                                If sOutType = EmbeddedResources.GetString(2614) Then
                                    If IsDBNull(pInFeature.Value(j)) Then
                                        pFBuffer.Value(lInFLDstField) = ET_FixNullValues(pInFeature, j)
                                    Else
                                        pFBuffer.Value(lInFLDstField) = pInFeature.Value(j)
                                    End If
                                Else
                                    If pListOutFields.Field(lInFLDstField).Editable = True Then
                                        pFBuffer.Value(lInFLDstField) = pInFeature.Value(j)
                                    End If
                                End If
                        End Select
                    Next

                    'Add Z of the Line
                    pFBuffer.Value(lIncSumField) = dIncSum
                    ' Same field set as for a mid-line run. The values are those accumulated since
                    ' the last split, or since the first segment if the line never split.
                    pFBuffer.Value(lLengthField) = dOLLeng
                    pFBuffer.Value(lZMaxField) = dMax
                    pFBuffer.Value(lZMinField) = dMin
                    pFBuffer.Value(lZChangeField) = System.Math.Abs(dMax - dMin)
                    pFBuffer.Value(lClassField) = sPrevAct
                    pFBuffer.Value(lMaxAzField) = dMaxAz
                    pFBuffer.Value(lMinAzField) = dMinAz
                    pFBuffer.Value(lSlopeField) = ET_GetSlopeFromNumbers(dMax, dMin, dOLLeng, bPercent)
                    pFBuffer.Value(lStartDistField) = dStartDist
                    pFBuffer.Value(lEndDistField) = dEndDist

                    'Add the line to the feature class
                    pOutFFCursor.InsertFeature(pFBuffer)

skipFeature:
                    ' The counter also advances for skipped features, so the progress message
                    ' counts input features read, not features written.
                    lCounter = lCounter + 1
                    pInFeature = pInFCursor.NextFeature

                End While

                ' Nothing signals cancellation to the caller even though some runs may already be
                ' inserted.
                If bProgOK = False Then
                    sMessage = "User stopped function"
                    LogFile.ET_WriteLogEntry("User stopped function", EmbeddedResources.GetString(127555), False)
                    ET_SplitPolylinesZBySlope = Nothing
                    Exit Function
                End If

                ' The output is returned only after the loop ends on its own, so every input
                ' feature has been visited.
                ET_SplitPolylinesZBySlope = pOutputFC
                Exit Function

            Catch ex As Exception
                ' Any exception inside the Try, including a missing field-map key or a failed
                ' insert, is logged here and ends with Nothing.
                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                EmbeddedResources.GetString(127555), False)
                ET_SplitPolylinesZBySlope = Nothing
                Exit Function
            Finally
                'Release the cursors
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                ' Finally runs on every exit path, including the early Exit Function returns, so
                ' cursors, buffers and the progressor are released however the function ends.
                ArcGisHelpers.ET_ReleaseObject(pOutFFCursor)
                ArcGisHelpers.ET_ReleaseObject(pFBuffer)
                ArcGisHelpers.ET_ReleaseObject(pOutPtFCursor)
                ArcGisHelpers.ET_ReleaseObject(pFPointBuffer)
                'Release the progressor and set the progressor position to 0
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, pTrackCancel)

            End Try

        End Function

        ''' <summary>
        ''' Builds two 3D points, dLen apart in X with Z values dMax and dMin, and derives a slope
        ''' from them. In percent mode this is the Z span over dLen × 100. Otherwise it is the
        ''' absolute inclination of the difference vector, converted from radians to degrees. Any
        ''' exception yields 0. Callers in this module pass a length summed from positive-length
        ''' segments.
        ''' </summary>
        Public Function ET_GetSlopeFromNumbers(dMax As Double, dMin As Double, dLen As Double, bPercent As Boolean) As Double

            Dim DeltaZ As Double
            Dim dSlope As Double

            Try
                'Build the two points
                Dim pPtFrom As IPoint
                pPtFrom = New PointClass
                pPtFrom.PutCoords(0, 0)
                pPtFrom.Z = dMax

                Dim pPtTo As IPoint
                pPtTo = New PointClass
                pPtTo.PutCoords(dLen, 0)
                pPtTo.Z = dMin

                ' The order of dMax and dMin does not matter, because both modes take an absolute
                ' value.
                DeltaZ = System.Math.Abs(pPtFrom.Z - pPtTo.Z)

                'Get the slope
                Dim v3DVector As IVector3D
                v3DVector = New Vector3DClass
                ' The vector runs from the higher point to the lower one. For dLen 200 with Z
                ' values 110 and 100, it is (200, 0, -10).
                v3DVector.ConstructDifference(pPtTo, pPtFrom)

                If bPercent Then
                    ' Example: a span of 10 over 200 gives 10 / 200 × 100 = 5 percent.
                    dSlope = DeltaZ / dLen * 100
                Else
                    ' For the vector (200, 0, -10), the inclination is atan(-10 / 200) ≈ -0.04996
                    ' radians. Multiplying by 360 / (2π) and taking the absolute value gives about
                    ' 2.86 degrees.
                    dSlope = v3DVector.Inclination
                    dSlope = System.Math.Abs((dSlope * 360) / (2 * System.Math.PI))
                End If

                ET_GetSlopeFromNumbers = dSlope

            Catch ex As Exception
                ET_GetSlopeFromNumbers = 0
            End Try

        End Function

        ''' <summary>
        ''' Gives callers a non-null substitute for a null field. Field types whose enumeration
        ''' value lies below the string type get 0, strings get String.Empty, and dates get the
        ''' current time. Any other type, or a non-null value, is returned as read, so a null blob
        ''' or GUID comes back as DBNull.
        ''' </summary>
        Public Function ET_FixNullValues(pFeature As IFeature, i As Integer) As Object
            'Return a proper value when the field is null.
            'All numbers: 0
            'String: String.Empty
            'date: Date.Now
            'Other types keep their value

            If IsDBNull(pFeature.Value(i)) Then
                Select Case pFeature.Fields.Field(i).Type
                    ' This relies on the order of esriFieldType, in which small integer, integer,
                    ' single and double precede the string type.
                    Case Is < esriFieldType.esriFieldTypeString
                        Return 0
                    Case esriFieldType.esriFieldTypeString
                        Return String.Empty
                    Case esriFieldType.esriFieldTypeDate
                        Return DateTime.Now
                End Select
            End If

            Return pFeature.Value(i)

        End Function

        ''' <summary>
        ''' Builds one sight line per observer-target pair, samples each on the TIN, and tests each
        ''' with ETS_Point2PointVis. It writes one point per distinct target XY with the number of
        ''' observers that see it. Returns Nothing on failure or cancel.
        ''' </summary>
        Public Function ET_VisibilityEsriTin(pInTin As ITin, _
                                             pObsFC As IFeatureClass, _
                                             pTargetFC As IFeatureClass, _
                                             sOutFName As String, _
                                             sOfAField As String, _
                                             sOfBField As String, _
                                             bCurv As Boolean, _
                                             Optional dRefraction As Double = 0.0, _
                                             Optional dRadio As Double = 1.0) As IFeatureClass
            '*********************************************************************************
            'Purpose: Count for every target point how many observers can see it
            'on the surface of a TIN.
            'Notes: the target and observer feature classes must agree in spatial reference.
            'Polygon and polyline targets are converted to points.
            '*********************************************************************************
            Dim bProgOK As Boolean, bVis As Boolean
            Dim sKey As String
            Dim dOffA As Double, dOffB As Double
            Dim lNumFeat As Integer
            Dim pVisDic As Object
            Dim lIdx As Integer, lOutField As Integer, lCounter As Integer, lOID As Integer, lVisField As Integer
            Dim pInFCursor As IFeatureCursor
            Dim pInFeature As IFeature
            Dim pListInField As IField
            Dim pListInFields As IFields
            Dim pOutFBuffer As IFeatureBuffer
            Dim pOutFCursor As IFeatureCursor
            Dim pLinesFC As IFeatureClass, pPointsFC As IFeatureClass, pOutputFC As IFeatureClass
            Dim pLine As IPolyline
            Dim pTarPnt As IPoint
            'Progress dialog variables
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTargetPFC As IFeatureClass
            Dim pTrackCancel As ITrackCancel = Nothing

            pOutFBuffer = Nothing
            pOutFCursor = Nothing
            pInFCursor = Nothing

            Try
                Dim sTmpFCName As String
                Dim pDoneDic As Object
                Dim sEtGo As String
                Dim lOffAField As Integer, lOffBField As Integer
                Dim lMapFieldDic As Dictionary(Of String, String)
                Dim lStepValue As Integer, lOIDField As Integer
                Dim pFcDs As IGeoDataset
                Dim pFLSRef As ISpatialReference2
                Dim sAddInfo As String, sOutType As String, sTitle As String

                'Initialize some stuff
                sAddInfo = EmbeddedResources.GetString(127764)
                sEtGo = EmbeddedResources.GetString(127807)
                sTitle = EmbeddedResources.GetString(127850)

                'Convert polygon or polyline targets to points
                If ArcGisHelpers.ET_GetShapeType(pTargetFC) = EmbeddedResources.GetString(3015) Then
                    ' Both shape-type resources (3015, and 3030, which is also the geometry type
                    ' this module passes when it creates line classes) are turned into vertex
                    ' points. The point class is built from sOutFName through
                    ' ET_PolygonToPointBasic with no field copied.
                    pTargetPFC = ET_PolygonToPointBasic(pTargetFC, sOutFName, sEtGo, _
                                    EmbeddedResources.GetString(3006), sTitle, sAddInfo, "")
                ElseIf ArcGisHelpers.ET_GetShapeType(pTargetFC) = EmbeddedResources.GetString(3030) Then
                    pTargetPFC = ET_PolygonToPointBasic(pTargetFC, sOutFName, sEtGo, _
                                    EmbeddedResources.GetString(3006), sTitle, sAddInfo, "")
                Else
                    ' Any other shape type is used as it is and is expected to hold points.
                    pTargetPFC = pTargetFC
                End If

                ' The path kind is read here but is not used further down in this function.
                sOutType = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                '***************************************************
                '1.- For every observer and target create a straight line
                '***************************************************

                pLinesFC = ETS_PointsToLines(pObsFC, pTargetPFC, sOutFName, _
                   sOfAField, sOfBField, EmbeddedResources.GetString(3006))

                ' ETS_PointsToLines returns Nothing for mismatched spatial references, an empty
                ' observer class or a failure. In each case the function stops here.
                If pLinesFC Is Nothing Then
                    ET_VisibilityEsriTin = Nothing
                    Exit Function
                End If

                '***********************************************
                '2.- Create the points along the lines on the surface
                '***********************************************

                sTmpFCName = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' The external sampler converts each sight line into geometry that follows the TIN
                ' surface, under a GUID temporary name. The lines class is deleted right after the
                ' call, whether or not the sampling succeeded.
                pPointsFC = ConversionFlags.ET_PolylinesToPoints(pLinesFC, pInTin, sTmpFCName, _
                   False, sTitle)
                'Delete the lines
                WorkspaceTypeResolver.ET_DeleteFC(pLinesFC)

                If pPointsFC Is Nothing Then
                    ET_VisibilityEsriTin = Nothing
                    Exit Function
                End If

                pFcDs = pPointsFC
                pFLSRef = pFcDs.SpatialReference
                lMapFieldDic = New Dictionary(Of String, String)
                ' Two late-bound lookup objects are created from the resource ProgID. pVisDic
                ' accumulates a visible count per target key; pDoneDic records which keys already
                ' have an output point.
                pVisDic = CreateObject(EmbeddedResources.GetString(126562))
                pDoneDic = CreateObject(EmbeddedResources.GetString(126562))
                ' The output copies the sampled class's schema as resource 3047 geometry, with Z
                ' on and M off. lMapFieldDic maps each sampled-class field name to its output name
                ' for the final copy.
                pOutputFC = FieldConverter.ET_CreateFeatureClassByTemplate(pPointsFC, sOutFName, _
                                       EmbeddedResources.GetString(3047), _
                                       EmbeddedResources.GetString(9310), _
                                       lMapFieldDic, pFLSRef, True, False)

                ' The offset and OID indexes are looked up in the output class but used to read
                ' features of pPointsFC. This depends on the template copy keeping the same field
                ' positions. The field names are those that ETS_PointsToLines added and copied.
                lOffAField = pOutputFC.FindField(EmbeddedResources.GetString(127919))
                lOffBField = pOutputFC.FindField(EmbeddedResources.GetString(127940))
                lOIDField = pOutputFC.FindField(EmbeddedResources.GetString(3967))

                lNumFeat = pPointsFC.FeatureCount(Nothing)
                ' ET_GetStep thins the progress updates. The message, cancel check and step run
                ' only when lCounter is a multiple of lStepValue, so cancellation is noticed at
                ' most once per step.
                lStepValue = ArcGisHelpers.ET_GetStep(lNumFeat)
                sAddInfo = EmbeddedResources.GetString(127961)
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, pTrackCancel, _
                                       lNumFeat, lStepValue, sTitle, sAddInfo, True)

                '************************************************
                '3.- Check the visibility of every line and count it at its target
                '************************************************

                pInFCursor = pPointsFC.Search(Nothing, False)
                pInFeature = pInFCursor.NextFeature
                lCounter = 0
                While Not pInFeature Is Nothing

                    If lCounter Mod lStepValue = 0 Then
                        'UPDATE THE STEPPROGRESSOR
                        pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                          EmbeddedResources.GetString(4701)
                        bProgOK = pTrackCancel.Continue
                        pStepProg.Step()
                        If bProgOK = False Then
                            Exit While
                        End If
                    End If

                    ' Each feature is read as a polyline whose ToPoint is the target. All sight
                    ' lines that end at the same XY share one key.
                    pLine = pInFeature.Shape
                    pTarPnt = pLine.ToPoint
                    sKey = pTarPnt.X & EmbeddedResources.GetString(3391) & pTarPnt.Y
                    ' CDbl throws on a null offset, which sends the whole call to the Catch.
                    ' Offsets written by ETS_PointsToLines are 0 when no source field was named.
                    dOffA = CDbl(pInFeature.Value(lOffAField))
                    dOffB = CDbl(pInFeature.Value(lOffBField))
                    lOID = CInt(pInFeature.Value(lOIDField))
                    ' The line's spatial reference is passed so that EarthCurv2 can scale the
                    ' Earth radius to the coordinate unit.
                    bVis = ETS_Point2PointVis(pFLSRef, pLine, dOffA, dOffB, bCurv, dRefraction, dRadio)
                    If bVis Then
                        lIdx = 1
                    Else
                        lIdx = 0
                    End If

                    ' The Get call works as a presence test. An existing key gains 0 or 1, and a
                    ' new key is inserted with 0 or 1. With three observers, of which two see a
                    ' target, the target's key ends at 2.
                    If CallByName(pVisDic, EmbeddedResources.GetString(126603), CallType.Get, sKey) Then
                        pVisDic(sKey) = pVisDic(sKey) + lIdx
                    Else
                        CallByName(pVisDic, EmbeddedResources.GetString(78411), CallType.Method, sKey, lIdx)
                    End If

                    lCounter = lCounter + 1
                    pInFeature = pInFCursor.NextFeature
                End While

                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(9347), EmbeddedResources.GetString(127990), False)
                    ET_VisibilityEsriTin = Nothing
                    Exit Function
                End If

                ' The progressor is rebuilt for the second pass with a step of 1, so that pass
                ' checks for cancel on every feature.
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, pTrackCancel)
                sAddInfo = EmbeddedResources.GetString(128013)
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, pTrackCancel, _
                                       lNumFeat, 1, sTitle, sAddInfo, True)

                '************************************************
                '4.- Create one output point for every target with its count
                '************************************************

                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(66310), EmbeddedResources.GetString(3978), 5, 0, EmbeddedResources.GetString(7431), 0)
                ' The count field is added to the output after the first pass, so it exists before
                ' any output point is inserted.
                lVisField = pOutputFC.FindField(EmbeddedResources.GetString(66310))
                pListInFields = pPointsFC.Fields
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                ' A second cursor over the same sampled features is needed, because the counts are
                ' complete only after the first pass.
                pInFCursor = pPointsFC.Search(Nothing, False)
                pInFeature = pInFCursor.NextFeature
                pOutFCursor = pOutputFC.Insert(True)
                pOutFBuffer = pOutputFC.CreateFeatureBuffer
                lCounter = 0
                While Not pInFeature Is Nothing

                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                      EmbeddedResources.GetString(4701)
                    bProgOK = pTrackCancel.Continue
                    pStepProg.Step()
                    If bProgOK = False Then
                        Exit While
                    End If

                    pLine = pInFeature.Shape
                    pTarPnt = pLine.ToPoint
                    sKey = pTarPnt.X & EmbeddedResources.GetString(3391) & pTarPnt.Y
                    lOID = CInt(pInFeature.Value(lOIDField))

                    ' Only the first sight line reaching a given key produces an output point. Its
                    ' attributes, and therefore the attributes of one observer-target pair, stand
                    ' for the whole target.
                    If Not CallByName(pDoneDic, EmbeddedResources.GetString(126603), CallType.Get, sKey) Then
                        pOutFBuffer.Shape = pTarPnt
                        ' The count written is the total over all observers for this key, as
                        ' finished by the first pass.
                        pOutFBuffer.Value(lVisField) = pVisDic(sKey)
                        CallByName(pDoneDic, EmbeddedResources.GetString(78411), CallType.Method, sKey, 1)

                        lIdx = 0
                        For lIdx = 0 To pListInFields.FieldCount - 1
                            pListInField = pListInFields.Field(lIdx)
                            Select Case pListInField.Type
                                Case esriFieldType.esriFieldTypeGeometry

                                Case esriFieldType.esriFieldTypeOID

                                Case Else
                                    ' Geometry and OID are skipped because the output has its own.
                                    ' Null values are always replaced through ET_FixNullValues,
                                    ' whatever the path kind.
                                    lOutField = pOutputFC.FindField(lMapFieldDic.Item(pListInField.Name))
                                    If lOutField = -1 Then Continue For
                                    If IsDBNull(pInFeature.Value(lIdx)) Then
                                        pOutFBuffer.Value(lOutField) = ET_FixNullValues(pInFeature, lIdx)
                                    Else
                                        pOutFBuffer.Value(lOutField) = pInFeature.Value(lIdx)
                                    End If
                            End Select
                        Next

                        pOutFCursor.InsertFeature(pOutFBuffer)
                    End If

                    lCounter = lCounter + 1
                    pInFeature = pInFCursor.NextFeature
                End While

                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(9347), EmbeddedResources.GetString(127990), False)
                    ET_VisibilityEsriTin = Nothing
                    Exit Function
                End If

                ' The field named sOfAField is removed from the result. ET_DeleteField ignores a
                ' name that is not present.
                ET_DeleteField(pOutputFC, sOfAField)
                If Not pPointsFC Is Nothing Then
                    ' The sampled class was only an intermediate, so it is deleted once the counts
                    ' and attributes have been copied out.
                    WorkspaceTypeResolver.ET_DeleteFC(pPointsFC)
                End If

                ET_VisibilityEsriTin = pOutputFC

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                EmbeddedResources.GetString(127990), False)
                ET_VisibilityEsriTin = Nothing
                Exit Function

            Finally
                ArcGisHelpers.ET_ReleaseObject(pOutFCursor)
                ArcGisHelpers.ET_ReleaseObject(pOutFBuffer)
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Runs the same four stages as ET_VisibilityEsriTin, but the surface is a TIN stored as a
        ''' feature class and is sampled through ConversionFlags.ET_PolylinesToPointsETTin. Unlike
        ''' the ITin version, both passes update the progressor and check for cancel on every
        ''' feature.
        ''' </summary>
        Public Function ET_VisibilityETTin(pInTin As IFeatureClass, _
                                            pObsFC As IFeatureClass, _
                                            pTargetFC As IFeatureClass, _
                                            sOutFName As String, _
                                            sOfAField As String, _
                                            sOfBField As String, _
                                            bCurv As Boolean, _
                                            Optional dRefraction As Double = 0.0, _
                                            Optional dRadio As Double = 1.0) As IFeatureClass
            '*********************************************************************************
            'Purpose: Count for every target point how many observers can see it
            'on the surface of a TIN stored as a feature class.
            'Notes: the target and observer feature classes must agree in spatial reference.
            'Polygon and polyline targets are converted to points.
            '*********************************************************************************
            Dim bProgOK As Boolean, bVis As Boolean
            Dim sKey As String
            Dim dOffA As Double, dOffB As Double
            Dim lNumFeat As Integer
            Dim pVisDic As Object
            Dim lIdx As Integer, lOutField As Integer, lCounter As Integer, lOID As Integer, lVisField As Integer
            Dim pInFCursor As IFeatureCursor
            Dim pInFeature As IFeature
            Dim pListInField As IField
            Dim pListInFields As IFields
            Dim pOutFBuffer As IFeatureBuffer
            Dim pOutFCursor As IFeatureCursor
            Dim pLinesFC As IFeatureClass, pPointsFC As IFeatureClass, pOutputFC As IFeatureClass
            Dim pLine As IPolyline
            Dim pTarPnt As IPoint
            'Progress dialog variables
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTargetPFC As IFeatureClass
            Dim pTrackCancel As ITrackCancel = Nothing

            pOutFBuffer = Nothing
            pOutFCursor = Nothing
            pInFCursor = Nothing

            Try
                Dim sTmpFCName As String
                Dim pDoneDic As Object
                Dim sEtGo As String
                Dim lOffAField As Integer, lOffBField As Integer
                Dim lMapFieldDic As Dictionary(Of String, String)
                Dim lOIDField As Integer
                Dim pFcDs As IGeoDataset
                Dim pFLSRef As ISpatialReference2
                Dim sAddInfo As String, sOutType As String, sTitle As String

                'Initialize some stuff
                sAddInfo = EmbeddedResources.GetString(127764)
                sEtGo = EmbeddedResources.GetString(127807)
                sTitle = EmbeddedResources.GetString(127850)

                'Convert polygon or polyline targets to points
                If ArcGisHelpers.ET_GetShapeType(pTargetFC) = EmbeddedResources.GetString(3015) Then
                    pTargetPFC = ET_PolygonToPointBasic(pTargetFC, sOutFName, sEtGo, _
                                    EmbeddedResources.GetString(3006), sTitle, sAddInfo, "")
                ElseIf ArcGisHelpers.ET_GetShapeType(pTargetFC) = EmbeddedResources.GetString(3030) Then
                    pTargetPFC = ET_PolygonToPointBasic(pTargetFC, sOutFName, sEtGo, _
                                    EmbeddedResources.GetString(3006), sTitle, sAddInfo, "")
                Else
                    pTargetPFC = pTargetFC
                End If

                sOutType = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                '***************************************************
                '1.- For every observer and target create a straight line
                '***************************************************

                pLinesFC = ETS_PointsToLines(pObsFC, pTargetPFC, sOutFName, _
                   sOfAField, sOfBField, EmbeddedResources.GetString(3006))
                If pLinesFC Is Nothing Then
                    ET_VisibilityETTin = Nothing
                    Exit Function
                End If

                '***********************************************
                '2.- Create the points along the lines on the surface
                '***********************************************

                sTmpFCName = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' The ETTin sampler takes the TIN feature class directly. The rest of the
                ' pipeline, including deleting the lines class, is unchanged.
                pPointsFC = ConversionFlags.ET_PolylinesToPointsETTin(pLinesFC, pInTin, sTmpFCName, _
                   False, sTitle)
                'Delete the lines
                WorkspaceTypeResolver.ET_DeleteFC(pLinesFC)

                If pPointsFC Is Nothing Then
                    ET_VisibilityETTin = Nothing
                    Exit Function
                End If

                pFcDs = pPointsFC
                pFLSRef = pFcDs.SpatialReference
                lMapFieldDic = New Dictionary(Of String, String)
                pVisDic = CreateObject(EmbeddedResources.GetString(126562))
                pDoneDic = CreateObject(EmbeddedResources.GetString(126562))
                pOutputFC = FieldConverter.ET_CreateFeatureClassByTemplate(pPointsFC, sOutFName, _
                                       EmbeddedResources.GetString(3047), _
                                       EmbeddedResources.GetString(9310), _
                                       lMapFieldDic, pFLSRef, True, False)

                lOffAField = pOutputFC.FindField(EmbeddedResources.GetString(127919))
                lOffBField = pOutputFC.FindField(EmbeddedResources.GetString(127940))
                lOIDField = pOutputFC.FindField(EmbeddedResources.GetString(3967))

                lNumFeat = pPointsFC.FeatureCount(Nothing)
                sAddInfo = EmbeddedResources.GetString(127961)
                ' A step of 1 makes the first pass check for cancel on every sight line.
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, pTrackCancel, _
                                       lNumFeat, 1, sTitle, sAddInfo, True)

                '************************************************
                '3.- Check the visibility of every line and count it at its target
                '************************************************

                pInFCursor = pPointsFC.Search(Nothing, False)
                pInFeature = pInFCursor.NextFeature
                lCounter = 0
                While Not pInFeature Is Nothing

                    'UPDATE THE STEPPROGRESSOR
                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                      EmbeddedResources.GetString(4701)
                    bProgOK = pTrackCancel.Continue
                    pStepProg.Step()
                    If bProgOK = False Then
                        Exit While
                    End If

                    pLine = pInFeature.Shape
                    pTarPnt = pLine.ToPoint
                    sKey = pTarPnt.X & EmbeddedResources.GetString(3391) & pTarPnt.Y
                    dOffA = CDbl(pInFeature.Value(lOffAField))
                    dOffB = CDbl(pInFeature.Value(lOffBField))
                    lOID = CInt(pInFeature.Value(lOIDField))
                    bVis = ETS_Point2PointVis(pFLSRef, pLine, dOffA, dOffB, bCurv, dRefraction, dRadio)
                    If bVis Then
                        lIdx = 1
                    Else
                        lIdx = 0
                    End If

                    ' The counts accumulate per target XY key exactly as in the ITin version: 0 or
                    ' 1 per observer, summed.
                    If CallByName(pVisDic, EmbeddedResources.GetString(126603), CallType.Get, sKey) Then
                        pVisDic(sKey) = pVisDic(sKey) + lIdx
                    Else
                        CallByName(pVisDic, EmbeddedResources.GetString(78411), CallType.Method, sKey, lIdx)
                    End If

                    lCounter = lCounter + 1
                    pInFeature = pInFCursor.NextFeature
                End While

                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(9347), EmbeddedResources.GetString(127990), False)
                    ET_VisibilityETTin = Nothing
                    Exit Function
                End If

                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, pTrackCancel)
                ' The second pass reuses the first pass's message text, since sAddInfo is not
                ' reassigned in this version.
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, pTrackCancel, _
                                       lNumFeat, 1, sTitle, sAddInfo, True)

                '************************************************
                '4.- Create one output point for every target with its count
                '************************************************

                WorkspaceTypeResolver.ET_AddField(pOutputFC, EmbeddedResources.GetString(66310), EmbeddedResources.GetString(3978), 5, 0, EmbeddedResources.GetString(7431), 0)
                lVisField = pOutputFC.FindField(EmbeddedResources.GetString(66310))
                pListInFields = pPointsFC.Fields
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                pInFCursor = pPointsFC.Search(Nothing, False)
                pInFeature = pInFCursor.NextFeature
                pOutFCursor = pOutputFC.Insert(True)
                pOutFBuffer = pOutputFC.CreateFeatureBuffer
                lCounter = 0
                While Not pInFeature Is Nothing

                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                      EmbeddedResources.GetString(4701)
                    bProgOK = pTrackCancel.Continue
                    pStepProg.Step()
                    If bProgOK = False Then
                        Exit While
                    End If

                    pLine = pInFeature.Shape
                    pTarPnt = pLine.ToPoint
                    sKey = pTarPnt.X & EmbeddedResources.GetString(3391) & pTarPnt.Y
                    lOID = CInt(pInFeature.Value(lOIDField))

                    ' One output point per distinct target key, carrying the attributes of the
                    ' first sight line found for it.
                    If Not CallByName(pDoneDic, EmbeddedResources.GetString(126603), CallType.Get, sKey) Then
                        pOutFBuffer.Shape = pTarPnt
                        pOutFBuffer.Value(lVisField) = pVisDic(sKey)
                        CallByName(pDoneDic, EmbeddedResources.GetString(78411), CallType.Method, sKey, 1)

                        lIdx = 0
                        For lIdx = 0 To pListInFields.FieldCount - 1
                            pListInField = pListInFields.Field(lIdx)
                            Select Case pListInField.Type
                                Case esriFieldType.esriFieldTypeGeometry

                                Case esriFieldType.esriFieldTypeOID

                                Case Else
                                    lOutField = pOutputFC.FindField(lMapFieldDic.Item(pListInField.Name))
                                    If lOutField = -1 Then Continue For
                                    If IsDBNull(pInFeature.Value(lIdx)) Then
                                        pOutFBuffer.Value(lOutField) = ET_FixNullValues(pInFeature, lIdx)
                                    Else
                                        pOutFBuffer.Value(lOutField) = pInFeature.Value(lIdx)
                                    End If
                            End Select
                        Next

                        pOutFCursor.InsertFeature(pOutFBuffer)
                    End If

                    lCounter = lCounter + 1
                    pInFeature = pInFCursor.NextFeature
                End While

                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(9347), EmbeddedResources.GetString(127990), False)
                    ET_VisibilityETTin = Nothing
                    Exit Function
                End If

                ' The sOfAField column is dropped and the intermediate sampled class is deleted
                ' before the result is returned.
                ET_DeleteField(pOutputFC, sOfAField)
                If Not pPointsFC Is Nothing Then
                    WorkspaceTypeResolver.ET_DeleteFC(pPointsFC)
                End If

                ET_VisibilityETTin = pOutputFC

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                EmbeddedResources.GetString(127990), False)
                ET_VisibilityETTin = Nothing
                Exit Function

            Finally
                ArcGisHelpers.ET_ReleaseObject(pOutFCursor)
                ArcGisHelpers.ET_ReleaseObject(pOutFBuffer)
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, pTrackCancel)
            End Try
        End Function


        ''' <summary>
        ''' Treats the first vertex as the observer's eye at its Z plus dOffsetA, and the last as
        ''' the target at its Z minus curvature plus dOffsetB. The target is visible when no vertex,
        ''' after subtracting curvature, rises above the straight sight line. This is checked by
        ''' comparing the slope from the eye to each vertex with the slope from the eye to the
        ''' target. A zero-length line or any exception returns False.
        ''' </summary>
        Public Function ETS_Point2PointVis(pSRef As ISpatialReference2, _
                                            pPl As IPolyline, _
                                            dOffsetA As Double, _
                                            dOffsetB As Double, _
                                            bCurv As Boolean, _
                                            Optional dRefraction As Double = 0.0, _
                                            Optional dRadio As Double = 1.0) As Boolean
            '*********************************************************************************
            ' Purpose: check if a line of sight between two points is above the ground,
            ' optionally considering the Earth's curvature.
            'Assumptions: Inputs are projected.
            'Parameters: pSRef: Spatial reference of the line
            'pPl: polyline with the points along the surface, the first point being A
            'and the to point being B.
            ' dOffsetA offset for point A
            ' dOffsetB offset for point B
            'bCurv boolean indicating if curvature is considered in the computations or ignored.
            'Returns: boolean indicating if point is visible from the other.
            '*********************************************************************************

            Dim pPtColl As IPointCollection
            Dim pFrPt As IPoint
            Dim pToPt As IPoint
            Dim pToPtTr As IPoint
            Dim pToPtCl As IPoint
            Dim dInfl As Double
            Dim dSlop2ptIn As Double, dSlop2ptFin As Double
            Dim dTargOff As Double
            Dim dTargZ As Double
            Dim dLen As Double
            Dim dCurv As Double
            Dim dTestSlope As Double
            Dim lCounter As Integer

            Try

                'Get the points of the line
                pPtColl = pPl
                'Get the observer point
                pFrPt = pPtColl.Point(0)

                ' Observer eye height. With a ground Z of 100 and dOffsetA 2, dInfl is 102.
                dInfl = pFrPt.Z + dOffsetA
                dSlop2ptIn = 0.0
                pToPt = pPl.ToPoint
                'Get the length of the polyline connecting the points
                dLen = pPl.Length

                ' Without a length no slope can be formed, so coincident points are reported as
                ' not visible.
                If dLen = 0 Then
                    Return False
                End If

                'Get the curvature at the target
                If bCurv = True Then
                    ' The curvature drop at the target uses the full line length, in the units of
                    ' pSRef.
                    dCurv = EarthCurv2(pSRef, dLen, dRefraction, dRadio)
                Else
                    dCurv = 0.0
                End If

                dTargOff = pToPt.Z
                dTargOff = dTargOff - dCurv
                dTargZ = dTargOff + dOffsetB
                ' Example: a target ground Z of 90 with dOffsetB 1 and no curvature over 1000
                ' gives (91 - 102) / 1000 = -0.011.
                dSlop2ptFin = (dTargZ - dInfl) / dLen

                pToPtTr = New PointClass
                pToPtTr.PutCoords(pFrPt.X, pFrPt.Y)
                pToPtTr.Z = 1

                'Compare the slope to the target with the slope to every point in between
                For lCounter = 1 To pPtColl.PointCount - 1

                    ' The loop starts at the second vertex and includes the last one, so the
                    ' target's own ground point is tested too.
                    pToPtCl = pPtColl.Point(lCounter)
                    ' The distance from the observer to this vertex comes from
                    ' GeometryTools.ET_SegmntInX. It is used both as the horizontal run for the
                    ' slope and as the distance for the curvature drop.
                    dLen = GeometryTools.ET_SegmntInX(pPl, pToPtCl, esriSegmentExtension.esriNoExtension, False, EmbeddedResources.GetString(128032))
                    dTargOff = pToPtCl.Z
                    If bCurv = True Then
                        dCurv = EarthCurv2(pSRef, dLen, dRefraction, dRadio)
                    Else
                        dCurv = 0.0
                    End If

                    dTargOff = dTargOff - dCurv
                    ' A vertex at distance 0 gets slope 0. It blocks only when the sight line to
                    ' the target descends.
                    If dLen = 0 Then
                        dTestSlope = 0
                    Else
                        dTestSlope = (dTargOff - dInfl) / dLen
                    End If

                    ' The comparison is strict, so terrain that exactly touches the sight line
                    ' does not block it. Continuing the example, a vertex at 400 with Z 99 gives
                    ' (99 - 102) / 400 = -0.0075, which is above -0.011, so the target is hidden.
                    ' The target's own ground slope of -0.012 does not block when dOffsetB is at
                    ' least 0.
                    If dSlop2ptFin < dTestSlope Then
                        Return False
                    End If

                Next lCounter

                ' Reached only when no vertex rose above the sight line.
                Return True

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                    EmbeddedResources.GetString(128039), False)
                ' Errors are logged and reported as not visible, so ET_VisibilityEsriTin and
                ' ET_VisibilityETTin count such a line as 0.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns the height drop over dDist as dDist² / (1.274e7 / meters per unit × dRadio),
        ''' scaled by (1 - dRefraction). Any exception is logged and returns 0, which means no
        ''' curvature.
        ''' </summary>
        Public Function EarthCurv2(pSRef As ISpatialReference2, dDist As Double, Optional dRefraction As Double = 0.0, Optional dRadio As Double = 1.0) As Double
            '*********************************************************************************
            'Purpose: Compute earth's curvature for a given distance in units of pSRef
            'Returns: double indicating the curvature computed.
            '*********************************************************************************

            Try

                Dim dMetersPerUnit As Double
                ' The factor converts the fixed radius constant into coordinate units. A
                ' geographic or missing spatial reference gives 1, so the constant is then used as
                ' if the units were meters.
                dMetersPerUnit = ET_MetersPerCoordUnit(pSRef)

                ' Operator precedence makes this (1.274 × 10^7) / dMetersPerUnit, because ^ binds
                ' before /.
                Dim dEffEarthRad As Double = 1.274 * 10 ^ 7 / dMetersPerUnit
                Dim dKfact As Double = dRefraction
                dEffEarthRad = dEffEarthRad * dRadio
                ' Example in meters, with dRadio 1: dDist 10000 gives 10000² / 1.274e7 ≈ 7.85.
                ' With dRefraction 0.13 it becomes about 6.83. A dRadio of 2 halves the drop.
                Dim dEffCurv As Double = (1.0 - dKfact) * dDist * dDist / dEffEarthRad

                Return dEffCurv

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString, _
                        EmbeddedResources.GetString(128074), False)
                Return 0.0
            End Try

        End Function

        ''' <summary>
        ''' Returns the length of one coordinate unit in meters, taken from the linear unit of a
        ''' projected coordinate system. For example, a foot-based projection returns 0.3048. A
        ''' missing reference, a non-projected reference or any exception returns 1.
        ''' </summary>
        Public Function ET_MetersPerCoordUnit(inSref As ISpatialReference) As Double
            '*********************************************************************************
            'Purpose: Get the meters per unit of a spatial reference.
            'Parameters: inSref: spatial reference
            'Returns: double with the conversion factor, 1 if not projected.
            '*********************************************************************************

            Try

                'If the SpatialReference is nothing
                If inSref Is Nothing Then
                    ' A missing reference is treated as already being in meters, so curvature math
                    ' still runs.
                    Return 1.0
                End If

                Dim dRes As Double
                Dim pPrSref As IProjectedCoordinateSystem
                pPrSref = TryCast(inSref, IProjectedCoordinateSystem)

                ' TryCast yields Nothing for geographic or unknown references, which then fall
                ' back to 1.
                If pPrSref Is Nothing Then
                    dRes = 1.0
                Else
                    pPrSref = inSref

                    Dim pUnit As ILinearUnit
                    pUnit = pPrSref.CoordinateUnit
                    dRes = pUnit.MetersPerUnit
                End If

                Return dRes

            Catch ex As Exception

                Return 1.0
            End Try

        End Function

        ''' <summary>
        ''' Looks up the field by name and deletes it from the class. A name that is not found makes
        ''' Field(-1) throw, and the empty Catch turns that, or any failure of DeleteField, into a
        ''' silent no-op.
        ''' </summary>
        Public Sub ET_DeleteField(pFC As IFeatureClass, fname As String)
            '*********************************************************************************
            'Purpose: Delete a given field from a feature class.
            'Parameters: pFC: feature class
            '            fname: name of the field
            '*********************************************************************************
            Try
                Dim pFields As IFields
                Dim lDel As Integer
                Dim pDelField As IField

                pFields = pFC.Fields
                lDel = pFields.FindField(fname)
                pDelField = pFields.Field(lDel)
                pFC.DeleteField(pDelField)

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Writes one point per vertex of each polygon or polyline into a new class built from the
        ''' input as a template. It optionally copies the value of sField from the source feature
        ''' onto each point. Null shapes and empty geometries produce no points. An empty input, a
        ''' failed creation, a cancel or an exception returns Nothing.
        ''' </summary>
        Public Function ET_PolygonToPointBasic( _
                    pInFeatureClass As IFeatureClass, _
                    sOutFName As String, _
                    etGo As String, _
                    sStatus As String, _
                    sTit As String, _
                    sDesc As String, _
                    Optional sField As String = "") As IFeatureClass

            '*********************************************************************************
            'Purpose: Convert the vertices of polygons or polylines to points
            'Notes: Optionally the value of sField is copied to the points
            '*********************************************************************************

            'Variables used for progress dialog
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim bProgOK As Boolean
            Dim lNumFeat As Integer, lCounter As Integer, lStepValue As Integer

            Dim pPolygon As IPolygon
            Dim pPolyline As IPolyline

            Dim bPoly As Boolean
            Dim bZ As Boolean
            Dim pPointCol As IPointCollection
            Dim pPoint As IPoint
            Dim j As Integer

            'Feature cursors
            Dim pInFCursor As IFeatureCursor = Nothing
            Dim pInFFeature As IFeature
            Dim pOutFFCursor As IFeatureCursor = Nothing
            Dim pOutFFeatBuffer As IFeatureBuffer = Nothing
            Dim pOutputFC As IFeatureClass

            Dim lInFLDIdx As Integer, lInFLDstField As Integer
            Dim lMapFieldDic As Dictionary(Of String, String)
            Dim pInZAware As IZAware
            Dim pInMAware As IMAware
            Dim bFieldOK As Boolean
            Dim pInGeoDataset As IGeoDataset
            Dim pSpatialRef As ISpatialReference
            Dim sOutType As String

            Try

                'Initialize some stuff
                sOutType = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                '---> Check if the Input FC has the selected field or is empty
                bFieldOK = True
                ' The field copy is enabled only for a non-empty name that exists in the input,
                ' and its index is resolved once here.
                If Len(sField) = 0 Then
                    bFieldOK = False
                Else
                    lInFLDIdx = pInFeatureClass.FindField(sField)
                    If lInFLDIdx = -1 Then bFieldOK = False
                End If

                '---> Create the FC <----------------------------------

                'Check the shape type of the Input FC
                If pInFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                    ' Any shape type other than polygon is read as a polyline in the loop. A point
                    ' input would fail that cast and end in the Catch.
                    bPoly = True
                Else
                    bPoly = False
                End If

                'Get the SpatialRef
                pInGeoDataset = pInFeatureClass
                pSpatialRef = pInGeoDataset.SpatialReference

                'Get the feature count
                lNumFeat = pInFeatureClass.FeatureCount(Nothing)
                ' The empty check comes before the output is created, so no empty class is left
                ' behind.
                If lNumFeat = 0 Then
                    LogFile.ET_WriteLogEntry("Input FC is empty, function will exit", _
                    EmbeddedResources.GetString(128095), False)
                    Return Nothing
                End If

                'Create a new Feature Class
                lMapFieldDic = New Dictionary(Of String, String)
                ' Whether the points are Z-aware depends on sField matching resource 56807, not on
                ' the input geometry.
                If sField = EmbeddedResources.GetString(56807) Then
                    bZ = True
                Else
                    bZ = False
                End If

                ' The output uses the input's spatial reference, with M always off. lMapFieldDic
                ' maps input names to output names for the optional field copy.
                pOutputFC = FieldConverter.ET_CreateFeatureClassByTemplate(pInFeatureClass, _
                   sOutFName, EmbeddedResources.GetString(3047), sStatus, _
                   lMapFieldDic, pSpatialRef, bZ, False)

                If pOutputFC Is Nothing Then
                    Return Nothing
                End If

                '-------------------------------------------------------
                'Set the progressor step value and the max value
                lStepValue = 1
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                                            pTrackCancel, lNumFeat, lStepValue, _
                                             sTit, sDesc, True)
                '-------------------------------------------------------

                pInFCursor = pInFeatureClass.Search(Nothing, False)
                pInFFeature = pInFCursor.NextFeature

                'Create a Feature Buffer
                pOutFFCursor = pOutputFC.Insert(True)
                pOutFFeatBuffer = pOutputFC.CreateFeatureBuffer

                lCounter = 0
                While Not pInFFeature Is Nothing

                    'with valid input
                    If pInFFeature.Shape Is Nothing Then
                        ' A feature without a shape jumps past the progress update, so the bar
                        ' advances only for features that have a shape, while lCounter still
                        ' counts them.
                        GoTo skipPoly
                    End If

                    If bPoly = True Then

                        pPolygon = pInFFeature.Shape
                        ' An empty geometry still advances the progressor below, but it
                        ' contributes no points.
                        If pPolygon.IsEmpty Then
                            pPointCol = Nothing
                        Else
                            pPointCol = pPolygon
                        End If

                    Else
                        pPolyline = pInFFeature.Shape
                        If pPolyline.IsEmpty Then
                            pPointCol = Nothing
                        Else
                            pPointCol = pPolyline
                        End If

                    End If

                    'UPDATE THE STEPPROGRESSOR
                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & EmbeddedResources.GetString(4701)
                    'Check if the user pressed the cancel button
                    bProgOK = pTrackCancel.Continue()
                    'Step the progressor in step value (1)
                    pStepProg.Step()

                    If bProgOK = False Then
                        Exit While
                    End If

                    'nothing to process
                    If pPointCol Is Nothing Then GoTo skipPoly

                    'PointCollection
                    For j = 0 To pPointCol.PointCount - 1

                        'Get the point from the path
                        pPoint = pPointCol.Point(j)
                        'Set the Z Value
                        pInZAware = pPoint
                        ' Z awareness is set on each point to match the class created with bZ, and
                        ' M is always cleared to match the M-off output.
                        pInZAware.ZAware = bZ
                        pInMAware = pPoint
                        pInMAware.MAware = False
                        'Add the point to the feature buffer
                        pOutFFeatBuffer.Shape = pPoint

                        'Add value for the field if needed.
                        If bFieldOK = True Then
                            ' Dictionary.Item throws when sField has no mapped name, which ends
                            ' the whole call in the Catch. A mapped name missing from the output
                            ' only skips the value.
                            lInFLDstField = pOutputFC.FindField(lMapFieldDic.Item(sField))

                            If lInFLDstField <> -1 Then
                                If IsDBNull(pInFFeature.Value(lInFLDIdx)) Then
                                    pOutFFeatBuffer.Value(lInFLDstField) = ET_FixNullValues(pInFFeature, lInFLDIdx)
                                Else
                                    pOutFFeatBuffer.Value(lInFLDstField) = pInFFeature.Value(lInFLDIdx)
                                End If
                            End If

                        End If

                        'Add the point to the feature class
                        pOutFFCursor.InsertFeature(pOutFFeatBuffer)

                    Next

                    'Get the next feature
skipPoly:
                    ' The counter is advanced at the label, so it moves for features processed,
                    ' skipped or empty alike.
                    lCounter = lCounter + 1
                    pInFFeature = pInFCursor.NextFeature
                End While

                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry("User stopped function", _
                    EmbeddedResources.GetString(128095), False)
                    Return Nothing
                End If

                Return pOutputFC

            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                                EmbeddedResources.GetString(128095), False)
                Return Nothing
            Finally
                ArcGisHelpers.ET_ReleaseObject(pInFCursor)
                ArcGisHelpers.ET_ReleaseObject(pOutFFCursor)
                ArcGisHelpers.ET_ReleaseObject(pOutFFeatBuffer)
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                    pTrackCancel)
            End Try


        End Function


        ''' <summary>
        ''' Builds the full cross product: for each observer point, one two-point line to each
        ''' target point. Three observers and four targets give twelve lines. The output takes the
        ''' target class as its template, so each line carries its target's attributes and OID. The
        ''' observer's sOfAField value and the target's sOfBField value are stored in the two offset
        ''' fields that ET_VisibilityEsriTin and ET_VisibilityETTin later read back.
        ''' </summary>
        Public Function ETS_PointsToLines(pObsFC As IFeatureClass, _
                                         pTargetFC As IFeatureClass, _
                                         sOutFName As String, _
                                         sOfAField As String, _
                                         sOfBField As String, _
                                         sStatus As String) As IFeatureClass
            '*********************************************************************************
            'Purpose: Convert two groups of points into one feature class made of segments
            'where every observer point is joined to every target point.
            'Parameters: pObsFC: feature class where points are used for begininning of segment
            '            pTargetFC: feature class where points are used for end of segment
            '            sOutFName: string with name of output feature class
            '            sOfAField: field of the observer points copied to the segments
            '            sOfBField: field of the target points copied to the segments
            '            sStatus: string passed to the feature class creation.
            'Returns: esri feature class
            '*********************************************************************************
            Dim lLinkID As Integer
            Dim bProgOK As Boolean, bHasZ As Boolean
            Dim dTstM As Double, dTstB As Double
            Dim lAFIdx As Integer, lBFIdx As Integer
            Dim lMapFieldDic As Dictionary(Of String, String)
            Dim j As Integer, lNoFEval As Integer, lCounter As Integer, lCField As Integer, lTField As Integer
            Dim pFTField As IField
            Dim pOutFFeatBuffer As IFeatureBuffer = Nothing
            Dim pOutFFCursor As IFeatureCursor = Nothing
            Dim pOutCFCursor As IFeatureCursor = Nothing
            Dim pCFeature As IFeature
            Dim pOutFC As IFeatureClass
            Dim pLineFromPointGeometry As IPolyline
            Dim pFromPnt As IPoint
            'Progress dialog variables
            Dim pProgDialog2 As IProgressDialog2
            Dim pStepProg As IStepProgressor
            Dim pToPnt As IPoint
            Dim pOutTFCursor As IFeatureCursor = Nothing
            pProgDialog2 = Nothing
            pStepProg = Nothing
            Dim pTFeature As IFeature
            Dim pTrackCancel As ITrackCancel = Nothing

            Try
                Dim pZAware As IZAware
                Dim bHasZO As Boolean, bHasZT As Boolean
                Dim lNumFeat As Integer, lStepValue As Integer
                Dim pFCFields As IFields
                Dim pFcDs As IGeoDataset
                Dim pFLSRef As ISpatialReference
                Dim pFTFields As IFields
                Dim pTFcDs As IGeoDataset
                Dim pTFLSRef As ISpatialReference
                Dim sAddInfo As String, sGeomType As String, sTitle As String

                '*********************************************************************************
                'Check Z and the spatial references and exit function if not valid
                '*********************************************************************************

                'Check if input FCs have Z
                bHasZO = ArcGisHelpers.ET_FCHasZ(pObsFC)
                bHasZT = ArcGisHelpers.ET_FCHasZ(pTargetFC)

                ' Lines are Z-aware only when both inputs have Z. Otherwise the output class and
                ' each line are created without Z.
                If bHasZO And bHasZT Then
                    bHasZ = True
                Else
                    bHasZ = False
                End If

                'Get the Feature Class Spatial reference
                pFcDs = pObsFC
                pFLSRef = pFcDs.SpatialReference

                pFCFields = pObsFC.Fields

                'Get the target Feature Class Spatial reference
                pTFcDs = pTargetFC
                pTFLSRef = pTFcDs.SpatialReference
                ' The spatial references must agree according to ET_CompareGCS. Otherwise the
                ' function returns Nothing before creating any output.
                If ArcGisHelpers.ET_CompareGCS(pTFLSRef, pFLSRef) = False Then
                    LogFile.ET_WriteLogEntry("Input feature layers have to have the same spatial reference, WA will exit", _
                    EmbeddedResources.GetString(128298), False)
                    Return Nothing
                End If

                pFTFields = pTargetFC.Fields

                lNumFeat = pObsFC.FeatureCount(Nothing)
                ' Only the observer class is checked for emptiness. An empty target class gives an
                ' output class with no lines.
                If lNumFeat = 0 Then
                    LogFile.ET_WriteLogEntry("Input FC is empty, WA will exit", _
                    EmbeddedResources.GetString(128298), False)
                    Return Nothing
                End If

                'Indexes of the fields to be copied
                If Len(Trim(sOfAField)) = 0 Then
                    ' A blank field name makes the offset 0 for every line, instead of reading a
                    ' column.
                    lCField = -1
                Else
                    lCField = pObsFC.FindField(sOfAField)
                End If
                If Len(Trim(sOfBField)) = 0 Then
                    lTField = -1
                Else
                    lTField = pTargetFC.FindField(sOfBField)
                End If


                '*********************************************************************************
                'Create the feature class used to store the output
                '*********************************************************************************

                sGeomType = EmbeddedResources.GetString(3030)
                lMapFieldDic = New Dictionary(Of String, String)
                ' The output uses the target's spatial reference, and observer points are
                ' projected into it below, so both line ends share one coordinate system.
                pOutFC = FieldConverter.ET_CreateFeatureClassByTemplate(pTargetFC, sOutFName, _
                                        sGeomType, _
                                        sStatus, lMapFieldDic, pTFLSRef, _
                                        bHasZ, False)

                If pOutFC Is Nothing Then
                    Return Nothing
                End If

                'Add the fields for the from and to points
                WorkspaceTypeResolver.ET_AddField(pOutFC, EmbeddedResources.GetString(127919), EmbeddedResources.GetString(9645), 8, 3, EmbeddedResources.GetString(7431), 0)
                ' The two offset fields are created with the same resource names that the
                ' visibility functions later look up.
                WorkspaceTypeResolver.ET_AddField(pOutFC, EmbeddedResources.GetString(127940), EmbeddedResources.GetString(9645), 8, 3, EmbeddedResources.GetString(7431), 0)

                ' These indexes are written on every insert, after the target attributes, so the
                ' offsets always reflect the current pair.
                lAFIdx = pOutFC.FindField(EmbeddedResources.GetString(127919))
                lBFIdx = pOutFC.FindField(EmbeddedResources.GetString(127940))

                '*********************************************************************************
                'Setup the progress dialog
                '*********************************************************************************

                sTitle = EmbeddedResources.GetString(128388)
                lStepValue = 1
                sAddInfo = "Creating links..."
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                                        pTrackCancel, lNumFeat, lStepValue, _
                                        sTitle, sAddInfo, True)

                '*********************************************************************************
                'Join every observer point to every target point
                '*********************************************************************************

                pOutCFCursor = pObsFC.Search(Nothing, False)
                ' The observer count drives the progressor, so one step covers all the lines of
                ' one observer.
                pCFeature = pOutCFCursor.NextFeature

                'Create a Feature Buffer
                pOutFFCursor = pOutFC.Insert(True)
                pOutFFeatBuffer = pOutFC.CreateFeatureBuffer

                lCounter = 0
                While Not pCFeature Is Nothing
                    'UPDATE THE STEPPROGRESSOR
                    pStepProg.Message = lCounter & EmbeddedResources.GetString(4692) & lNumFeat & _
                      EmbeddedResources.GetString(4701)
                    'Check if the user pressed the cancel button
                    bProgOK = pTrackCancel.Continue
                    'Step the progressor in step value (1)
                    pStepProg.Step()

                    If bProgOK = False Then
                        Exit While
                    End If

                    'With a valid point
                    If pCFeature.Shape Is Nothing Then
                        GoTo skipFeature
                    End If

                    'Get the Shape in the target spatial reference
                    pFromPnt = pCFeature.ShapeCopy
                    ' The copy is stamped with the observer reference and then projected to the
                    ' target reference. A point that cannot be projected comes out empty and is
                    ' skipped.
                    pFromPnt.SpatialReference = pFLSRef
                    pFromPnt.Project(pTFLSRef)
                    If pFromPnt.IsEmpty Then
                        GoTo skipFeature
                    End If

                    If lCField = -1 Then
                        dTstM = 0
                    Else
                        ' The observer offset is read once per observer and reused for each of its
                        ' lines. CDbl on a null value throws and ends the call in the Catch.
                        dTstM = CDbl(pCFeature.Value(lCField))
                    End If

                    'Loop on target feature class
                    ArcGisHelpers.ET_ReleaseObject(pOutTFCursor)
                    ' The target cursor is released and reopened for each observer, so the targets
                    ' are read once per observer.
                    pOutTFCursor = pTargetFC.Search(Nothing, False)
                    pTFeature = pOutTFCursor.NextFeature

                    While Not pTFeature Is Nothing

                        'Get the Shape
                        pToPnt = pTFeature.Shape
                        ' Empty target points are skipped but do not stop the inner loop.
                        If pToPnt.IsEmpty Then
                            GoTo skipFeature2
                        End If

                        If lTField = -1 Then
                            dTstB = 0
                        Else
                            dTstB = CDbl(pTFeature.Value(lTField))
                        End If

                        ' Each line is a new two-point polyline from the observer to the target.
                        ' ToPoint therefore identifies the target for the per-target counting done
                        ' later.
                        pLineFromPointGeometry = New ESRI.ArcGIS.Geometry.PolylineClass
                        pLineFromPointGeometry.FromPoint = pFromPnt
                        pLineFromPointGeometry.ToPoint = pToPnt
                        pZAware = pLineFromPointGeometry
                        ' Z awareness must match the class created with bHasZ, or storing the
                        ' shape would fail.
                        pZAware.ZAware = bHasZ
                        '----------> Create feature buffer <-----------------
                        pOutFFeatBuffer.Shape = pLineFromPointGeometry

                        'Loop on target fields
                        j = 0
                        For j = 0 To pFTFields.FieldCount - 1

                            pFTField = pFTFields.Field(j)

                            Select Case pFTField.Type
                                Case esriFieldType.esriFieldTypeGeometry

                                Case esriFieldType.esriFieldTypeOID
                                    lNoFEval = pOutFC.FindField(EmbeddedResources.GetString(3967))
                                    If lNoFEval = -1 Then
                                        Continue For
                                    End If

                                    ' The target's OID is kept in the field named by resource
                                    ' 3967, since the output class assigns its own object IDs.
                                    pOutFFeatBuffer.Value(lNoFEval) = pTFeature.Value(j)

                                Case Else
                                    lNoFEval = pOutFC.FindField(lMapFieldDic.Item(pFTField.Name))
                                    If lNoFEval = -1 Then
                                        Continue For
                                    End If

                                    'Add valid values for this field to the buffers
                                    If IsDBNull(pTFeature.Value(j)) Then
                                        pOutFFeatBuffer.Value(lNoFEval) = ET_FixNullValues(pTFeature, j)
                                    Else
                                        pOutFFeatBuffer.Value(lNoFEval) = pTFeature.Value(j)
                                    End If
                            End Select

                        Next

                        'Set the value for A and B points
                        pOutFFeatBuffer.Value(lAFIdx) = dTstM
                        ' Both offsets are written for every line, so the reused buffer never
                        ' carries an offset over from the previous pair.
                        pOutFFeatBuffer.Value(lBFIdx) = dTstB

                        'Add the segment to the feature class
                        pOutFFCursor.InsertFeature(pOutFFeatBuffer)

SkipFeature2:
                        pTFeature = pOutTFCursor.NextFeature
                    End While

skipFeature:
                    ' The observer counter moves here, which also covers observers skipped for a
                    ' null or empty shape.
                    pCFeature = pOutCFCursor.NextFeature
                    lCounter = lCounter + 1

                End While

                ' On cancel, the lines already inserted remain in the output class, but the caller
                ' receives Nothing.
                If bProgOK = False Then
                    LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(9347), _
                    EmbeddedResources.GetString(128298), False)
                    Return Nothing
                End If

                ETS_PointsToLines = pOutFC

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString(), _
                        EmbeddedResources.GetString(128502) & lLinkID, False)
                ETS_PointsToLines = Nothing
                Exit Function
            Finally
                'Release cursor for input fc
                ArcGisHelpers.ET_ReleaseObject(pOutCFCursor)
                'Release cursor for target fc
                ArcGisHelpers.ET_ReleaseObject(pOutTFCursor)
                'Release cursor for output fc
                ArcGisHelpers.ET_ReleaseObject(pOutFFCursor)
                'Release feature buffer
                ArcGisHelpers.ET_ReleaseObject(pOutFFeatBuffer)
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                        pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Converts the TIN feature class to a temporary line class through
        ''' ClassBreakTools.ET_EsriTinToLines, with the flag set that this module also uses for
        ''' slope and with breakDic and bPer passed through. It then builds the output with
        ''' ET_AddFCfromTrackLines. The temporary class is deleted before the output is checked.
        ''' </summary>
        Public Function ETS_SlopeFromETTin(pInTin As IFeatureClass, _
                            sOutFName As String, breakDic As Dictionary(Of Double, String), _
                            bPer As Boolean, sMessage As String) As IFeatureClass
            '*********************************************************************************
            ' Purpose: Create a slope layer from a TIN stored as a feature class
            '*********************************************************************************

            'Progress dialog variables
            Dim bProgOK As Boolean
            Dim pOutputFC As IFeatureClass
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing

            Try
                Dim sTitle As String
                Dim lNumFeat As Integer, lStepValue As Integer
                Dim pTinFC As IFeatureClass
                Dim sAddInfo As String

                '---> Initializations <-------------------------------------
                Dim sOutType As String = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                'Create the temporary file name
                Dim sTmpFSN As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' The temporary class gets a GUID-based name derived from sOutFName, so it can sit
                ' beside the output.
                pTinFC = ClassBreakTools.ET_EsriTinToLines(pInTin, sTmpFSN, False, True, False, _
                        False, 0, 0, False, breakDic, bPer)
                If pTinFC Is Nothing Then
                    Return Nothing
                End If

                '-------------------------------------------------------
                'Step prog
                sTitle = "Slope restricted"
                ' Two progress steps are displayed, and only one Step is called. The progressor is
                ' not checked for cancel.
                lNumFeat = 2
                lStepValue = 1
                sAddInfo = "Creating output layer"

                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                                       pTrackCancel, lNumFeat, lStepValue, _
                                       sTitle, sAddInfo, True)

                'Step Prog
                pStepProg.Step()

                'Create the output
                pOutputFC = ET_AddFCfromTrackLines(pTinFC, sOutFName, EmbeddedResources.GetString(11994), 1)

                'Delete Intermediate files
                WorkspaceTypeResolver.ET_DeleteFC(pTinFC)

                ' The intermediate is already gone at this point, so a failed output leaves
                ' nothing behind from this call.
                If pOutputFC Is Nothing Then
                    Return Nothing
                End If

                Return pOutputFC

            Catch ex As Exception

                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString, _
                        EmbeddedResources.GetString(128623), False)
                Return Nothing
            Finally
                'Release the progressor and set the progressor position to 0
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                                        pTrackCancel)
            End Try

        End Function

        ''' <summary>
        ''' Same two stages as ETS_SlopeFromETTin, but ET_EsriTinToLines is called with the other
        ''' flag set and without breaks, and the output is built with resource 12030 instead of
        ''' 11994.
        ''' </summary>
        Public Function ETS_AspectFromETTin(pInTin As IFeatureClass, _
                            sOutFName As String, _
                            sMessage As String) As IFeatureClass
            '*********************************************************************************
            ' Purpose: Create an aspect layer from a TIN stored as a feature class
            '*********************************************************************************

            'Progress dialog variables
            Dim bProgOK As Boolean
            Dim pOutFC1 As IFeatureClass
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing

            Try
                Dim sTitle As String
                Dim lNumFeat As Integer, lStepValue As Integer
                Dim pTinFC As IFeatureClass
                Dim sAddInfo As String

                Dim sOutType As String = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)

                'Init temp files
                Dim sTmpFCName As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' No break dictionary is passed, so bPer is fixed at False for this path.
                pTinFC = ClassBreakTools.ET_EsriTinToLines(pInTin, sTmpFCName, _
                                            False, False, True, _
                                            False, 0, 0, False, Nothing, False)
                If pTinFC Is Nothing Then
                    Return Nothing
                End If

                '-------------------------------------------------------
                'Step prog
                sTitle = EmbeddedResources.GetString(128650)
                lNumFeat = 2
                lStepValue = 1
                sAddInfo = "Creating output layer"

                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                                       pTrackCancel, lNumFeat, lStepValue, _
                                       sTitle, sAddInfo, True)

                'Step Prog
                pStepProg.Step()

                'Create the output
                pOutFC1 = ET_AddFCfromTrackLines(pTinFC, sOutFName, EmbeddedResources.GetString(12030), 1)

                'Delete Intermediate files
                WorkspaceTypeResolver.ET_DeleteFC(pTinFC)

                If pOutFC1 Is Nothing Then
                    Return Nothing
                End If

                Return pOutFC1

            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString, _
                        EmbeddedResources.GetString(128701), False)
                Return Nothing
            Finally
                'Release the progressor and set the progressor position to 0
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                    pTrackCancel)
            End Try

        End Function

        ''' <summary>
        ''' First dumps the ITin into a temporary point class with ConversionFlags.ET_Tin2PFC, using
        ''' its browse name and spatial reference. It then runs the same line conversion and output
        ''' step as ETS_SlopeFromETTin, and finally deletes both temporary classes.
        ''' </summary>
        Public Function ETS_SlopeFromEsriTin(pInTin As ITin, _
                                            sOutFName As String, _
                                             breakDic As Dictionary(Of Double, String), bPer As Boolean, _
                                            sMessage As String) As IFeatureClass
            '*********************************************************************************
            ' Purpose: Create Slope map for the user input tin.
            'Notes: Input tin has to be in a projection
            '*********************************************************************************
            Dim bProgOK As Boolean
            Dim pOutputFC As IFeatureClass
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Try
                Dim sTitle As String = "Slope restricted"
                Dim lNumFeat As Integer
                Dim pDs As IGeoDataset
                Dim pSref As ISpatialReference
                Dim pTdesc As IDataset
                Dim lStepValue As Integer
                Dim pTmpPFC As IFeatureClass, pTmpFC As IFeatureClass
                Dim sAddInfo As String, sDesc As String

                '---> Initializations <------------------------------------
                Dim sOutType As String = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)
                Dim sTmpFN As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)

                'Get the spatial reference
                pTdesc = pInTin
                ' ET_Tin2PFC receives the TIN's browse name and spatial reference rather than the
                ' ITin object itself.
                sDesc = pTdesc.BrowseName
                pDs = pInTin
                pSref = pDs.SpatialReference

                'Convert Tin to PFC
                pTmpPFC = ConversionFlags.ET_Tin2PFC(sDesc, pSref, sTmpFN, 0, 0, sMessage)

                If pTmpPFC Is Nothing Then
                    Return Nothing
                End If

                'Convert the points into polylines for every segment
                Dim sTmpFCName As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' The point class from ET_Tin2PFC stands in for the TIN feature class that the
                ' ETTin version passes to the same converter.
                pTmpFC = ClassBreakTools.ET_EsriTinToLines(pTmpPFC, sTmpFCName, _
                                            False, True, False, _
                                            False, 0, 0, False, breakDic, bPer)

                If pTmpFC Is Nothing Then
                    Return Nothing
                End If

                '-------------------------------------------------------
                'Step prog
                lNumFeat = 2
                lStepValue = 1
                sAddInfo = "Creating output layer"
                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                              pTrackCancel, lNumFeat, lStepValue, _
                              sTitle, sAddInfo, True)

                'Step Prog
                pStepProg.Step()

                'Create the output
                pOutputFC = ET_AddFCfromTrackLines(pTmpFC, sOutFName, EmbeddedResources.GetString(11994), 1)

                'Delete Intermediate files
                WorkspaceTypeResolver.ET_DeleteFC(pTmpPFC)
                ' Both intermediates are removed only after the output has been built from them.
                WorkspaceTypeResolver.ET_DeleteFC(pTmpFC)

                If pOutputFC Is Nothing Then
                    Return Nothing
                End If

                Return pOutputFC

            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString, _
                            EmbeddedResources.GetString(128730), False)
                Return Nothing
            Finally
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                                    pTrackCancel)
            End Try

        End Function

        ''' <summary>
        ''' ITin counterpart of ETS_AspectFromETTin. The TIN is first dumped to points with
        ''' ET_Tin2PFC, then converted to lines with the aspect flag, and the output is built with
        ''' resource 12030.
        ''' </summary>
        Public Function ETS_AspectFromEsriTin(pInTin As ITin, _
                                            sOutFName As String, _
                                            sMessage As String) As IFeatureClass
            '*********************************************************************************
            ' Purpose: Create Aspect map for the user input tin.
            'Notes: Input tin has to be in a projection
            '*********************************************************************************

            'Progress dialog variables
            Dim bProgOK As Boolean
            Dim pOutputFC As IFeatureClass
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim pStepProg As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing

            Try
                Dim sTitle As String
                Dim lNumFeat As Integer
                Dim pDs As IGeoDataset
                Dim pSref As ISpatialReference
                Dim pTdesc As IDataset
                Dim lStepValue As Integer
                Dim pTmpPFC As IFeatureClass, pOutFC As IFeatureClass
                Dim sAddInfo As String, sDesc As String

                '---> Initializations <-------------------------------------
                Dim sOutType As String = WorkspaceTypeResolver.ET_PathKindToken(sOutFName)
                Dim sTmpFN As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)

                'Get the spatial reference
                pTdesc = pInTin
                sDesc = pTdesc.BrowseName
                pDs = pInTin
                pSref = pDs.SpatialReference

                'Convert Tin to PFC
                pTmpPFC = ConversionFlags.ET_Tin2PFC(sDesc, pSref, sTmpFN, 0, 0, sMessage)

                If pTmpPFC Is Nothing Then
                    Return Nothing
                End If

                'Convert the points into polylines for every segment
                Dim sTmpFCName As String = FieldConverter.ET_CreateGUIDName(EmbeddedResources.GetString(2614), sOutFName)
                ' pOutFC here is the intermediate line class. The returned class is pOutputFC,
                ' created from it below.
                pOutFC = ClassBreakTools.ET_EsriTinToLines(pTmpPFC, sTmpFCName, _
                                            False, False, True, _
                                            False, 0, 0, False, Nothing, False)
                If pOutFC Is Nothing Then
                    Return Nothing
                End If

                '-------------------------------------------------------
                'Step prog
                sTitle = EmbeddedResources.GetString(128650)
                lNumFeat = 2
                lStepValue = 1
                sAddInfo = "Creating output layer"

                bProgOK = ArcGisHelpers.ET_SetupProgressor(pProgDialog2, pStepProg, _
                                       pTrackCancel, lNumFeat, lStepValue, _
                                       sTitle, sAddInfo, True)

                'Step Prog
                pStepProg.Step()

                'Create the output
                pOutputFC = ET_AddFCfromTrackLines(pOutFC, sOutFName, EmbeddedResources.GetString(12030), 1)

                'Delete Intermediate files
                WorkspaceTypeResolver.ET_DeleteFC(pTmpPFC)
                ' The temporary point class and the intermediate line class are both deleted
                ' whether or not the output was created.
                WorkspaceTypeResolver.ET_DeleteFC(pOutFC)

                If pOutputFC Is Nothing Then
                    Return Nothing
                End If

                Return pOutputFC

            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description + ArcGisHelpers.ET_GetVerString, _
                                EmbeddedResources.GetString(128701), False)
                Return Nothing
            Finally
                bProgOK = ArcGisHelpers.ET_ReleaseProgressor(pProgDialog2, pStepProg, _
                                        pTrackCancel)
            End Try

        End Function

    End Module
End Namespace
