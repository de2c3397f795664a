' Reads a feature class through a search cursor and writes a new feature class through a buffered
' insert cursor, changing the geometry on the way. It can scale or shift Z values, flatten Z
' spikes at polyline vertices, join contour lines across gaps, or turn polyline vertices into
' points with Z, slope and distance fields. Each public process creates its output through
' ET_CreateFeatureClass, inserts through ET_InsertFeature or the buffer directly, and releases its
' cursors in a Finally block, so early returns release them too. ETS_CleanSpikes measures each
' segment with ET_Get2PZChars. Failures are logged with ET_WriteLogEntry and come back as Nothing
' or False.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Friend Module ZValueProcessing

    ''' <summary>
    ''' Writes a new feature class. Every Z is multiplied by dValue when sWhat is "Z", or
    ''' increased by dValue for any other sWhat. Returns Nothing on empty input, failure or cancel.
    ''' </summary>
    Public Function ETS_MultiplyOffsetZs(ByVal pInFeatureClass As IFeatureClass, _
                                          ByVal sOutFName As String, _
                                          ByVal sWhat As String, _
                                          ByVal dValue As Double) As IFeatureClass
        ' create the output feature class, then open a cursor on it
        'open a cursor on the input feature class
        ' cycle through the features, clone the geometry, multiply or offset the z coordinates, and then write the output feature

        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pInGeometry As IGeometry
        Dim pFeatureBuffer As IFeatureBuffer = Nothing
        Dim pInFeatureCursor As IFeatureCursor = Nothing
        Dim pMeasurementSurface As IFeatureClass
        Dim dicFields As New Dictionary(Of String, String)
        Dim pProgressDlg As IProgressDialog2 = Nothing
        Dim pStepProgressor As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim bFinished As Boolean

        ' Schema of the output featureclass
        Dim pGeoDataset As IGeoDataset, pSpRef As ISpatialReference
        Dim pInfields As IFields
        Dim bZ, bM As Boolean
        Dim iFCount As Integer, iStep As Integer
        Dim sMessage As String
        Dim sTitle As String
        Dim sShptype As String
        Dim sOutName As String
        Dim pZAware2 As IZAware

        Try

            If sWhat = "Z" Then
                sMessage = "Multiplying z coordinates"
            Else
                sMessage = "Adding to z coordinates"
            End If

            ' The validated name names the output and is also passed to ET_InsertFeature as its
            ' status text.
            sOutName = WorkspaceTypeResolver.ET_ValidateOutputFilename(sOutFName)
            pGeoDataset = pInFeatureClass
            pSpRef = pGeoDataset.SpatialReference
            pInfields = pInFeatureClass.Fields

            iFCount = pInFeatureClass.FeatureCount(Nothing)
            If iFCount = 0 Then
                Call ET_WriteLogEntry("There are no features in the input", "ETS_MultiplyOffsetZs", False)
                Return Nothing
            End If

            ' Output Z and M awareness follow the input class; the loop below still marks every
            ' written shape Z-aware.
            bZ = ET_FCHasZ(pInFeatureClass)
            bM = ET_FCHasM(pInFeatureClass)
            sShptype = ET_GetShapeType(pInFeatureClass)

            'create the output feature class
            pMeasurementSurface = ET_CreateFeatureClass(pInFeatureClass, sOutName, sShptype, "Default", dicFields, pSpRef, bZ, bM)

            If pMeasurementSurface Is Nothing Then
                Return Nothing
            End If
            '============================================================================
            'Declare the progressor
            iStep = ET_GetStep(iFCount)
            sTitle = "Cleaning spikes from input features"
            bFinished = ET_InitProgressor(pProgressDlg, pStepProgressor, pTrackCancel, iFCount, iStep, sMessage, sTitle, True)

            ' Non-recycling cursor: each NextFeature returns its own feature object, which
            ' ET_InsertFeature receives together with the new geometry.
            pFeatureCursor = pInFeatureClass.Search(Nothing, False)
            Dim pInFeature As IFeature
            pInFeature = pFeatureCursor.NextFeature

            ' Insert(True) buffers the inserts, and the single buffer from CreateFeatureBuffer is
            ' refilled for each feature.
            pInFeatureCursor = pMeasurementSurface.Insert(True)
            pFeatureBuffer = pMeasurementSurface.CreateFeatureBuffer
            Dim iIDFld As Integer
            ' FindField gives -1 when the output has no ID field; the index is passed on as the
            ' status field.
            iIDFld = pMeasurementSurface.FindField("ID")

            Dim j As Integer
            j = 0
            ' Each pass shows the count done so far (0 on the first feature), asks the cancel
            ' tracker whether to go on and steps the progressor once. The bar therefore also
            ' advances for skipped features.
            Do While Not pInFeature Is Nothing
                pStepProgressor.Message = j & " of " & iFCount & " features"
                bFinished = pTrackCancel.Continue
                pStepProgressor.Step()

                If bFinished Then

                    ' Features with no shape or an empty shape are not written, but the cursor
                    ' still moves on and j still counts them. ShapeCopy leaves the input feature's
                    ' geometry unchanged.
                    If Not pInFeature.Shape Is Nothing Then
                        pInGeometry = pInFeature.ShapeCopy
                        If Not pInGeometry.IsEmpty Then

                            Select Case sShptype
                                ' A point is rebuilt from X and Y with the new Z, so no other
                                ' value of the source point is carried over. Example: Z 12.5 with
                                ' dValue 2 gives 25 for "Z" and 14.5 otherwise.
                                Case "Point"
                                    Dim pPt2, pPt1 As IPoint
                                    pPt2 = pInGeometry
                                    pPt1 = New PointClass
                                    pPt1.PutCoords(pPt2.X, pPt2.Y)
                                    If sWhat = "Z" Then
                                        pPt1.Z = pPt2.Z * dValue
                                    Else
                                        pPt1.Z = pPt2.Z + dValue
                                    End If
                                    pZAware2 = pPt1
                                    pZAware2.ZAware = True
                                    pFeatureBuffer.Shape = pPt1
                                    ' ET_InsertFeature takes the geometry as its own argument, so
                                    ' it must receive the rebuilt point rather than the copy.
                                    pInGeometry = pPt1
                                ' Other shapes are scaled or shifted in place through
                                ' IZCollection. A shape that does not implement it makes the cast
                                ' throw, and the Catch returns Nothing.
                                Case Else
                                    Dim pZ2 As IZCollection
                                    pZ2 = pInGeometry
                                    If sWhat = "Z" Then
                                        pZ2.MultiplyZs(dValue)
                                    Else
                                        pZ2.OffsetZs(dValue)
                                    End If
                                    pZAware2 = pInGeometry
                                    pZAware2.ZAware = True
                                    pFeatureBuffer.Shape = pInGeometry
                            End Select

                            '================================================================
                            '   Insertion of well-behaving geometries in the new featureclass
                            '================================================================
                            Call ET_InsertFeature(pInFeatureCursor, pFeatureBuffer, pInFeature, pInGeometry, _
                                                  iIDFld, dicFields, sOutName, Nothing)
                            '================================================================

                        End If
                    End If
                    pInFeature = pFeatureCursor.NextFeature
                    j = j + 1

                Else
                    Exit Do
                End If
            Loop
            ' A cancel leaves bFinished False, so the partly written class is not returned.
            If Not bFinished Then
                Call ET_WriteLogEntry("User Cancel", "ETS_MultiplyOffsetZs", False)
                Return Nothing
            End If

            '============================================================
            ETS_MultiplyOffsetZs = pMeasurementSurface
            '============================================================

        Catch ex As Exception
            Call ET_WriteLogEntry(Err.Description, "ETS_MultiplyOffsetZs", False)
            ETS_MultiplyOffsetZs = Nothing
            '============================================================
        Finally
            ' Runs on every path, including the early Return statements above, so the cursors, the
            ' buffer and the progress dialog are released once per call.
            Call ET_ReleaseObject(pInFeatureCursor)
            Call ET_ReleaseObject(pFeatureBuffer)
            Call ET_ReleaseObject(pFeatureCursor)
            bFinished = ET_ReleaseProgressor(pProgressDlg, pStepProgressor, pTrackCancel)
        End Try


    End Function

    ''' <summary>
    ''' Copies each polyline and re-examines its interior vertices. A vertex gets the mean Z of its
    ''' neighbours when the slope direction changes between the segment before it and the segment
    ''' after it, and the two slopes add up to at least dSlopeTol. bPercent and dNodata pass to
    ''' ET_Get2PZChars, so dSlopeTol is read in percent or in degrees accordingly. Example: a vertex
    ''' at Z 20 between neighbours at 10 and 14 rises then falls; if the slopes sum to dSlopeTol or
    ''' more, its Z becomes (10 + 14) / 2 = 12.
    ''' </summary>
    Public Function ETS_CleanSpikes(ByVal pInFeatureClass As IFeatureClass, _
                                     ByVal sOutFName As String, _
                                     ByVal dSlopeTol As Double, _
                                     ByVal bPercent As Boolean, _
                                     ByVal dNodata As Double) As IFeatureClass
        Dim j As Integer
        Dim k As Integer
        Dim pPtCol As IPointCollection
        Dim pNewPtCol As IPointCollection
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pInFeatureBuffer As IFeatureBuffer = Nothing
        Dim pInFeatureCursor As IFeatureCursor = Nothing
        Dim pInGeometry As IGeometry
        Dim pPtZ1 As IPoint = Nothing
        Dim pPtA As IPoint
        Dim pPtZ2 As IPoint
        Dim pPolyline As IPolyline
        Dim dSlopeValueDiscontinuity1 As Double
        Dim dSlopeValueDiscontinuity2 As Double
        Dim dDeltaHSeg1 As Double
        Dim dDeltaHSeg2 As Double
        Dim dLenSeg1 As Double
        Dim dLenSeg2 As Double

        Dim pProgressDlgFact As IProgressDialogFactory = Nothing
        Dim pProgressDlg As IProgressDialog2 = Nothing
        Dim pStepProgressor As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim bFinished As Boolean
        Dim pLine1 As ILine, pLine2 As ILine
        Dim sSlopeDir As String = String.Empty
        Dim sSlopeDir2 As String = String.Empty
        Dim sMsg As String
        Dim bRes As Boolean

        ' Schema of the output featureclass
        Dim pGeoDataset As IGeoDataset, pSpRef As ISpatialReference
        Dim pInfields As IFields
        Dim bZ, bM As Boolean
        Dim iFCount As Integer, iStep As Integer
        Dim sMessage As String
        Dim sShptype As String
        Dim dicTmp As Dictionary(Of String, String)
        Dim pOutFeatureClass As IFeatureClass

        Try
            sMsg = "Creating a copy of the input features to clean them of spikes"
            sOutFName = WorkspaceTypeResolver.ET_ValidateOutputFilename(sOutFName)
            pGeoDataset = pInFeatureClass
            pSpRef = pGeoDataset.SpatialReference
            pInfields = pInFeatureClass.Fields

            iFCount = pInFeatureClass.FeatureCount(Nothing)
            If iFCount = 0 Then
                Call ET_WriteLogEntry("There are no features in the input", "ETS_CleanSpikes", False)
                Return Nothing
            End If

            bZ = ET_FCHasZ(pInFeatureClass)
            bM = ET_FCHasM(pInFeatureClass)
            sShptype = ET_GetShapeType(pInFeatureClass)
            dicTmp = New Dictionary(Of String, String)
            'create the output feature class
            pOutFeatureClass = ET_CreateFeatureClass(pInFeatureClass, sOutFName, sShptype, "Default", dicTmp, pSpRef, bZ, bM)

            If pOutFeatureClass Is Nothing Then
                Return Nothing
            End If

            iStep = ET_GetStep(iFCount)
            sMessage = "Cleaning spikes from input features"

            bFinished = ET_InitProgressor(pProgressDlg, pStepProgressor, pTrackCancel, iFCount, iStep, sMsg, sMessage, True)

            pFeatureCursor = pInFeatureClass.Search(Nothing, False)
            Dim pInFeature As IFeature
            pInFeature = pFeatureCursor.NextFeature


            pInFeatureCursor = pOutFeatureClass.Insert(True)
            pInFeatureBuffer = pOutFeatureClass.CreateFeatureBuffer
            Dim iIDFld As Integer
            iIDFld = pOutFeatureClass.FindField("ID")

            j = 0
            Do While Not pInFeature Is Nothing
                pStepProgressor.Message = j & " of " & iFCount & " features"
                bFinished = pTrackCancel.Continue
                pStepProgressor.Step()

                If bFinished Then

                    ' TypeOf is False for a feature whose shape is Nothing, so such features are
                    ' skipped.
                    If TypeOf pInFeature.Shape Is IGeometry Then
                        pInGeometry = pInFeature.ShapeCopy
                        If Not pInGeometry.IsEmpty Then

                            'Do spikes cleaning
                            pPolyline = pInGeometry
                            ' The polyline set just above is read part by part, and each part
                            ' becomes one new path in pOutParts. A shape that is not a polyline
                            ' fails that cast, and the Catch returns Nothing.
                            Dim pInParts As IGeometryCollection = pPolyline
                            Dim pOutParts As IGeometryCollection = New Polyline
                            For iPart As Integer = 0 To pInParts.GeometryCount - 1
                            pPtCol = pInParts.Geometry(iPart)
                            pNewPtCol = New Path

                            ' k walks the interior vertices only, from 1 to PointCount-2. pPtZ1 is
                            ' the vertex before k; the first pass seeds it with vertex 0 and also
                            ' copies vertex 0 to the new path.
                            For k = 1 To pPtCol.PointCount - 2

                                Select Case k
                                    Case 1
                                        pPtZ1 = pPtCol.Point(k - 1)
                                        pNewPtCol.AddPoint(pPtZ1)
                                End Select
                                pPtA = pPtCol.Point(k)
                                pPtZ2 = pPtCol.Point(k + 1)

                                'Check if slope between pPtz1 and pPtA > dSlopeTol and
                                'between pPtA and pPtz2 > dSlopeTol
                                pLine1 = New Line
                                pLine1.PutCoords(pPtZ1, pPtA)
                                ' A segment with a no-data Z gets slope 0 and the direction
                                ' "undefined slope". It can therefore only count as a direction
                                ' change and adds nothing to the slope sum.
                                bRes = ET_Get2PZChars(pLine1, dSlopeValueDiscontinuity1, dLenSeg1, dDeltaHSeg1, sSlopeDir, bPercent, dNodata)
                                pLine2 = New Line
                                pLine2.PutCoords(pPtA, pPtZ2)
                                bRes = ET_Get2PZChars(pLine2, dSlopeValueDiscontinuity2, dLenSeg2, dDeltaHSeg2, sSlopeDir2, bPercent, dNodata)

                                ' Any two differing labels count, so flat then ascending, or
                                ' ascending then undefined, also qualifies, not only a peak or a
                                ' pit.
                                If sSlopeDir <> sSlopeDir2 Then
                                    If dSlopeValueDiscontinuity1 + dSlopeValueDiscontinuity2 >= dSlopeTol Then
                                        'Mark the point as a spike's tip, and should be transformed
                                        pPtA.Z = (pLine1.FromPoint.Z + pLine2.ToPoint.Z) / 2
                                        pNewPtCol.AddPoint(pPtA)
                                        ' pPtZ1 is read again from the source collection, so the
                                        ' next test starts from vertex k.
                                        pPtZ1 = pPtCol.Point(k)
                                    Else
                                        'Mark the point as no spike's tip, so it should remain as original
                                        pNewPtCol.AddPoint(pPtA)
                                        pPtZ1 = pPtCol.Point(k)
                                    End If
                                Else
                                    'Mark the point as no spike's tip, so it should remain as original
                                    pNewPtCol.AddPoint(pPtA)
                                    pPtZ1 = pPtCol.Point(k)
                                End If

                            Next k
                            ' A path of 2 points skips the loop, so vertex 0 is added here; a
                            ' 1-point path gets only its last point below. Every path keeps its
                            ' first and last vertices unchanged.
                            If pPtCol.PointCount = 2 Then
                                pNewPtCol.AddPoint(pPtCol.Point(0))
                            End If
                            pPtA = pPtCol.Point(pPtCol.PointCount - 1)
                            pNewPtCol.AddPoint(pPtA)
                            pOutParts.AddGeometry(pNewPtCol)
                            Next iPart

                            ' The rebuilt polyline is marked Z-aware before it goes into the
                            ' buffer, whatever the Z awareness of the input.
                            Dim pZAw As IZAware
                            pPolyline = pOutParts
                            pZAw = pPolyline
                            pZAw.ZAware = True

                            pInFeatureBuffer.Shape = pPolyline
                            '================================================================
                            '   Insertion of well-behaving geometries in the new featureclass
                            '================================================================
                            Call ET_InsertFeature(pInFeatureCursor, pInFeatureBuffer, pInFeature, pPolyline, _
                                                  iIDFld, dicTmp, sOutFName, Nothing)
                            '================================================================

                        End If
                    End If
                    pInFeature = pFeatureCursor.NextFeature
                    j = j + 1

                Else

                    ' Here the cancel is logged and returned from inside the loop, while
                    ' ETS_MultiplyOffsetZs does this after the loop; Finally still releases
                    ' everything.
                    Call ET_WriteLogEntry("User Cancel", "ETS_CleanSpikes", False)
                    Return Nothing
                End If
            Loop
            If Not bFinished Then Exit Function
            '============================================================
            ETS_CleanSpikes = pOutFeatureClass
            '============================================================

        Catch ex As Exception
            Call ET_WriteLogEntry(Err.Description + ET_GetVerString, "ETS_CleanSpikes", False)
            ETS_CleanSpikes = Nothing
        Finally
            Call ET_ReleaseObject(pInFeatureCursor)
            Call ET_ReleaseObject(pInFeatureBuffer)
            Call ET_ReleaseObject(pFeatureCursor)
            bFinished = ET_ReleaseProgressor(pProgressDlg, pStepProgressor, pTrackCancel)
        End Try

    End Function


    ''' <summary>
    ''' Fills four ByRef outputs for one segment and returns True. It returns False on error, or
    ''' when either end Z is no-data (slope 0, delta 0, length from the segment). In percent mode
    ''' the slope is |dZ| / segment length * 100, e.g. Z 10 to 13 over a length of 60 gives 5.
    ''' Otherwise it is the inclination of the 3D vector in degrees, made positive. dLength is the
    ''' magnitude of the 3D vector when the call returns True.
    ''' </summary>
    Public Function ET_Get2PZChars(ByVal pSegment As ISegment, _
                                    ByRef dSlope As Double, _
                                    ByRef dLength As Double, _
                                    ByRef dDelta As Double, _
                                    ByRef sSlopeDir As String, _
                                    ByVal bPercent As Boolean, _
                                    ByVal dNodata As Double) As Boolean
        Dim pPt1 As IPoint
        Dim pPt2 As IPoint
        Dim pHelperVector As IVector3D
        Dim nPi As Double = 3.14159265358979
        Try
            pPt1 = pSegment.FromPoint
            pPt2 = pSegment.ToPoint
            If isNodata(pPt1.Z, dNodata) Or _
               isNodata(pPt2.Z, dNodata) Then
                sSlopeDir = "undefined slope"
                dLength = pSegment.Length
                dDelta = 0
                dSlope = 0
                Return False
            Else
                ' If the Z values neither match nor compare, as with a NaN the no-data test does
                ' not catch, sSlopeDir keeps the value the caller passed in.
                If pPt1.Z = pPt2.Z Then
                    sSlopeDir = "flat (no)"
                Else
                    If pPt1.Z > pPt2.Z Then
                        sSlopeDir = "descending"
                    Else
                        If pPt1.Z < pPt2.Z Then
                            sSlopeDir = "ascending"
                        End If
                    End If
                End If
                dDelta = Math.Abs(pPt1.Z - pPt2.Z)
            End If


            pHelperVector = New Vector3D
            pHelperVector.ConstructDifference(pPt2, pPt1)
            If bPercent Then

                ' Double division does not throw, so a zero-length segment gives Infinity here, or
                ' NaN when dDelta is also 0.
                dSlope = dDelta / pSegment.Length * 100
            Else
                dSlope = pHelperVector.Inclination
                ' Inclination is in radians, and 360 / (2 * nPi) converts it to degrees. Abs drops
                ' the sign, so rising and falling slopes add alike in ETS_CleanSpikes.
                dSlope = Math.Abs(dSlope * 360 / (2 * nPi))
            End If
            dLength = pHelperVector.Magnitude
            Return True

        Catch ex As Exception
            Call ET_WriteLogEntry(Err.Description + ET_GetVerString, "ET_Get2PZChars", False)
            Return False
        End Try

    End Function

    ' Output class with the fields of the input class (see FieldConverter).
    Private Function ET_CreateFeatureClass(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sShapeType As String, ByVal sStatus As String, _
                                           ByVal fieldDic As Dictionary(Of String, String), ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        Return FieldConverter.ET_CreateFeatureClassByTemplate(pInFC, sOutFName, sShapeType, sStatus, fieldDic, pSRef, bZ, bM)
    End Function

    ''' <summary>
    ''' All arguments go unchanged to FieldConverter.ET_InsertAsNewFeature. The callers here pass
    ''' the output name or an empty string as sStatus, and an ID field index or -1 as nStatusField.
    ''' </summary>
    Private Sub ET_InsertFeature(ByVal pCursor As IFeatureCursor, ByVal pBuffer As IFeatureBuffer, ByVal pFeature As IFeature, ByVal pGeo As IGeometry, _
                                 ByVal nStatusField As Integer, ByVal fieldDic As Dictionary(Of String, String), ByVal sStatus As String, ByVal pExtra As Object)
        FieldConverter.ET_InsertAsNewFeature(pCursor, pBuffer, pFeature, pGeo, nStatusField, fieldDic, sStatus, pExtra)
    End Sub

    ' Joins contour lines across gaps: an end of one line is joined to the nearest end of another
    ' line of the same height (field sHeightField, else the Z of its first vertex) when they are at
    ' most dGap apart; a line whose own ends are that close is closed. Joined lines keep the
    ' attributes of the first of them.
    Public Function ET_CleanContourGaps(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sHeightField As String, _
                                        ByVal dGap As Double) As IFeatureClass
        Dim pCursor As IFeatureCursor = Nothing
        Dim pInsert As IFeatureCursor = Nothing
        Try
            Dim bZ As Boolean = ET_FCHasZ(pInFC)
            Dim iHeight As Integer = pInFC.FindField(sHeightField)
            ' Three parallel lists: index i in pLines, pHeights and pOwners describes the same
            ' path, so every removal below must be done in all three. Each part of a multipart
            ' feature becomes its own entry with the same owner.
            Dim pLines As New List(Of List(Of IPoint)), pHeights As New List(Of Double), pOwners As New List(Of IFeature)
            ' The search does not recycle, so each feature object kept in pOwners stays distinct
            ' after the cursor moves on.
            pCursor = pInFC.Search(Nothing, False)
            Dim pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim pParts As IGeometryCollection = TryCast(pFeature.ShapeCopy, IGeometryCollection)
                Dim iLastPart As Integer = -1
                If pParts IsNot Nothing Then iLastPart = pParts.GeometryCount - 1
                For i As Integer = 0 To iLastPart
                    Dim pPath As IPointCollection = CType(pParts.Geometry(i), IPointCollection)
                    Dim pPts As New List(Of IPoint)
                    For j As Integer = 0 To pPath.PointCount - 1
                        pPts.Add(pPath.Point(j))
                    Next
                    ' Paths with fewer than two points are dropped and never reach the output.
                    If pPts.Count < 2 Then Continue For
                    pLines.Add(pPts)
                    If iHeight >= 0 Then
                        ' CDbl of a null field value throws, which ends the call with Nothing.
                        ' With neither a height field nor Z, every height is 0, so any ends within
                        ' dGap are joined.
                        pHeights.Add(CDbl(pFeature.Value(iHeight)))
                    ElseIf bZ Then
                        pHeights.Add(pPts(0).Z)
                    Else
                        pHeights.Add(0)
                    End If
                    pOwners.Add(pFeature)
                Next
                pFeature = pCursor.NextFeature
            Loop
            ' Join ends until no pair of ends of equal height is within dGap.
            Dim bJoined As Boolean = True
            ' Each join shifts the list indices, so the pass stops at once and the Do starts a
            ' fresh pass. The loop ends after a pass with no join and no turn.
            Do While bJoined
                bJoined = False
                For i As Integer = 0 To pLines.Count - 1
                    Dim pEnd As IPoint = pLines(i)(pLines(i).Count - 1)
                    ' dBest starts at dGap, so only ends at most dGap from the end of line i are
                    ' taken, and the nearest of them wins. Because the test is <=, a later end at
                    ' an equal distance replaces an earlier one.
                    Dim iBest As Integer = -1, bBestAtStart As Boolean, dBest As Double = dGap
                    For j As Integer = 0 To pLines.Count - 1
                        ' Heights within 1e-9 of each other count as equal.
                        If j = i OrElse Math.Abs(pHeights(j) - pHeights(i)) > 0.000000001 Then Continue For
                        For Each bAtStart As Boolean In {True, False}
                            Dim pOther As IPoint
                            If bAtStart Then
                                pOther = pLines(j)(0)
                            Else
                                pOther = pLines(j)(pLines(j).Count - 1)
                            End If
                            Dim dDist As Double = Math.Sqrt((pOther.X - pEnd.X) ^ 2 + (pOther.Y - pEnd.Y) ^ 2)
                            If dDist <= dBest Then
                                iBest = j
                                bBestAtStart = bAtStart
                                dBest = dDist
                            End If
                        Next
                    Next
                    ' When the end of line i has no partner, its start is tried instead. If the
                    ' start has one, line i is reversed and bJoined is set, so a later pass can
                    ' join from that end.
                    If iBest < 0 Then
                        ' Try the start of line i by turning it round once.
                        Dim pStart As IPoint = pLines(i)(0)
                        For j As Integer = 0 To pLines.Count - 1
                            If j = i OrElse Math.Abs(pHeights(j) - pHeights(i)) > 0.000000001 Then Continue For
                            For Each pOther As IPoint In {pLines(j)(0), pLines(j)(pLines(j).Count - 1)}
                                If Math.Sqrt((pOther.X - pStart.X) ^ 2 + (pOther.Y - pStart.Y) ^ 2) <= dGap Then iBest = j
                            Next
                        Next
                        If iBest >= 0 Then
                            pLines(i).Reverse()
                            bJoined = True
                        End If
                        Continue For
                    End If
                    Dim pNext As List(Of IPoint) = pLines(iBest)
                    ' A partner that matched at its end is reversed so that its near end comes
                    ' first. Example: A ends at (10,0) and B starts at (10.5,0) at the same
                    ' height, with dGap 1. The distance is 0.5, so B is appended as it is and
                    ' removed, and the joined line keeps A's owner and attributes. Both meeting
                    ' vertices are kept, so the gap becomes a segment.
                    If Not bBestAtStart Then pNext.Reverse()
                    pLines(i).AddRange(pNext)
                    pLines.RemoveAt(iBest)
                    pHeights.RemoveAt(iBest)
                    pOwners.RemoveAt(iBest)
                    bJoined = True
                    Exit For
                Next
            Loop
            ' Close lines whose ends lie within dGap of each other.
            For Each pPts As List(Of IPoint) In pLines
                Dim pFirst As IPoint = pPts(0), pLast As IPoint = pPts(pPts.Count - 1)
                Dim dDist As Double = Math.Sqrt((pLast.X - pFirst.X) ^ 2 + (pLast.Y - pFirst.Y) ^ 2)
                ' A line of more than two points whose ends differ but lie within dGap gets a
                ' clone of its first point appended. For example, (0,0) and (0.3,0.4) are 0.5
                ' apart and close with dGap 1. The clone keeps the new last vertex a separate
                ' object from the first.
                If pPts.Count > 2 AndAlso dDist > 0 AndAlso dDist <= dGap Then pPts.Add(CType(CType(pFirst, ESRI.ArcGIS.esriSystem.IClone).Clone, IPoint))
            Next

            Dim fieldDic As New Dictionary(Of String, String)
            ' Polyline output with Z awareness taken from the input and no M; fieldDic goes to
            ' FieldConverter and then on to ET_InsertFeature.
            Dim pOutFC As IFeatureClass = ET_CreateFeatureClass(pInFC, sOutFName, "Polyline", "", fieldDic, CType(pInFC, IGeoDataset).SpatialReference, bZ, False)
            If pOutFC Is Nothing Then Return Nothing
            pInsert = pOutFC.Insert(True)
            Dim pBuffer As IFeatureBuffer = pOutFC.CreateFeatureBuffer
            For k As Integer = 0 To pLines.Count - 1
                Dim pLine As IPointCollection = New Polyline
                ' Z awareness is set before the vertices are added, to match the output class.
                CType(pLine, IZAware).ZAware = bZ
                For Each pVertex As IPoint In pLines(k)
                    pLine.AddPoint(pVertex)
                Next
                ' -1 goes in as the status field and an empty string as the status.
                ET_InsertFeature(pInsert, pBuffer, pOwners(k), CType(pLine, IGeometry), -1, fieldDic, "", Nothing)
            Next
            ' Flush writes the buffered inserts before the class is returned.
            pInsert.Flush()
            Return pOutFC
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), "ET_CleanContourGaps", False)
            Return Nothing
        Finally
            ET_ReleaseObject(pCursor)
            ET_ReleaseObject(pInsert)
        End Try
    End Function

    Public Function CleanContourGapsAndComplete(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sHeightField As String, _
                                                ByVal dGap As Double) As IFeatureClass
        ' Delegates unchanged to ET_CleanContourGaps and does nothing else.
        Return ET_CleanContourGaps(pInFC, sOutFName, sHeightField, dGap)
    End Function

    ' One point per vertex of the polylines of pInFC, with its Z ("ZVALUE"), the slope in degrees
    ' to the next vertex ("ZSLOPE") and the plan distance from the start of the line
    ' ("ZDISTANCE"), rounded to iLinPrec / iAngPrec decimals; dNoData where a value is missing.
    ' bZ makes the points Z-aware; bKeepFields adds the line's attributes. sTag labels log entries.
    Public Function ET_Polyline_Z_Chars(ByVal pInFC As IFeatureClass, ByVal bZ As Boolean, ByVal sOutFName As String, _
                                        ByRef pOutFC As IFeatureClass, ByVal sTag As String, ByVal iLinPrec As Integer, _
                                        ByVal iAngPrec As Integer, ByVal dNoData As Double, ByVal bKeepFields As Boolean) As Boolean
        Dim pCursor As IFeatureCursor = Nothing
        Dim pInsert As IFeatureCursor = Nothing
        Try
            Dim fieldDic As New Dictionary(Of String, String)
            Dim pSRef As ISpatialReference = CType(pInFC, IGeoDataset).SpatialReference
            ' Only the template path receives fieldDic, so it stays empty when bKeepFields is
            ' False; it is read only when bKeepFields is True.
            If bKeepFields Then
                pOutFC = ET_CreateFeatureClass(pInFC, sOutFName, "Point", "", fieldDic, pSRef, bZ, False)
            Else
                pOutFC = FieldConverter.CreateFeatureClass(sOutFName, "", "Point", pSRef, "", bZ, False)
            End If
            If pOutFC Is Nothing Then Return False
            For Each sField As String In {"ZVALUE", "ZSLOPE", "ZDISTANCE"}
                ' The three value fields are added after the class is created, and their indices
                ' are looked up afterwards.
                WorkspaceTypeResolver.ET_AddField(pOutFC, sField, "Double", 16, 5, "", 0)
            Next
            Dim iZ As Integer = pOutFC.FindField("ZVALUE"), iSlope As Integer = pOutFC.FindField("ZSLOPE")
            Dim iDist As Integer = pOutFC.FindField("ZDISTANCE")
            pInsert = pOutFC.Insert(True)
            Dim pBuffer As IFeatureBuffer = pOutFC.CreateFeatureBuffer
            pCursor = pInFC.Search(Nothing, False)
            Dim pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim pParts As IGeometryCollection = TryCast(pFeature.ShapeCopy, IGeometryCollection)
                Dim iLastPart As Integer = -1
                If pParts IsNot Nothing Then iLastPart = pParts.GeometryCount - 1
                For i As Integer = 0 To iLastPart
                    Dim pPath As IPointCollection = CType(pParts.Geometry(i), IPointCollection)
                    ' dAlong restarts at 0 for each part and sums plan (XY) distances, ignoring Z.
                    Dim dAlong As Double = 0
                    For j As Integer = 0 To pPath.PointCount - 1
                        Dim pVertex As IPoint = pPath.Point(j)
                        If j > 0 Then dAlong += Math.Sqrt((pVertex.X - pPath.Point(j - 1).X) ^ 2 + (pVertex.Y - pPath.Point(j - 1).Y) ^ 2)
                        ' The last vertex of each part keeps dNoData, as does a vertex with a zero
                        ' plan step or a NaN Z at either end. Example: vertex (0,0,10) with next
                        ' (3,4,15) has a run of 5 and a rise of 5, so Atan(1) gives 45 degrees,
                        ' and the next vertex gets ZDISTANCE 5.
                        Dim dSlope As Double = dNoData
                        If j < pPath.PointCount - 1 Then
                            Dim pNext As IPoint = pPath.Point(j + 1)
                            Dim dRun As Double = Math.Sqrt((pNext.X - pVertex.X) ^ 2 + (pNext.Y - pVertex.Y) ^ 2)
                            If dRun > 0 AndAlso Not Double.IsNaN(pVertex.Z) AndAlso Not Double.IsNaN(pNext.Z) Then
                                ' Math.Round takes 0 to 15 decimals. An iAngPrec or iLinPrec
                                ' outside that range throws, and the call then logs and returns
                                ' False.
                                dSlope = Math.Round(Math.Atan((pNext.Z - pVertex.Z) / dRun) * 180 / Math.PI, iAngPrec)
                            End If
                        End If
                        Dim pOut As IPoint = New PointClass
                        pOut.PutCoords(pVertex.X, pVertex.Y)
                        If bZ Then
                            CType(pOut, IZAware).ZAware = True
                            ' A NaN Z is copied into the geometry as it is; only the ZVALUE field
                            ' replaces it with dNoData.
                            pOut.Z = pVertex.Z
                        End If
                        ' Attributes are copied before Shape is set, so the vertex point replaces
                        ' any shape value the mapping might have written.
                        If bKeepFields Then
                            ET_InsertFeatureValues(pBuffer, pFeature, fieldDic)
                        End If
                        pBuffer.Shape = pOut
                        If Double.IsNaN(pVertex.Z) Then
                            pBuffer.Value(iZ) = dNoData
                        Else
                            pBuffer.Value(iZ) = Math.Round(pVertex.Z, iLinPrec)
                        End If
                        pBuffer.Value(iSlope) = dSlope
                        pBuffer.Value(iDist) = Math.Round(dAlong, iLinPrec)
                        ' The buffer is reused, so any field not set for this vertex keeps the
                        ' value the previous insert left.
                        pInsert.InsertFeature(pBuffer)
                    Next
                Next
                pFeature = pCursor.NextFeature
            Loop
            pInsert.Flush()
            Return True
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), sTag, False)
            Return False
        Finally
            ET_ReleaseObject(pCursor)
            ET_ReleaseObject(pInsert)
        End Try
    End Function

    ' The line's attributes into the buffer, mapped through fieldDic.
    Private Sub ET_InsertFeatureValues(ByVal pBuffer As IFeatureBuffer, ByVal pFeature As IFeature, ByVal fieldDic As Dictionary(Of String, String))
        ' Only source fields whose names are keys of fieldDic are copied, each to the field named
        ' by its mapped value. A target that is missing or not editable is skipped without error.
        Dim pInFields As IFields = pFeature.Fields
        For i As Integer = 0 To pInFields.FieldCount - 1
            Dim sName As String = pInFields.Field(i).Name
            If Not fieldDic.ContainsKey(sName) Then Continue For
            Dim iTarget As Integer = pBuffer.Fields.FindField(fieldDic(sName))
            If iTarget >= 0 AndAlso pBuffer.Fields.Field(iTarget).Editable Then pBuffer.Value(iTarget) = pFeature.Value(i)
        Next
    End Sub

    ''' <summary>
    ''' Does the same work as ET_Polyline_Z_Chars and passes every argument through: one point per
    ''' vertex, with no centre point computed here.
    ''' </summary>
    Public Function ET_CreatePolylineCenterPoint(ByVal pInFC As IFeatureClass, ByVal bZ As Boolean, ByVal sOutFName As String, _
                                                 ByRef pOutFC As IFeatureClass, ByVal sTag As String, ByVal iLinPrec As Integer, _
                                                 ByVal iAngPrec As Integer, ByVal dNoData As Double, ByVal bKeepFields As Boolean) As Boolean
        Return ET_Polyline_Z_Chars(pInFC, bZ, sOutFName, pOutFC, sTag, iLinPrec, iAngPrec, dNoData, bKeepFields)
    End Function

End Module
End Namespace
