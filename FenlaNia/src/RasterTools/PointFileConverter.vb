' Converts between ArcGIS feature classes and flat binary files of 20-byte point records, each
' holding an X and Y double and a Z single. ETM_WritePointCoords reads a point, multipoint,
' polyline or polygon feature class and writes a two-record extent header followed by one record
' per vertex, with Z taken from the geometry, from an attribute field, or set to zero.
' ETM_CreateNodes, ETM_CreateEdges and ETM_CreatePolygonZTin read node, edge and triangle files
' back and insert them as point, polyline and Z-aware polygon features with derived attributes.
' Every public routine does nothing unless its etGo argument equals cETGPList. Each routine also
' caps its output when LookupTables2 reports a limited version.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.IO

Namespace RasterTools

    ''' <summary>
    ''' Conversions between feature classes and the binary point, edge and triangle files of a TIN
    ''' </summary>
    Module PointFileConverter

#Region "TIN Conversions functions (Points/Nodes and Edges)"
        ''' <summary>
        ''' A point record of the binary files
        ''' </summary>
        Public Structure pointStruct
            ''' <summary>
            ''' Field order and types fix the on-disk record: BinaryWriter and BinaryReader store a
            ''' Double in 8 bytes and a Single in 4, so each record is 8 + 8 + 4 = 20 bytes. The
            ''' readers below rely on this size when they advance their byte counters.
            ''' </summary>
            Public CoordX As Double
            Public CoordY As Double
            Public CoordZ As Single
        End Structure

        ''' <summary>
        ''' Zero elevation written whenever Z is forced to zero or the source point carries no Z.
        ''' </summary>
        Private Const dfZeroVal As Double = 0
        Private Const fFloatVar As Single = 2147483647

        ''' <summary>
        ''' Write a PointCollection to a Binary file
        ''' </summary>
        Public Sub ETM_WritePointColl(ByRef pColl As IPointCollection, ByVal bZZ As Boolean, ByVal bZzero As Boolean, ByVal zVal As Single, ByRef binWriter As BinaryWriter)
            ' Writes one 20-byte record per vertex of pColl, in vertex order, to a writer the
            ' caller already opened. When bZZ is False the caller's zVal (an attribute value) is
            ' written unchanged for every vertex. When bZZ is True, zVal is replaced per vertex.
            ' Because zVal is ByVal, those replacements never reach the caller.
            Try
                Dim i As Integer
                Dim pnt As IPoint
                Dim iCount As Integer

                iCount = pColl.PointCount
                For i = 0 To iCount - 1
                    pnt = pColl.Point(i)
                    ' With bZZ set, bZzero forces 0. Otherwise a Z-aware vertex gives its own Z
                    ' narrowed to Single, and a vertex without Z gives 0. For example, a vertex at
                    ' Z = 12.5 writes 12.5, and the same vertex in a collection without Z writes
                    ' 0.
                    If bZZ = True Then
                        If bZzero = True Then
                            zVal = CSng(dfZeroVal)
                        Else
                            If PointStructs.ET_IsZAware(pnt, True) = True Then
                                zVal = CSng(pnt.Z)
                            Else
                                zVal = CSng(dfZeroVal)
                            End If
                        End If
                    End If
                    ' X and Y stay Double and Z is Single, matching the pointStruct layout the
                    ' readers expect.
                    binWriter.Write(pnt.X)
                    binWriter.Write(pnt.Y)
                    binWriter.Write(zVal)
                Next
            Catch ex As Exception
                ' Any exception ends this collection's output and is logged but not rethrown, so
                ' the caller continues with its next part or feature.
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, cMODULE, False)
            End Try
        End Sub

        ''' <summary>
        ''' Write a PointCoords to a Binary file
        ''' Return number of points processed
        ''' </summary>
        ''' <param name="pInFeatureClass">Input layer</param>
        ''' <param name="outFName">Output binary file name</param>
        ''' <param name="elfN">Elevation field</param>
        ''' <param name="tSpRef">Spatial reference for tin</param>
        ''' <returns>-1 or -99 = error</returns>
        Public Function ETM_WritePointCoords(ByVal pInFeatureClass As IFeatureClass, _
                ByVal outFName As String, _
                ByVal elfN As String, _
                ByRef tSpRef As ISpatialReference, _
                ByVal dDensify As Double, _
                ByVal aP As Long, _
                ByVal sTit As String, ByVal etGo As String, _
                ByRef sMessage As String) As Integer
            ' Returns the number of vertex records written after the header. It returns 0 when
            ' etGo does not match or the elevation field is missing, -1 when the user cancels or
            ' the progressor reports failure, and -99 when the limited-version cap is exceeded or
            ' an exception is caught. Callers must test for the negative values before using the
            ' result as a count.
            Dim pInFeatureCursor As IFeatureCursor = Nothing
            Dim binWriter As System.IO.BinaryWriter = Nothing
            Dim iP As Integer
            Dim pFeature As IFeature
            Dim fldIndex As Integer
            Dim zVal As Single
            Dim iCount As Integer
            Dim iPntCount As Integer
            Dim bZZ As Boolean
            Dim bZzero As Boolean
            Dim bFullVersion As Boolean
            Dim pnt As IPoint
            Dim pGeom As IGeometry
            Dim pointColl As IPointCollection = Nothing
            Dim pointCount As Integer
            Dim bRSuccess As Boolean
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim stepPro As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim featureCnt As Integer
            Dim stepValue As Integer
            Dim shpType As String
            Dim totalP As Integer
            Dim vMsg As String
            Dim pGeoColl As IGeometryCollection = Nothing

            Dim ppolygon As IPolygon
            Dim pPoly2 As IPolycurve2

            Try
                totalP = 0

                Dim xmin As Double
                Dim xmax As Double
                Dim ymin As Double
                Dim ymax As Double

                Dim inGeoDataset As IGeoDataset
                Dim lExtent As IEnvelope

                Dim inPointLL As IPoint
                Dim inPointUR As IPoint
                Dim elev As Single
                Dim elevUR As Single

                ' The layer extent supplies the header. Its lower-left and upper-right corners
                ' become the first two records of the file.
                inGeoDataset = CType(pInFeatureClass, IGeoDataset)
                lExtent = inGeoDataset.Extent
                inPointLL = lExtent.LowerLeft
                inPointUR = lExtent.UpperRight

                'extent is based on input dataset projection, so it must be projected
                'for writing to the binary file and for densifying
                If tSpRef IsNot Nothing Then
                    ' Corners are projected only when a target spatial reference is given. Without
                    ' one, the header and every vertex stay in the input layer's coordinates, so
                    ' the header and the vertices always share one system.
                    inPointLL.Project(tSpRef)
                    inPointUR.Project(tSpRef)
                End If

                ' Header order is xmin, ymin, lower-left Z, then xmax, ymax, upper-right Z. These
                ' are two records laid out exactly like vertex records, 40 bytes in total, before
                ' any vertex is written.
                xmin = inPointLL.X
                ymin = inPointLL.Y
                elev = CSng(inPointLL.Z)

                xmax = inPointUR.X
                ymax = inPointUR.Y
                elevUR = CSng(inPointUR.Z)

                'write data extent to binary file
                If etGo <> cETGPList Then Return 0

                'Is the z value taken from the geometry, set to zero, or read from a field
                If elfN = cNoneValue Then
                    ' Three elevation modes are chosen from elfN. cNoneValue takes Z from the
                    ' geometry (bZZ True), cETM_UnitZero writes zero everywhere (bZZ and bZzero
                    ' True), and any other value is treated as an attribute field name (bZZ
                    ' False).
                    bZZ = True
                ElseIf elfN = cETM_UnitZero Then
                    bZZ = True
                    bZzero = True
                    zVal = CSng(dfZeroVal)
                Else
                    bZZ = False
                End If

                'validate field
                If bZZ = False Then
                    ' A missing field returns 0 before the output file is opened, so no file is
                    ' created or truncated in that case.
                    fldIndex = pInFeatureClass.FindField(elfN)
                    If fldIndex < 0 Then
                        LogFile.ET_WriteLogEntry(cFieldNotFound, cETM_PointCoords, False)
                        Return 0
                    End If
                End If

                ' The total feature count sizes the progressor, and ET_GetStep sets how many
                ' features pass between progress updates and cancel checks.
                iCount = pInFeatureClass.FeatureCount(Nothing)

                stepValue = ArcGisHelpers.ET_GetStep(iCount)
                bFullVersion = True
                ' Only a limited version (bFullVersion False) enforces the aP cap on cumulative
                ' vertex records below.
                bFullVersion = LookupTables2.ET_IsFullVersion()
                vMsg = cETSPQuery
                bRSuccess = ArcGisHelpers.ET_InitStepProgressor(pProgDialog2, stepPro, pTrackCancel, _
                    iCount, stepValue, sTit, vMsg, True)

                ' FileMode.Create replaces any existing file, so a rerun never appends to old
                ' output.
                binWriter = New System.IO.BinaryWriter(File.Open(outFName, FileMode.Create))
                binWriter.Write(xmin)
                binWriter.Write(ymin)
                binWriter.Write(elev)
                binWriter.Write(xmax)
                binWriter.Write(ymax)
                binWriter.Write(elevUR)

                featureCnt = 0
                iP = 0
                ' Only multipoint, polygon, line and point shape types are handled. Any other type
                ' leaves a file holding only the 40-byte header and returns 0.
                shpType = ArcGisHelpers.ET_GetShapeType(pInFeatureClass)

                Select Case shpType
                    'mp
                    Case cETGeomTypeMultipoint
                        ' A non-recycling cursor gives a separate feature object on each
                        ' NextFeature. The shapes projected in place below are therefore not
                        ' shared between iterations.
                        pInFeatureCursor = pInFeatureClass.Search(Nothing, False)
                        pFeature = pInFeatureCursor.NextFeature
                        Do While Not pFeature Is Nothing
                            ' Progress and cancellation are checked on feature 0 and then every
                            ' stepValue features. A cancel sets bRSuccess False, which the exit
                            ' code turns into a return of -1.
                            If featureCnt Mod stepValue = 0 Then
                                If pTrackCancel.Continue = False Then
                                    bRSuccess = False
                                    GoTo lineExit
                                End If
                                stepPro.Message = featureCnt & cETofMsg & iCount & cETFeaturesMsg
                                stepPro.Position = featureCnt
                            End If

                            pGeom = pFeature.Shape
                            ' Empty geometries write nothing and add nothing to totalP, but they
                            ' still advance the feature counter.
                            If pGeom.IsEmpty Then
                                pointColl = Nothing
                            Else
                                If tSpRef IsNot Nothing Then
                                    pGeom.Project(tSpRef)
                                End If
                                pointColl = CType(pGeom, IPointCollection)
                            End If

                            ' Null or DBNull attribute values become 0. Otherwise the value is
                            ' converted to Single, so a non-numeric value raises an exception and
                            ' the whole call returns -99.
                            If bZZ = False Then
                                '------ Get the attribute value (if null use zero).-------
                                If pFeature.Value(fldIndex) Is Nothing Then
                                    zVal = 0
                                ElseIf IsDBNull(pFeature.Value(fldIndex)) = True Then
                                    zVal = 0
                                Else
                                    zVal = CSng(pFeature.Value(fldIndex))
                                End If
                            End If

                            If pointColl IsNot Nothing Then
                                iPntCount = pointColl.PointCount
                                ' The cap is checked after adding the whole feature's vertex count
                                ' but before any of its vertices are written. For example, with aP
                                ' = 500, 480 points already written and a 30-point multipoint,
                                ' totalP reaches 510 and the routine stops with -99, leaving that
                                ' feature unwritten.
                                totalP = totalP + iPntCount

                                If bFullVersion = False Then
                                    If totalP > aP Then
                                        sMessage = cETLimitedVersion
                                        totalP = -99
                                        GoTo lineExit
                                    End If
                                End If

                                For iP = 0 To iPntCount - 1
                                    pnt = pointColl.Point(iP)
                                    ' Per-vertex Z follows the same three modes as
                                    ' ETM_WritePointColl. In field mode the attribute is read
                                    ' again for every vertex, so all vertices of one feature share
                                    ' one elevation.
                                    If bZZ = True Then
                                        If bZzero = True Then
                                            zVal = CSng(dfZeroVal)
                                        ElseIf PointStructs.ET_IsZAware(pnt, True) = True Then
                                            zVal = CSng(pnt.Z)
                                        Else
                                            zVal = CSng(dfZeroVal)
                                        End If
                                    Else
                                        If pFeature.Value(fldIndex) Is Nothing Then
                                            zVal = 0
                                        ElseIf IsDBNull(pFeature.Value(fldIndex)) = True Then
                                            zVal = 0
                                        Else
                                            zVal = CSng(pFeature.Value(fldIndex))
                                        End If
                                    End If
                                    ' Vertices are written in the multipoint's own order, with no
                                    ' deduplication, so repeated coordinates produce repeated
                                    ' records.
                                    binWriter.Write(pnt.X)
                                    binWriter.Write(pnt.Y)
                                    binWriter.Write(zVal)
                                Next iP
                            End If

                            pFeature = pInFeatureCursor.NextFeature
                            featureCnt = featureCnt + 1
                        Loop

                        'polygon, densified before its vertices are written
                    Case cETGeomTypePolygon
                        pInFeatureCursor = pInFeatureClass.Search(Nothing, False)
                        pFeature = pInFeatureCursor.NextFeature

                        Do While Not pFeature Is Nothing
                            If featureCnt Mod stepValue = 0 Then
                                If pTrackCancel.Continue = False Then
                                    bRSuccess = False
                                    GoTo lineExit
                                End If
                                stepPro.Message = featureCnt & cETofMsg & iCount & cETFeaturesMsg
                                stepPro.Position = featureCnt
                            End If

                            ' Polygons are projected first and then densified, so densify
                            ' distances are in the target spatial reference's units whenever
                            ' tSpRef is set.
                            ppolygon = CType(pFeature.Shape, IPolygon)
                            If ppolygon.IsEmpty Then
                                pointColl = Nothing
                                pGeoColl = Nothing
                            Else
                                If tSpRef IsNot Nothing Then
                                    ppolygon.Project(tSpRef)
                                End If
                                pPoly2 = CType(ppolygon, IPolycurve2)
                                ' 0.017453292519943295 is one degree in radians. The very large
                                ' first argument leaves that angle as the limiting factor, so
                                ' curved segments become straight runs that deviate by at most one
                                ' degree. A positive dDensify then also adds vertices so that no
                                ' segment is longer than dDensify; zero or less skips this step.
                                pPoly2.DensifyByAngle(1000000000, 0.017453292519943295)
                                If dDensify > 0 Then
                                    pPoly2.Densify(dDensify, 0)
                                End If

                                ' The polygon is treated as a collection of rings, and each ring
                                ' is written as its own run of vertex records with no separator
                                ' between rings.
                                pGeoColl = CType(pPoly2, IGeometryCollection)
                            End If
                            If bZZ = False Then
                                '------ Get the attribute value (if null use zero).-------
                                If pFeature.Value(fldIndex) Is Nothing Then
                                    zVal = 0
                                ElseIf IsDBNull(pFeature.Value(fldIndex)) = True Then
                                    zVal = 0
                                Else
                                    zVal = CSng(pFeature.Value(fldIndex))
                                End If
                            End If

                            If pGeoColl IsNot Nothing Then
                                pointCount = pGeoColl.GeometryCount

                                ' All ring vertex counts are summed before writing, so the
                                ' limited-version cap rejects a whole feature at once rather than
                                ' stopping part way through it.
                                For iP = 0 To pointCount - 1
                                    pointColl = CType(pGeoColl.Geometry(iP), IPointCollection)
                                    iPntCount = pointColl.PointCount

                                    totalP = totalP + iPntCount
                                Next iP

                                If bFullVersion = False Then
                                    If totalP > aP Then
                                        sMessage = cETLimitedVersion
                                        totalP = -99
                                        GoTo lineExit
                                    End If
                                End If

                                For iP = 0 To pointCount - 1
                                    pointColl = CType(pGeoColl.Geometry(iP), IPointCollection)

                                    ' Each ring goes through ETM_WritePointColl with the
                                    ' feature-level zVal. That value only matters in field mode,
                                    ' where every ring vertex gets the feature's attribute value.
                                    ETM_WritePointColl(pointColl, bZZ, bZzero, zVal, binWriter)

                                Next iP

                            End If

                            pFeature = pInFeatureCursor.NextFeature
                            featureCnt = featureCnt + 1
                        Loop

                        'esriGeometryLine
                    Case cETGeomTypeLine
                        pInFeatureCursor = pInFeatureClass.Search(Nothing, False)
                        pFeature = pInFeatureCursor.NextFeature

                        Do While Not pFeature Is Nothing
                            If featureCnt Mod stepValue = 0 Then
                                If pTrackCancel.Continue = False Then
                                    bRSuccess = False
                                    GoTo lineExit
                                End If
                                stepPro.Message = featureCnt & cETofMsg & iCount & cETFeaturesMsg
                                stepPro.Position = featureCnt
                            End If

                            ' Lines follow the same sequence as polygons: project, densify by one
                            ' degree, optionally densify by distance, then write each path of the
                            ' polyline in turn.
                            pPoly2 = CType(pFeature.Shape, IPolycurve2)
                            If pPoly2.IsEmpty Then
                                pointColl = Nothing
                                pGeoColl = Nothing
                            Else
                                If tSpRef IsNot Nothing Then
                                    pPoly2.Project(tSpRef)
                                End If

                                pPoly2.DensifyByAngle(1000000000, 0.017453292519943295)
                                If dDensify > 0 Then
                                    pPoly2.Densify(dDensify, 0)
                                End If

                                pGeoColl = CType(pPoly2, IGeometryCollection)

                            End If

                            If bZZ = False Then
                                '------ Get the attribute value (if null use zero).-------
                                If pFeature.Value(fldIndex) Is Nothing Then
                                    zVal = 0
                                ElseIf IsDBNull(pFeature.Value(fldIndex)) = True Then
                                    zVal = 0
                                Else
                                    zVal = CSng(pFeature.Value(fldIndex))
                                End If
                            End If

                            ' A null pGeoColl marks an empty line feature, which contributes no
                            ' records.
                            If pGeoColl IsNot Nothing Then
                                pointCount = pGeoColl.GeometryCount

                                For iP = 0 To pointCount - 1
                                    pointColl = CType(pGeoColl.Geometry(iP), IPointCollection)
                                    iPntCount = pointColl.PointCount

                                    totalP = totalP + iPntCount
                                Next iP

                                If bFullVersion = False Then
                                    If totalP > aP Then
                                        sMessage = cETLimitedVersion
                                        totalP = -99
                                        GoTo lineExit
                                    End If
                                End If

                                For iP = 0 To pointCount - 1
                                    pointColl = CType(pGeoColl.Geometry(iP), IPointCollection)
                                    ETM_WritePointColl(pointColl, bZZ, bZzero, zVal, binWriter)
                                Next iP

                            End If

                            pFeature = pInFeatureCursor.NextFeature
                            featureCnt = featureCnt + 1
                        Loop
                        'esriGeometryPoint'
                    Case cETGeomTypePoint
                        pInFeatureCursor = pInFeatureClass.Search(Nothing, False)
                        pFeature = pInFeatureCursor.NextFeature
                        Do While Not pFeature Is Nothing
                            If featureCnt Mod stepValue = 0 Then
                                If pTrackCancel.Continue = False Then
                                    bRSuccess = False
                                    GoTo lineExit
                                End If
                                stepPro.Message = featureCnt & cETofMsg & iCount & cETFeaturesMsg
                                stepPro.Position = featureCnt
                            End If

                            ' ShapeCopy returns an independent point, so projecting it leaves the
                            ' feature's own shape untouched.
                            pnt = CType(pFeature.ShapeCopy, IPoint)

                            If Not pnt.IsEmpty Then
                                ' Points are counted one at a time, so the limited-version exit
                                ' happens on the first point beyond aP, before that point is
                                ' projected or written.
                                totalP = totalP + 1
                                If bFullVersion = False Then
                                    If totalP > aP Then
                                        sMessage = cETLimitedVersion
                                        totalP = -99
                                        GoTo lineExit
                                    End If
                                End If

                                If tSpRef IsNot Nothing Then
                                    pnt.Project(tSpRef)
                                End If

                                ' bZzero can only be True when bZZ is True, so testing it first
                                ' gives the same three modes as the other branches.
                                If bZzero = True Then
                                    zVal = CSng(dfZeroVal)
                                Else
                                    If bZZ = True Then
                                        If PointStructs.ET_IsZAware(pnt, True) = True Then
                                            zVal = CSng(pnt.Z)
                                        Else
                                            zVal = CSng(dfZeroVal)
                                        End If
                                    Else
                                        If pFeature.Value(fldIndex) Is Nothing Then
                                            zVal = 0
                                        ElseIf IsDBNull(pFeature.Value(fldIndex)) = True Then
                                            zVal = 0
                                        Else
                                            zVal = CSng(pFeature.Value(fldIndex))
                                        End If
                                    End If
                                End If
                                binWriter.Write(pnt.X)
                                binWriter.Write(pnt.Y)
                                binWriter.Write(zVal)
                            End If
                            pFeature = pInFeatureCursor.NextFeature
                            featureCnt = featureCnt + 1
                        Loop
                End Select

lineExit:
                ' All exits land here, including cancel and cap exits, so the writer is closed and
                ' the file holds whatever was written up to that point. bRSuccess also carries the
                ' progressor initialisation result, so a failed initialisation returns -1 even
                ' after a complete write.
                binWriter.Close()

                If bRSuccess = False Then
                    LogFile.ET_WriteLogEntry("Unable to create Nodes file ", cETM_PointCoords, False)
                    Return -1
                End If
                'return pointcount
                Return totalP

            Catch ex As Exception
                ' Any exception, including one from opening the file or projecting, returns -99
                ' and logs the error text together with the version string.
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, cETM_PointCoords, False)
                Return -99
            Finally
                ' The Finally block releases the cursor and switches the progressor off on every
                ' path. A writer already closed at lineExit is simply closed again.
                If binWriter IsNot Nothing Then binWriter.Close()
                ArcGisHelpers.ET_ReleaseObject(pInFeatureCursor)
                bRSuccess = ArcGisHelpers.ET_Progressor_OFF(pProgDialog2, stepPro, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Create a FeatureClass of type Point from a binary file
        ''' </summary>
        ''' <param name="sOutFName">The feature class out file name</param>
        ''' <param name="binFileName">The binary file name for input</param>
        ''' <param name="outSpRef">The out spatial reference</param>
        ''' <param name="bType">True = add a point type field</param>
        ''' <param name="fCount">The number of features </param>
        ''' <param name="bZ">has Z</param>
        ''' <param name="bM">has M</param>
        ''' <param name="sStatus">The status, there are 4 choices
        '''     esriFeatureClassStatusSimple
        '''     esriFeatureClassStatusUnknown
        '''     esriFeatureClassStatusComplex
        '''     esriFeatureClassStatusUndefined
        ''' </param>
        ''' <returns>A Point FeatureClass</returns>
        Public Function ETM_CreateNodes(ByVal sOutFName As String, ByVal binFileName As String, ByVal bType As Boolean, ByVal outSpRef As ISpatialReference, _
                ByVal fCount As Integer, ByVal bZ As Boolean, _
                ByVal bM As Boolean, ByVal sStatus As String, ByVal sTit As String, ByVal etGo As String) As IFeatureClass
            ' Reads a node file of 24-byte records, each an Int32 node type followed by a 20-byte
            ' point, and inserts one point feature per record. Every feature receives an Elev
            ' value and, when bType is True, a PType label. Returns the new feature class, which
            ' may hold only part of the file after a cancel or the limited-version cap, or Nothing
            ' on failure.
            Dim pPoint As IPoint
            Dim binReader As BinaryReader = Nothing
            Dim counter As Integer 'The counter where the position of the array is
            Dim INTheight As Integer 'node limit of the limited version
            Dim fLengt As Long 'The length of the file
            Dim pFClass As IFeatureClass
            Dim bNext As Boolean
            Dim iLineCnt As Integer
            Dim iStepVal As Integer
            Dim fStream As System.IO.FileStream
            Dim vMsg1 As String
            Dim fInfo As FileInfo
            Dim bRSuccess As Boolean
            Dim bFullVersion As Boolean
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim stepPro As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim fldIndType As Integer
            Dim pntStruc As pointStruct
            Dim arrType As Integer
            Dim pFeatBuff As IFeatureBuffer = Nothing
            Dim pFCursor As IFeatureCursor = Nothing
            Dim strTemp As String = String.Empty
            Dim fldInd As Integer

            Try
                ' A non-matching etGo returns Nothing before any feature class is created.
                If etGo <> cETGPList Then Return Nothing
                Dim ipZ As IZAware
                ' In a limited version the loop stops once iLineCnt exceeds 300. Because iLineCnt
                ' is checked before each insert, records 0 through 300 are kept, which is 301
                ' nodes.
                INTheight = 300

                bFullVersion = True
                bFullVersion = LookupTables2.ET_IsFullVersion()

                ' Shapefile outputs and all other workspace types are created by different
                ' FieldConverter routines. Both receive the same point geometry type, spatial
                ' reference, status and Z/M flags.
                Select Case WorkspaceTypeResolver.ET_GetDataSourceType(sOutFName)
                    Case cETShapeFile
                        pFClass = FieldConverter.ETM_CreateShapeFClass(sOutFName, cETM_FClassKey, cETGeomTypePoint, _
                            outSpRef, sStatus, bZ, bM, Nothing)
                    Case Else
                        pFClass = FieldConverter.ETM_CreateFeatureClass(sOutFName, cETM_FClassKey, cETGeomTypePoint, _
                            outSpRef, sStatus, bZ, bM, Nothing)
                End Select

                ' Elev is added to every output regardless of bZ, so the node elevation stays
                ' available as an attribute even when the geometry has no Z.
                WorkspaceTypeResolver.ET_AddField(pFClass, "Elev", cDoubleType, 16, 5, "0", 0)
                fldInd = pFClass.FindField("Elev")

                If bType = True Then
                    WorkspaceTypeResolver.ET_AddField(pFClass, "PType", cTextType, 6, 0, "0", 0)
                    fldIndType = pFClass.FindField("PType")
                End If

                If pFClass Is Nothing Then Return Nothing
                iStepVal = ArcGisHelpers.ET_GetStep(fCount)
                vMsg1 = "Creating Tin Node Points"
                bRSuccess = ArcGisHelpers.ET_InitStepProgressor(pProgDialog2, stepPro, pTrackCancel, fCount, _
                    iStepVal, sTit, vMsg1, True)
                ' A buffered insert cursor is used, and a single feature buffer is reused for
                ' every record. Each field must therefore be assigned on every pass, or it keeps
                ' the previous record's value.
                pFCursor = pFClass.Insert(True)
                pFeatBuff = pFClass.CreateFeatureBuffer()
                iLineCnt = 0
                bNext = True

                ' Only the file length is read up front. The record count is never stored, and the
                ' loop instead runs until the byte counter reaches that length.
                If System.IO.File.Exists(binFileName) = True Then
                    fInfo = My.Computer.FileSystem.GetFileInfo(binFileName)
                    fLengt = fInfo.Length

                    fStream = New FileStream(binFileName, _
                        FileMode.Open, _
                        FileAccess.Read)
                    binReader = New BinaryReader(fStream)
                Else
                    Return Nothing
                End If

                ' counter tracks bytes consumed at 4 + 20 = 24 per record. A 240-byte file
                ' therefore yields 10 nodes. A trailing partial record would make the reader
                ' throw, which ends in the Catch and returns Nothing.
                While counter < fLengt
                    If iLineCnt Mod iStepVal = 0 Then
                        If pTrackCancel.Continue = False Then GoTo LExit
                        stepPro.Message = iLineCnt & cETofMsg & fCount & cETFeaturesMsg
                        stepPro.Position = iLineCnt
                    End If

                    ' The cap is checked before reading the record, so the record that would
                    ' exceed it is never read.
                    If bFullVersion = False AndAlso iLineCnt > INTheight Then
                        LogFile.ET_WriteLogEntry("Error on line ", cETLimitedVersion, False)
                        GoTo LExit
                    End If

                    ' The leading Int32 holds the node type that becomes the PType label below.
                    arrType = binReader.ReadInt32
                    counter = counter + 4
                    pntStruc.CoordX = binReader.ReadDouble()
                    pntStruc.CoordY = binReader.ReadDouble()
                    pntStruc.CoordZ = binReader.ReadSingle()
                    counter = counter + 20
                    pPoint = New PointClass

                    ' Only X and Y go into the point directly. Z is applied only when bZ is True,
                    ' which keeps the point's Z awareness consistent with the feature class
                    ' created with bZ.
                    pPoint.PutCoords(pntStruc.CoordX, pntStruc.CoordY)
                    ipZ = CType(pPoint, IZAware)
                    If bZ = True Then
                        ipZ.ZAware = True
                        pPoint.Z = CDbl(pntStruc.CoordZ)
                    Else
                        ipZ.ZAware = False
                    End If

                    pFeatBuff.Shape = pPoint
                    ' The Single Z is stored in Elev whatever bZ is.
                    pFeatBuff.Value(fldInd) = pntStruc.CoordZ
                    If bType = True Then
                        ' Codes 1 and 2 become "Local Max" and "Local Min", and code 0 becomes an
                        ' empty label. Any other code leaves strTemp as set by the previous
                        ' record, so it repeats that record's label.
                        Select Case arrType
                            Case 0
                                strTemp = ""
                            Case 1 'max
                                strTemp = "Local Max"
                            Case 2 'min
                                strTemp = "Local Min"
                        End Select
                        pFeatBuff.Value(fldIndType) = strTemp
                    End If
                    pFCursor.InsertFeature(pFeatBuff)
                    iLineCnt = iLineCnt + 1
                End While
' A cancel or cap jump lands here and still returns the feature class with the nodes inserted so
' far, not Nothing.
LExit:

                binReader.Close()

                Return pFClass

            Catch ex As Exception
                ' Errors, such as a truncated record or a failed insert, are logged and return
                ' Nothing. Any features already inserted remain in the created class.
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, cETM_Node, False)
                Return Nothing
            Finally
                ' The cursor, the feature buffer and the progressor are released on every path,
                ' including the early returns inside the Try.
                If binReader IsNot Nothing Then binReader.Close()
                ArcGisHelpers.ET_ReleaseObject(pFCursor)
                ArcGisHelpers.ET_ReleaseObject(pFeatBuff)
                bRSuccess = ArcGisHelpers.ET_Progressor_OFF(pProgDialog2, stepPro, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Create a polyline FeatureClass from a binary file
        ''' </summary>
        ''' <param name="sOutFName">The feature class out file name</param>
        ''' <param name="binFileName">The binary file name for input</param>
        ''' <param name="outSpRef">The out spatial reference</param>
        ''' <param name="fCount">The number of features </param>
        ''' <param name="bZ">has Z</param>
        ''' <param name="bM">has M</param>
        ''' <param name="sStatus">The status, there are 4 choices
        '''     esriFeatureClassStatusSimple
        '''     esriFeatureClassStatusUnknown
        '''     esriFeatureClassStatusComplex
        '''     esriFeatureClassStatusUndefined
        ''' </param>
        ''' <returns>A Polyline FeatureClass</returns>
        Public Function ETM_CreateEdges(ByVal sOutFName As String, ByVal binFileName As String, ByVal outSpRef As ISpatialReference, _
               ByVal fCount As Integer, ByVal bZ As Boolean, _
               ByVal bM As Boolean, ByVal sStatus As String, ByVal sTit As String, ByVal etGo As String) As IFeatureClass
            ' Reads an edge file of 44-byte records, each an Int32 edge type followed by two
            ' 20-byte endpoints, and inserts one two-vertex polyline per record. Each polyline
            ' gets a slope, bearing, length, a value in the aspect field and a PType label derived
            ' from its endpoints. Returns the feature class, possibly partial, or Nothing on
            ' failure.
            Dim counter As Long 'The counter where the position of the array is
            Dim pFeatBuff As IFeatureBuffer = Nothing
            Dim pFCursor As IFeatureCursor = Nothing
            Dim wks(1) As ESRI.ArcGIS.esriSystem.WKSPoint
            Dim wksZ(1) As ESRI.ArcGIS.esriSystem.WKSPointZ
            Dim ipBridge As IGeometryBridge2 = New GeometryEnvironmentClass
            Dim cntStruc(1) As pointStruct
            Dim binReader As BinaryReader = Nothing
            Dim INTheight As Integer 'edge limit of the limited version
            Dim fLengt As Long 'The length of the file
            Dim pFClass As IFeatureClass
            Dim bNext As Boolean
            Dim iLineCnt As Integer
            Dim iStepVal As Integer
            Dim fStream As System.IO.FileStream
            Dim vMsg1 As String
            Dim fInfo As FileInfo
            Dim bRSuccess As Boolean
            Dim bFullVersion As Boolean
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim stepPro As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim arrType As Integer
            Dim pPolyline As IPolycurve2
            Dim pPtColl4 As IPointCollection4
            Dim eLength As Double
            Dim eRise As Double
            Dim eSlope As Double
            Dim eAspect As Double
            Dim aType As String
            Dim fldInd_nSlope As Integer
            Dim fldInd_bearAng As Integer
            Dim fldInd_eLength As Integer
            Dim fldInd_eAspect As Integer
            Dim fldInd_aType As Integer

            Try
                If etGo <> cETGPList Then Return Nothing

                INTheight = 300
                Dim ipZ As IZAware

                ' The input file is checked and opened before the output class is created, so a
                ' missing file returns Nothing without creating any output.
                If System.IO.File.Exists(binFileName) = True Then
                    fInfo = My.Computer.FileSystem.GetFileInfo(binFileName)
                    fLengt = fInfo.Length
                    fStream = New FileStream(binFileName, _
                       FileMode.Open, _
                       FileAccess.Read)
                    binReader = New BinaryReader(fStream)
                Else
                    Return Nothing
                End If

                bFullVersion = True
                bFullVersion = LookupTables2.ET_IsFullVersion()
                Select Case WorkspaceTypeResolver.ET_GetDataSourceType(sOutFName)
                    Case cETShapeFile
                        pFClass = FieldConverter.ETM_CreateShapeFClass(sOutFName, cETM_FClassKey, cETGeomTypeLine, outSpRef, _
                            sStatus, bZ, bM, Nothing)
                    Case Else
                        pFClass = FieldConverter.ETM_CreateFeatureClass(sOutFName, cETM_FClassKey, cETGeomTypeLine, outSpRef, _
                            sStatus, bZ, bM, Nothing)
                End Select
                If pFClass Is Nothing Then Return Nothing

                ' Five attribute fields are added and their indexes looked up once. The loop then
                ' writes by index for every edge.
                WorkspaceTypeResolver.ET_AddField(pFClass, cSlopeField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cBearingField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cLengthField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cAspectField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, "PType", cTextType, 10, 0, "0", 0)

                fldInd_nSlope = pFClass.FindField(cSlopeField)
                fldInd_bearAng = pFClass.FindField(cBearingField)
                fldInd_eLength = pFClass.FindField(cLengthField)
                fldInd_eAspect = pFClass.FindField(cAspectField)
                fldInd_aType = pFClass.FindField("PType")

                iStepVal = ArcGisHelpers.ET_GetStep(fCount)
                vMsg1 = "Creating Tin Node edges"
                bRSuccess = ArcGisHelpers.ET_InitStepProgressor(pProgDialog2, stepPro, pTrackCancel, fCount, _
                      iStepVal, sTit, vMsg1, True)
                pFCursor = pFClass.Insert(True)
                pFeatBuff = pFClass.CreateFeatureBuffer
                iLineCnt = 0
                bNext = True
                ' Each pass consumes 4 + 20 + 20 = 44 bytes. A 440-byte file therefore gives 10
                ' edges.
                While counter < fLengt
                    If iLineCnt Mod iStepVal = 0 Then
                        ' A cancel leaves the loop directly and returns the edges inserted so far.
                        If pTrackCancel.Continue = False Then Exit While
                        stepPro.Message = iLineCnt & cETofMsg & fCount & cETFeaturesMsg
                        stepPro.Position = iLineCnt
                    End If
                    ' In a limited version the loop stops after 301 edges (iLineCnt 0 through
                    ' 300), using the same rule as the node reader.
                    If bFullVersion = False AndAlso iLineCnt > INTheight Then
                        LogFile.ET_WriteLogEntry("Error on line ", cETLimitedVersion, False)
                        GoTo lineExit
                    End If

                    arrType = binReader.ReadInt32
                    counter = counter + 4
                    cntStruc(0).CoordX = binReader.ReadDouble()
                    cntStruc(0).CoordY = binReader.ReadDouble()
                    cntStruc(0).CoordZ = binReader.ReadSingle()

                    counter = counter + 20

                    cntStruc(1).CoordX = binReader.ReadDouble()
                    cntStruc(1).CoordY = binReader.ReadDouble()
                    cntStruc(1).CoordZ = binReader.ReadSingle()

                    counter = counter + 20

                    ' A new polyline is built for every edge, with Z awareness matching bZ.
                    ' SetWKSPointZs or SetWKSPoints replaces its points with the two endpoints in
                    ' file order.
                    If bZ = True Then
                        pPtColl4 = New PolylineClass
                        ipZ = CType(pPtColl4, IZAware)
                        ipZ.ZAware = True
                        ' ReDim allocates a fresh two-element array on every pass, so no
                        ' coordinates carry over from the previous edge.
                        ReDim wksZ(1)
                        Dim i As Integer
                        For i = 0 To 1
                            wksZ(i).X = cntStruc(i).CoordX
                            wksZ(i).Y = cntStruc(i).CoordY
                            wksZ(i).Z = cntStruc(i).CoordZ
                        Next i
                        ipBridge.SetWKSPointZs(pPtColl4, wksZ)
                    Else
                        pPtColl4 = New PolylineClass
                        ipZ = CType(pPtColl4, IZAware)
                        ipZ.ZAware = False
                        ReDim wks(1)
                        Dim i As Integer
                        For i = 0 To 1
                            wks(i).X = cntStruc(i).CoordX
                            wks(i).Y = cntStruc(i).CoordY
                        Next i
                        ipBridge.SetWKSPoints(pPtColl4, wks)
                    End If

                    pPolyline = CType(pPtColl4, IPolycurve2)
                    pFeatBuff.Shape = pPolyline

                    ' Rise is the absolute Z difference between the endpoints, so slope has no
                    ' sign and does not depend on the edge's direction.
                    eLength = pPolyline.Length
                    eRise = System.Math.Abs((cntStruc(0).CoordZ - cntStruc(1).CoordZ))

                    ' Slope is rise over the polyline's length as a percentage. For example, rise
                    ' 3 over length 4 gives 75. A zero-length edge gets 0, which avoids dividing
                    ' by zero.
                    If eLength > 0 Then
                        eSlope = eRise / eLength * 100
                    Else
                        eSlope = 0
                    End If

                    ' The aspect field receives the hypotenuse of rise and length. With rise 3 and
                    ' length 4 it stores 5.
                    eAspect = System.Math.Sqrt(((eRise * eRise) + (eLength * eLength)))

                    ' The bearing is computed from the first endpoint to the second, so reversing
                    ' an edge's endpoints in the file changes this value.
                    Dim bearAng As Double = GetBearingAngle(cntStruc(0).CoordX, cntStruc(0).CoordY, _
                        cntStruc(1).CoordX, cntStruc(1).CoordY)

                    ' Edge type codes 0, 1 and 2 map to the labels DOLINE, BREAKLINE and DROPPED.
                    ' Any other code gives an empty label, so no previous value carries over here.
                    Select Case arrType
                        Case 0
                            aType = "DOLINE"
                        Case 1
                            aType = "BREAKLINE"
                        Case 2
                            aType = "DROPPED"
                        Case Else
                            aType = ""
                    End Select

                    ' Every derived value is assigned on each pass, which overwrites whatever the
                    ' reused buffer held for the previous edge.
                    pFeatBuff.Value(fldInd_eLength) = eLength
                    pFeatBuff.Value(fldInd_eAspect) = eAspect
                    pFeatBuff.Value(fldInd_nSlope) = eSlope
                    pFeatBuff.Value(fldInd_aType) = aType
                    pFeatBuff.Value(fldInd_bearAng) = bearAng

                    pFCursor.InsertFeature(pFeatBuff)
                    iLineCnt = iLineCnt + 1
                End While
' Limited-version exits land here, close the reader and return the class with the edges inserted
' so far.
lineExit:
                binReader.Close()
                Return pFClass

            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, cETM_Edge, False)
                Return Nothing
            Finally
                If binReader IsNot Nothing Then binReader.Close()
                ArcGisHelpers.ET_ReleaseObject(pFCursor)
                ArcGisHelpers.ET_ReleaseObject(pFeatBuff)
                bRSuccess = ArcGisHelpers.ET_Progressor_OFF(pProgDialog2, stepPro, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Create a Z aware polygon FeatureClass of the TIN triangles from a binary file
        ''' </summary>
        ''' <param name="inSref">The out spatial reference</param>
        ''' <param name="sOutFName">The feature class out file name</param>
        ''' <param name="triFileName">The binary file name for input</param>
        ''' <returns>A Polygon feature class</returns>
        Public Function ETM_CreatePolygonZTin(ByRef inSref As ISpatialReference, ByVal sOutFName As String, ByVal triFileName As String, _
            ByVal hillAz As Double, ByVal hillSl As Double, ByVal sTit As String, ByVal etGo As String) As IFeatureClass
            ' Builds a Z-aware polygon feature class of triangles from a file of 20-byte point
            ' records. Two leading records give the minimum and maximum Z, and every following
            ' group of three records is one triangle. Each triangle gets Z statistics, slope,
            ' slope percent, aspect, an aspect direction, 3D area and a hillshade value, and the
            ' class is then given a spatial index when it is a shapefile.
            Dim dZMin As Double
            Dim dZMax As Double
            Dim dZMean As Double
            Dim dArea3D As Double
            Dim slope As Double
            Dim aspect As Double
            Dim pFCursor As IFeatureCursor = Nothing
            Dim pFeatBuff As IFeatureBuffer = Nothing
            Dim cntStruc(2) As pointStruct
            Dim wksp(3) As ESRI.ArcGIS.esriSystem.WKSPointZ
            Dim ipBridge As IGeometryBridge2 = New GeometryEnvironmentClass
            Dim binReader As BinaryReader = Nothing
            Dim counter As Integer
            Dim INTheight As Integer 'triangle limit of the limited version
            Dim fLengt As Long 'The number of point records in the file
            Dim pFClass As IFeatureClass
            Dim fStream As System.IO.FileStream
            Dim vMsg1 As String
            Dim fInfo As FileInfo
            Dim bRSuccess As Boolean
            Dim bFullVersion As Boolean
            Dim bCalc As Boolean
            Dim pProgDialog2 As IProgressDialog2 = Nothing
            Dim stepPro As IStepProgressor = Nothing
            Dim pTrackCancel As ITrackCancel = Nothing
            Dim fldIndZMin As Integer
            Dim fldIndZMax As Integer
            Dim fldIndZMean As Integer
            Dim fldIndSlope As Integer
            Dim fldIndSlopePct As Integer
            Dim fldIndAspect As Integer
            Dim fldIndAspectDir As Integer
            Dim fldIndArea3D As Integer
            Dim fldIndHillshade As Integer

            Dim maxEl As Single
            Dim minEl As Single
            Dim ptc As IPointCollection4
            Dim pin As Integer

            Dim tsin As Double
            Dim tcos As Double
            Dim hShade As Double
            Dim iFeatureCount As Integer = 0
            Dim pntStruc As pointStruct
            Try
                If etGo <> cETGPList Then Return Nothing
                Dim ipZ As IZAware
                If System.IO.File.Exists(triFileName) = True Then
                    fInfo = My.Computer.FileSystem.GetFileInfo(triFileName)
                    ' Here fLengt counts 20-byte records, not bytes. The triangle count is
                    ' (records - 2) \ 3, so a 6040-byte file gives 302 records and 100 triangles,
                    ' and any leftover records are ignored.
                    fLengt = fInfo.Length \ 20
                    iFeatureCount = CInt((fLengt - 2) \ 3)
                    fStream = New FileStream(triFileName, _
                        FileMode.Open, _
                        FileAccess.Read)
                    binReader = New BinaryReader(fStream)
                Else
                    Return Nothing
                End If
                bFullVersion = True
                bFullVersion = LookupTables2.ET_IsFullVersion()
                INTheight = 195

                'Get the Z range.
                pntStruc.CoordX = binReader.ReadDouble()
                pntStruc.CoordY = binReader.ReadDouble()
                pntStruc.CoordZ = binReader.ReadSingle()

                ' Only the Z values of the two header records are used. Their X and Y are read to
                ' advance the stream and are then overwritten.
                minEl = pntStruc.CoordZ
                pntStruc.CoordX = binReader.ReadDouble()
                pntStruc.CoordY = binReader.ReadDouble()
                pntStruc.CoordZ = binReader.ReadSingle()

                maxEl = pntStruc.CoordZ
                ' The Z domain is set on the passed spatial reference object before the class is
                ' created with it, so the domain spans the header's elevation range.
                inSref.SetZDomain(minEl, maxEl)

                Select Case WorkspaceTypeResolver.ET_GetDataSourceType(sOutFName)
                    Case cETShapeFile
                        ' Both creation paths request Z support and no M, whatever the input,
                        ' because every triangle is stored with vertex Z values.
                        pFClass = FieldConverter.ETM_CreateShapeFClass(sOutFName, cETM_FClassKey, cETGeomTypePolygon, _
                                inSref, cETMZBrkLineStatus, True, False, Nothing)
                    Case Else
                        pFClass = FieldConverter.ETM_CreateFeatureClass(sOutFName, cETM_FClassKey, cETGeomTypePolygon, _
                                inSref, cETMZBrkLineStatus, True, False, Nothing)
                End Select

                If pFClass Is Nothing Then Return Nothing

                ' Nine attribute fields are added and their indexes resolved once, before the
                ' insert loop.
                WorkspaceTypeResolver.ET_AddField(pFClass, cZMinField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cZMaxField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cZMeanField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cSlopeField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cSlopePctField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cTriAspectField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cAspectDirField, cTextType, 4, 0, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cArea3DField, cDoubleType, 16, 5, "0", 0)
                WorkspaceTypeResolver.ET_AddField(pFClass, cHillshadeField, cDoubleType, 16, 5, "0", 0)

                fldIndZMin = pFClass.FindField(cZMinField)
                fldIndZMax = pFClass.FindField(cZMaxField)
                fldIndZMean = pFClass.FindField(cZMeanField)
                fldIndSlope = pFClass.FindField(cSlopeField)
                fldIndSlopePct = pFClass.FindField(cSlopePctField)
                fldIndAspect = pFClass.FindField(cTriAspectField)
                fldIndAspectDir = pFClass.FindField(cAspectDirField)
                fldIndArea3D = pFClass.FindField(cArea3DField)
                fldIndHillshade = pFClass.FindField(cHillshadeField)

                Dim iStep As Integer
                iStep = ArcGisHelpers.ET_GetStep(iFeatureCount)

                vMsg1 = "Creating Tin Triangles"

                bRSuccess = ArcGisHelpers.ET_InitStepProgressor(pProgDialog2, stepPro, pTrackCancel, _
                    iFeatureCount, iStep, sTit, vMsg1, True)

                pFCursor = pFClass.Insert(True)
                pFeatBuff = pFClass.CreateFeatureBuffer

                ' A fixed count of triangles is read, each from three consecutive records, so the
                ' loop never runs past the computed record count.
                For counter = 0 To iFeatureCount - 1
                    cntStruc(0).CoordX = binReader.ReadDouble()
                    cntStruc(0).CoordY = binReader.ReadDouble()
                    cntStruc(0).CoordZ = binReader.ReadSingle()

                    cntStruc(1).CoordX = binReader.ReadDouble()
                    cntStruc(1).CoordY = binReader.ReadDouble()
                    cntStruc(1).CoordZ = binReader.ReadSingle()

                    cntStruc(2).CoordX = binReader.ReadDouble()
                    cntStruc(2).CoordY = binReader.ReadDouble()
                    cntStruc(2).CoordZ = binReader.ReadSingle()

                    ' Progress is skipped on triangle 0 and then updated every iStep triangles. A
                    ' cancel here leaves bRSuccess False, which makes the routine return Nothing.
                    If counter > 0 AndAlso counter Mod iStep = 0 Then
                        stepPro.Message = counter & cETofMsg & iFeatureCount & cCompletedTriangle
                        bRSuccess = pTrackCancel.Continue
                        stepPro.Position = counter
                        If bRSuccess = False Then
                            GoTo lineExit2
                        End If
                    End If

                    ' The limited-version check runs after the triangle is read but before it is
                    ' inserted, so triangles 0 through 195 are kept, 196 in all. bRSuccess stays
                    ' True on this exit, so the partial class is still returned.
                    If bFullVersion = False AndAlso counter > INTheight Then
                        LogFile.ET_WriteLogEntry("Error on line ", cETLimitedVersion, False)
                        GoTo lineExit2
                    End If

                    ' A new Z-aware polygon is created for each triangle and receives one ring of
                    ' four points through AddWKSPointZs.
                    ptc = New PolygonClass
                    ipZ = CType(ptc, IZAware)
                    ipZ.ZAware = True

                    For pin = 0 To 2
                        wksp(pin).X = cntStruc(pin).CoordX
                        wksp(pin).Y = cntStruc(pin).CoordY
                        wksp(pin).Z = cntStruc(pin).CoordZ
                    Next pin
                    ' The fourth point repeats the first vertex, closing the ring explicitly.
                    wksp(3).X = cntStruc(0).CoordX
                    wksp(3).Y = cntStruc(0).CoordY
                    wksp(3).Z = cntStruc(0).CoordZ
                    ipBridge.AddWKSPointZs(ptc, wksp)

                    pFeatBuff.Shape = CType(ptc, IGeometry)

                    ' CalculateSlopeAspect fills the Z minimum, maximum, mean, slope, aspect and
                    ' 3D area from the three vertices. Its return value is not used to skip
                    ' triangles.
                    bCalc = CalculateSlopeAspect(cntStruc, dZMin, dZMax, dZMean, slope, aspect, dArea3D)

                    pFeatBuff.Value(fldIndZMin) = dZMin
                    pFeatBuff.Value(fldIndZMax) = dZMax
                    pFeatBuff.Value(fldIndZMean) = dZMean
                    pFeatBuff.Value(fldIndSlope) = slope
                    ' Slope percent is derived from the slope in degrees as tan(slope) * 100,
                    ' rounded to two decimals. A 45-degree slope gives 100.00, and 30 degrees
                    ' gives 57.74.
                    pFeatBuff.Value(fldIndSlopePct) = System.Math.Round(System.Math.Tan(slope * Math.PI / 180) * 100, 2)
                    pFeatBuff.Value(fldIndAspect) = aspect
                    pFeatBuff.Value(fldIndAspectDir) = GetAspectDirection(aspect)
                    pFeatBuff.Value(fldIndArea3D) = dArea3D
                    ' Hillshade is cos(hillSl)·sin(slope)·cos(aspect - hillAz) +
                    ' sin(hillSl)·cos(slope), with all angles in degrees. It stays within -1 to 1
                    ' and is not scaled. For example, a flat triangle (slope 0) with hillSl 45
                    ' gets sin 45 ≈ 0.7071 whatever its aspect.
                    tsin = System.Math.Cos(hillSl * Math.PI / 180) * System.Math.Sin(slope * Math.PI / 180) * System.Math.Cos((aspect - hillAz) * Math.PI / 180)
                    tcos = System.Math.Sin(hillSl * Math.PI / 180) * System.Math.Cos(slope * Math.PI / 180)
                    hShade = tsin + tcos
                    pFeatBuff.Value(fldIndHillshade) = hShade

                    pFCursor.InsertFeature(pFeatBuff)
                Next counter
lineExit2:
                ' The progressor is switched off here so it can be reinitialised for the index
                ' step. A failure to switch it off also counts as failure.
                bRSuccess = ArcGisHelpers.ET_Progressor_OFF(pProgDialog2, stepPro, pTrackCancel) AndAlso bRSuccess
                binReader.Close()

                ' A cancel or a progressor failure returns Nothing, even though the triangles
                ' already inserted remain in the created class.
                If bRSuccess = False Then
                    LogFile.ET_WriteLogEntry("Unable to create Nodes file ", cETM_Polygon, False)
                    Return Nothing
                End If

                'add spatial index to the polygon feature class
                bRSuccess = ArcGisHelpers.ET_InitStepProgressor(pProgDialog2, stepPro, pTrackCancel, 2, 1, sTit, vMsg1, True)
                ' A new two-step progressor stays visible while the spatial index is built.
                stepPro.Step()
                Dim bRslt As Boolean
                ' The index result is ignored, so a non-shapefile output, which the index routine
                ' declines, is still returned as a success.
                bRslt = ETM_AddSpatialIndex(pFClass, "")

                Return pFClass
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, cETM_Polygon, False)
                Return Nothing
            Finally
                If binReader IsNot Nothing Then binReader.Close()
                ArcGisHelpers.ET_ReleaseObject(pFCursor)
                ArcGisHelpers.ET_ReleaseObject(pFeatBuff)
                bRSuccess = ArcGisHelpers.ET_Progressor_OFF(pProgDialog2, stepPro, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Adds an index on the shape field of a shapefile feature class
        ''' </summary>
        ''' <param name="pFeatureClass">feature class to index</param>
        ''' <returns>boolean (true=success, false=failed)</returns>
        ''' <remarks>only shapefiles are indexed</remarks>
        Public Function ETM_AddSpatialIndex(ByVal pFeatureClass As IFeatureClass, Optional ByVal sMessage As String = "") As Boolean
            ' Adds a single-field index on the shape field, and only when the feature class is a
            ' shapefile. Returns True after AddIndex succeeds, and False for other data sources, a
            ' missing shape field or any exception, each of which is logged.
            Dim pIndex As IIndex
            Dim pIndexEdit As IIndexEdit
            Dim pField As IField
            Dim iField As Integer
            Dim pFields As IFields
            Dim pFieldsEdit As IFieldsEdit
            Dim shapeFieldname As String
            Dim sMSG As String = "Index Error"
            Try
                ' The data source type decides up front, so geodatabase classes are never touched
                ' by this routine.
                If WorkspaceTypeResolver.ET_GetDataSourceType(pFeatureClass) <> cETShapeFile Then
                    sMessage = " is not a Shape File"
                    Return False
                End If
                shapeFieldname = pFeatureClass.ShapeFieldName

                pFields = New FieldsClass
                pFieldsEdit = CType(pFields, IFieldsEdit)
                ' The field collection must be sized to one before Field(0) can be assigned.
                pFieldsEdit.FieldCount = 1

                ' The shape field is looked up by the name the class reports. A result of -1 stops
                ' the routine before any index object is built.
                iField = pFeatureClass.FindField(shapeFieldname)
                If iField = -1 Then
                    sMessage = " unable to add a Index to Shape Field"
                    Return False
                End If

                'set the indexed field using the IField of the input feature class
                pField = pFeatureClass.Fields.Field(iField)
                ' The indexed field is the class's own shape field object, not a newly defined
                ' field.
                pFieldsEdit.Field(0) = pField

                'Create a new IIndex interface and use IIndexEdit to set its properties.
                pIndex = New IndexClass
                ' Only the index's field collection is set, and all other index properties keep
                ' their defaults.
                pIndexEdit = CType(pIndex, IIndexEdit)

                With pIndexEdit
                    'add the indexed field
                    .Fields = pFields
                End With

                'add the index using the newly-defined IIndex interface
                pFeatureClass.AddIndex(pIndex)

                ' True is reached only after AddIndex returns without raising an exception.
                Return True
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, sMSG, False)
                Return False
            End Try
        End Function
#End Region

    End Module
End Namespace
