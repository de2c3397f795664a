Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Namespace RasterTools

''' <summary>
''' Module GeometryTools
''' </summary>
Partial Module GeometryTools

    ''' <summary>
    ''' Given a polygon - and a list of rings, convert the polygon to a list of rings.
    ''' </summary>
    ''' <param name="pPolygon">IPolygon4: Source Polygon</param>
    ''' <param name="intlist">IList(IRing): List of rings representing this polygon.</param>
    ''' <returns>IRing: External Ring.</returns>
    Public Function Polygon2Rings(ByVal pPolygon As IPolygon4, ByRef intlist As System.Collections.Generic.List(Of IRing)) As IRing
        Dim geom As IGeometryCollection
        Dim gbag As IGeometryBag
        Dim irng As IRing
        Try
            'Make sure there is a valid polygon to work with...
            If pPolygon.ExteriorRingCount < 1 Then Return Nothing

            Dim pPol As IGeometryCollection
            Dim iNumInts As Integer

            'Get a list of all exterior rings in this polygon...
            ' Note that each external AND it's holes are NOT to be broken apart within the polygon, 
            ' So iterate down the chain a part at a time... 
            gbag = pPolygon.ExteriorRingBag
            geom = gbag
            ' Only the first exterior ring is used. Any further exterior rings of a multipart
            ' polygon, and their holes, are ignored.
            irng = geom.Geometry(0)

            iNumInts = pPolygon.InteriorRingCount(irng)

            If iNumInts > 0 Then
                'Get the collection of interior rings...
                gbag = pPolygon.InteriorRingBag(irng)
                pPol = gbag

                'Add each interior ring to the ring collection...
                For intloop As Integer = 0 To pPol.GeometryCount - 1
                    ' Holes are appended to the caller's list, which is never cleared. The caller
                    ' must pass a list that is not Nothing.
                    intlist.Add(pPol.Geometry(intloop))
                Next intloop
            End If

            Return irng
        Catch ex As Exception
            Dim ErMsg As String = Err.Description
            LogFile.ET_WriteLogEntry(ErMsg, EmbeddedResources.GetText(142351), False)
            ' The description is written back after logging, so the caller can still read it from
            ' Err.
            Err.Description = ErMsg

            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Get the distance between two geometries.
    ''' </summary>
    ''' <param name="pGeom1">IGeometry: Geometry 1</param>
    ''' <param name="pGeom2">IGeometry: Geometry 2</param>
    ''' <param name="dDist">Double: Ref parameter, showing the distance between the geometries.</param>
    ''' <returns>Boolean, False on error.</returns>
    Public Function ET_GetDistHandle(ByVal pGeom1 As IGeometry, ByVal pGeom2 As IGeometry, ByRef dDist As Double) As Boolean
        Try
            Dim pProx As IProximityOperator
            ' pGeom1 must support IProximityOperator. Otherwise the cast fails, False is returned
            ' and dDist keeps its old value.
            pProx = pGeom1
            dDist = pProx.ReturnDistance(pGeom2)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Type in a polygon, get each of its rings in the GeometryBag.
    ''' 
    ''' This name is actually a misnomer, since any polygon input will create a bag of polygons for each ring, not just polygons derived from a
    ''' polygon's rings.
    ''' </summary>
    ''' <param name="pPolygon">IPolygon: Source multipolygon.</param>
    ''' <param name="bKeepZ">Boolean: Keep the Z values (if any).</param>
    ''' <returns>IGeometryCollection</returns>
    ''' <remarks>In the case of a multipolygon, its parts become polygons.</remarks>
    Public Function ET_PolygonsFromPolygonRings(ByVal pPolygon As IPolygon, Optional ByVal bKeepZ As Boolean = True) As IGeometryCollection

        Try
            Dim bZ, bM As Boolean
            Dim pColl As IGeometryCollection
            pColl = Nothing

            If bKeepZ = True Then
                Dim pZ As IZAware
                pZ = pPolygon
                If pZ.ZAware = True Then bZ = True Else bZ = False

                Dim pM As IMAware
                pM = pPolygon
                If pM.MAware = True Then bM = True Else bM = False
            Else
                bZ = False
                bM = False
            End If

            Dim pPColl As IGeometryCollection

            Dim i As Integer

            pPColl = pPolygon
            With pPColl
                If .GeometryCount > 0 Then
                    pColl = New GeometryBag
                    For i = 0 To .GeometryCount - 1
                        ' Only ring parts become polygons. Each ring, hole or not, becomes its own
                        ' one-ring polygon, so holes do not stay holes.
                        If .Geometry(i).GeometryType = esriGeometryType.esriGeometryRing Then
                            Dim pRingPoly As IGeometryCollection
                            pRingPoly = New Polygon

                            ' Awareness is set on the new polygon before the ring is added, so it
                            ' matches the source when bKeepZ is True.
                            If bZ = True Then
                                Dim pZ As IZAware
                                pZ = pRingPoly
                                pZ.ZAware = True
                            End If

                            If bM = True Then
                                Dim pM As IMAware
                                pM = pRingPoly
                                pM.MAware = True
                            End If
                            pRingPoly.AddGeometry(.Geometry(i))
                            pColl.AddGeometry(pRingPoly)
                        End If
                    Next i
                End If
            End With

            ' A polygon with no parts returns Nothing rather than an empty bag.
            Return pColl
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ET_PolylineFromPolygonKeepZ(ByVal pPolygon As IPolygon, Optional ByVal bKeepZ As Boolean = True) As IPolyline
        Try
            Dim pZ As IZAware
            Dim pM As IMAware
            Dim bZ, bM As Boolean
            If bKeepZ = True Then
                pZ = pPolygon
                If pZ.ZAware = True Then bZ = True Else bZ = False
                pM = pPolygon
                If pM.MAware = True Then bM = True Else bM = False
            Else
                bZ = False
                bM = False
            End If

            Dim pSegColl As ISegmentCollection = pPolygon

            Dim i As Integer
            Dim pSeg As ISegment
            Dim pPline As ISegmentCollection

            pPline = New Polyline
            If bZ = True Then
                pZ = pPline
                pZ.ZAware = True
            End If
            If bM = True Then
                pM = pPline
                pM.MAware = True
            End If

            For i = 0 To pSegColl.SegmentCount - 1
                pSeg = pSegColl.Segment(i)
                ' Empty segments are skipped. All segments of every ring are added to one
                ' polyline.
                If pSeg.IsEmpty = False Then
                    pPline.AddSegment(pSeg)
                End If
            Next i


            Return pPline
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142395), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Create a circular polygon.
    ''' </summary>
    ''' <param name="pCP">IPoint: Circle center.</param>
    ''' <param name="dRadius">Double: The radius.</param>
    ''' <returns>IPolygon4</returns>
    Public Function ET_MakeCirclePolygon(ByVal pCP As IPoint, ByVal dRadius As Double) As IPolygon4
        Try

            Dim pCirc As IConstructCircularArc
            pCirc = New CircularArc
            ' False builds a clockwise circle, which ArcObjects treats as an exterior ring.
            pCirc.ConstructCircle(pCP, dRadius, False)

            Dim pSC As ISegmentCollection
            pSC = New Polygon

            pSC.AddSegment(pCirc)

            Return pSC
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(130179), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get the number of interior rings (holes) for this polygon.
    ''' </summary>
    ''' <param name="pPolygon">IPolygon: This polygon.</param>
    ''' <param name="pRing">IRing: Return the count of interior rings for this polygon.</param>
    Public Function ET_InteriorRingsCount(ByVal pPolygon As IPolygon, ByVal pRing As IRing) As Integer
        Try
            Return pPolygon.InteriorRingCount(pRing)
        Catch
            ' An error returns 0, which cannot be told apart from a ring without holes.
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Get the points of a polyline as a collection of point lists per path.
    ''' </summary>
    ''' <param name="pPl">IPolyline: Source polyline (which is broken into a list of points.</param>
    ''' <returns>Multipoint geometry for each path.</returns>
    Public Function ET_ListsOfPointsFromPolyline(ByVal pPl As IPolycurve) As IGeometryCollection


        Try
            'We have to get a list of points from the polyline, to use as Control Points later on...
            Dim pMp As IPointCollection, pPc As IPointCollection
            Dim pPath As IPath
            Dim i As Integer
            Dim pGeomColl As IGeometryCollection, pGbag As IGeometryCollection

            pGeomColl = pPl
            pGbag = New GeometryBag

            For i = 0 To pGeomColl.GeometryCount - 1
                pPath = pGeomColl.Geometry(i)

                ' The bag holds one multipoint per path, in path order. Only vertices are copied,
                ' so curved segments are not densified.
                pMp = pPath
                pPc = New Multipoint
                pPc.AddPointCollection(pMp)
                pGbag.AddGeometry(pPc)

            Next i

            Return pGbag
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142495), False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Given an ordered list of points, make it into a polyline.
    ''' </summary>
    ''' <param name="pInPColl">IPointCollection: Ordered list of points.</param>
    ''' <returns>IPolyline object, straight segments, whose vertices are the given points.</returns>
    Public Function ET_PolylineFromPoints(ByVal pInPColl As IPointCollection) As IPolyline
        Try
            Dim pPa As ISegmentCollection
            Dim pOutColl As IGeometryCollection
            Dim i As Integer
            Dim pStart, pEnd As IPoint
            Dim pLine As ILine
            pPa = New Path
            pOutColl = New Polyline

            'Make sure there are at least 2 points in the input colleciton.
            If pInPColl.PointCount < 2 Then
                Return Nothing
            End If

            ' One straight segment per consecutive pair of points, all in a single path. Example:
            ' 4 points give 3 segments.
            For i = 0 To pInPColl.PointCount - 2
                pStart = pInPColl.Point(i)
                pEnd = pInPColl.Point(i + 1)
                pLine = New Line
                pLine.PutCoords(pStart, pEnd)
                pPa.AddSegment(CType(pLine, ISegment))
            Next

            ' Fewer than two points return Nothing before this line. The error path also returns
            ' Nothing, because no value is assigned.
            pOutColl.AddGeometries(1, pPa)

            Return pOutColl
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142601), False)
        End Try
    End Function
    ''' <summary>
    ''' Given a list of points in a point collection, make a polygon.
    ''' </summary>
    ''' <param name="pInPColl">IPointCollection: Source point collection.</param>
    ''' <returns>Resulting Polygon.</returns>
    Public Function ET_PolygonFromPoints(ByVal pInPColl As IPointCollection) As IPolygon
        Try
            Dim pRing As ISegmentCollection
            Dim pOutColl As IGeometryCollection
            Dim i As Integer
            Dim pStart, pEnd As IPoint
            Dim pLine As ILine
            pRing = New Ring
            pOutColl = New Polygon

            'Make sure there are at least 3 points in the input colleciton.
            If pInPColl.PointCount <= 2 Then
                Return Nothing
            End If

            'Close the ring...
            pInPColl.AddPoint(pInPColl.Point(0))

            ' The AddPoint above appends a copy of the first point to the caller's own collection,
            ' so the caller sees one more point afterwards. Example: 3 input points become 4,
            ' giving 3 segments and a closed ring.
            For i = 0 To pInPColl.PointCount - 2
                pStart = pInPColl.Point(i)
                pEnd = pInPColl.Point(i + 1)
                pLine = New Line
                pLine.PutCoords(pStart, pEnd)
                pRing.AddSegment(CType(pLine, ISegment))
            Next

            pOutColl.AddGeometries(1, pRing)

            Return pOutColl
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142644), False)
        End Try
    End Function
    ''' <summary>
    ''' Snap a label point to a polygon.
    ''' </summary>
    ''' <param name="pPolygon">IPolygon: Resulting polygon.</param>
    ''' <param name="bCenter">Boolean: if the polygon has a center inside of it, then return that center.</param>
    ''' <returns>IPoint: Can be Nothing.</returns>
    Public Function ET_GetLabelPoint2(ByVal pPolygon As IPolygon, Optional ByVal bCenter As Boolean = False) As IPoint
        Dim pGoodPoint As IPoint
        Dim nStep As Integer
        Try
            pGoodPoint = Nothing

            Dim pClone As IClone
            pClone = pPolygon

            Dim pPoly As IPolygon

            ' All changes below (dropping Zs, SimplifyEx) are made on a clone, so the caller's
            ' polygon keeps its Zs and shape.
            pPoly = pClone.Clone

            Dim pZAware As IZAware
            pZAware = pPoly
            If pZAware.ZAware = True Then pZAware.DropZs()
            pZAware.ZAware = False

            Dim pPoly4 As IPolygon4
            pPoly4 = pZAware

            ' nStep records the last stage reached. The catch block appends it to the log message to
            ' show where the failure happened.
            nStep = 1
            If pPoly4.IsEmpty = True Then Return Nothing
            Dim pArea As IArea
            pArea = pPoly4

            Dim pCenter As IPoint
            pCenter = pArea.Centroid

            If bCenter = True Then
                Dim pRelOp As IRelationalOperator
                pRelOp = pPoly4
                ' With bCenter, the centroid is returned only when it lies inside. This happens
                ' before simplifying, so a hit skips the scan entirely.
                If pRelOp.Contains(pCenter) = True Then Return pCenter
            End If

            pPoly4.SimplifyEx(True, True, True)

            nStep = 2
            Dim pEnv As IEnvelope
            pEnv = pPoly4.Envelope

            Dim pTopoOp As ITopologicalOperator2
            pTopoOp = pPoly4

            'Get the boundary of the polygon...
            Dim pPline As IPolyline
            pPline = pTopoOp.Boundary

            nStep = 4
            Dim pProx As IProximityOperator
            pProx = pPline

            ' Horizontal scan lines are spaced at one fifth of the envelope height, starting one
            ' step above the bottom and stopping before the top. Example: from Y = 0 with height
            ' 100, lines are at 20, 40, 60 and 80.
            Dim dYInc As Double = pEnv.Height / 5
            Dim ptLL As IPoint = pEnv.LowerLeft
            Dim ptLR As IPoint = pEnv.LowerRight
            Dim dY As Double = ptLL.Y + dYInc
            Dim dYMax As Double = pEnv.UpperLeft.Y
            Dim bXXXTemp As Boolean = False

            Dim dLMax As Double
            Dim dDistLast As Double = 0
            Dim pMaxLine As ILine = Nothing
            nStep = 414
            ' A zero-height envelope gives a zero step, so dY equals dYMax and the loop never
            ' runs. The area label point is then used.
            While dY < dYMax
                ptLL.Y = dY
                ptLR.Y = dY
                nStep = 415
                Dim pSeg As ILine
                pSeg = New Line
                pSeg.PutCoords(ptLL, ptLR)
                Dim pSC As ISegmentCollection
                pSC = New Polyline

                nStep = 416

                pSC.AddSegment(pSeg)
                nStep = 417

                Dim pSLine As IPolyline
                ' A Nothing result skips this scan line.
                pSLine = ET_GetIntersection_Polyline(pTopoOp, pSC)
                If pSLine IsNot Nothing Then
                    nStep = 4171
                    Dim pSegs As ISegmentCollection
                    pSegs = pSLine
                    nStep = 418
                    dLMax = 0
                    Dim i As Integer
                    For i = 0 To pSegs.SegmentCount - 1
                        Dim dLLen As Double
                        Dim pSR As ISegment
                        pSR = pSegs.Segment(i)
                        dLLen = pSR.Length
                        nStep = 5
                        ' On each scan line, only the longest intersected segment is considered.
                        If dLMax < dLLen Then
                            dLMax = dLLen
                            pMaxLine = pSR
                        End If
                    Next i
                    If pMaxLine IsNot Nothing Then
                        If dLMax > 0 Then
                            Dim pMid As IPoint
                            pMid = New Point
                            nStep = 51
                            pMaxLine.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pMid)
                            Dim dDist As Double
                            dDist = pProx.ReturnDistance(pMid)
                            ' The midpoint farthest from the boundary wins. dDistLast starts at 0,
                            ' so a midpoint lying on the boundary is never chosen.
                            If dDist > dDistLast Then
                                dDistLast = dDist
                                pGoodPoint = pMid
                            End If
                        End If
                    End If
                End If
                nStep = 419
                dY += dYInc
            End While
            ' This fallback applies when no scan line produced a candidate, for example in the
            ' zero-height case.
            If pGoodPoint Is Nothing Then pGoodPoint = pArea.LabelPoint
            nStep = 52
            Return pGoodPoint
        Catch
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(125476) & nStep, False)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Given a point geometry, get the average z & m values.
    ''' </summary>
    ''' <param name="pGeom">IGeometry: Source geometry, should be a multipoint.</param>
    ''' <param name="dZ">Double: Resultant average Z value.</param>
    ''' <param name="dM">Double: Resultant average M value.</param>
    ''' <returns>Boolean as success or failure.</returns>
    Function ET_GetAverageZM(ByVal pGeom As IGeometry, ByRef dZ As Double, ByRef dM As Double) As Boolean
        Try
            Dim pMP As IPointCollection
            Dim pPt As IPoint
            Dim i As Integer
            Dim dzt, dmt As Double
            pMP = pGeom

            ' A Nothing geometry gives False with both outputs 0. A geometry that is not a point
            ' collection fails the cast and also ends as False with zeros.
            If pMP IsNot Nothing Then
                If pMP.PointCount > 0 Then
                    dzt = 0
                    dmt = 0
                    For i = 0 To pMP.PointCount - 1
                        pPt = pMP.Point(i)
                        If PointStructs.IsValidZM(pPt, True) = True Then dzt += pPt.Z
                        If PointStructs.IsValidZM(pPt, False) = True Then dmt += pPt.M
                    Next
                    ' Points failing the validity check add 0 but are still counted in the
                    ' divisor. Example: Zs of 10, 20 and one invalid give (10 + 20) / 3 = 10.
                    dZ = dzt / pMP.PointCount
                    dM = dmt / pMP.PointCount
                Else
                    dZ = 0
                    dM = 0
                    Return False
                End If
            Else
                dZ = 0
                dM = 0
                Return False
            End If
            Return True
        Catch
            dZ = 0
            dM = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get the angle between two points (asterisk).
    ''' </summary>
    ''' <param name="p0">IPoint: Start point.</param>
    ''' <param name="p1">IPoint: End point.</param>
    ''' <returns>Angle between the two points.</returns>
    Public Function ET_GetAngle(ByVal p0 As IPoint, ByVal p1 As IPoint) As Double
        Dim dAngle As Double
        Try
            'takes input of 2 points, returns 0<=angle<=360
            Dim dPI As Double
            Dim dAdj, dOpp, DX, dY As Double
            dPI = 4.0 * System.Math.Atan(1.0)


            DX = (p1.X - p0.X)
            dY = (p1.Y - p0.Y)
            ' The result is a bearing clockwise from +Y. Examples: (1, 1) gives 45, (1, -1) gives
            ' 135, (-1, -1) gives 225, (-1, 1) gives 315. Results never reach 360.
            If DX * dY > 0.0 Then 'in first/third quad
                dAdj = System.Math.Atan(System.Math.Abs(dY / DX)) * (180.0 / dPI)
                If dY > 0.0 Then
                    dAngle = 90.0 - dAdj
                Else
                    dAngle = 90.0 - dAdj + 180.0
                End If
            ElseIf DX * dY < 0.0 Then 'in 2nd or 4th quad
                dOpp = System.Math.Atan(System.Math.Abs(dY / DX)) * (180.0 / dPI)
                If dY > 0.0 Then
                    dAngle = dOpp + 270.0
                Else
                    dAngle = dOpp + 90.0
                End If
            Else 'in special case
                ' Identical points fall here with dY = 0 and so return 180.
                If DX = 0.0 Then
                    dOpp = 0.0 'use zero as default for X = 0, Y = 0 case
                    If dY > 0.0 Then
                        dAngle = dOpp
                    Else
                        dAngle = dOpp + 180.0
                    End If
                ElseIf dY = 0.0 Then
                    dOpp = 0.0 'use zero as default for X = 0, Y = 0 case
                    If DX > 0.0 Then
                        dAngle = dOpp + 90.0
                    Else
                        dAngle = dOpp + 270.0
                    End If
                End If
            End If
            Return dAngle

        Catch
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142718), False)
            Return 0.0
        End Try

    End Function

    ''' <summary>
    ''' Stretch the Z and M values around the ring.
    ''' </summary>
    ''' <param name="pRingIn">IRing: Source Ring.</param>
    ''' <param name="bZ">Boolean</param>
    ''' <param name="bM">Boolean</param>
    ''' <returns>IRing object</returns>
    Function ET_FixRingZMs(ByVal pRingIn As IRing, ByVal bZ As Boolean, ByVal bM As Boolean) As IRing
        Try
            Dim nTemp As Integer
            Dim pIn As IPointCollection
            Dim pOutColl As IPointCollection
            Dim pOutRing As IRing
            Dim pPoint As IPoint
            pIn = pRingIn
            pOutColl = New Ring
            For nTemp = 0 To pIn.PointCount - 1
                pPoint = pIn.Point(nTemp)
                If bZ = True Then
                    ' Only invalid values are replaced by 0. Valid Z and M values are kept.
                    If PointStructs.IsValidZM(pPoint, True) = False Then pPoint.Z = 0
                End If
                If bM = True Then
                    If PointStructs.IsValidZM(pPoint, False) = False Then pPoint.M = 0
                End If
                pOutColl.AddPoint(pPoint)
            Next nTemp
            pOutRing = pOutColl
            ' Close adds a closing segment when the last point differs from the first.
            pOutRing.Close()
            Dim pZA As IZAware
            Dim pMA As IMAware
            pZA = pOutRing
            pMA = pOutRing
            ' Awareness is set to exactly bZ and bM, so passing False removes awareness even when
            ' the input ring had it.
            pZA.ZAware = bZ
            pMA.MAware = bM
            Return pOutRing
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(124776), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This subroutine is to reorder and reverse the polylines to eventually build a desired polygon.
    ''' </summary>
    ''' <param name="pPl1">IPolyline: First polyline. (read/write)</param>
    ''' <param name="pPl2">IPolyline: Second polyline. (read/write)</param>
    ''' <returns>Boolean operation, True if Ok, False if an error occurs (can also be recorded in the log).</returns>
    Function ET_FixPolylineOrientation(ByRef pPl1 As IPolyline, ByRef pPl2 As IPolyline) As Boolean
        Dim pTemp As IPolyline
        Dim sPt01, sPt02, sPt11, sPt12 As String
        Try
            With pPl1
                Dim pPt01, pPt02 As IPoint
                pPt01 = .ToPoint
                pPt02 = .FromPoint
                ' Endpoints are compared as "X separator Y" strings, so only coordinates that
                ' format identically count as touching. A tiny numeric difference means no branch
                ' matches, nothing is changed, and the function still returns True.
                sPt01 = pPt01.X & EmbeddedResources.GetText(3391) & pPt01.Y
                sPt02 = pPt02.X & EmbeddedResources.GetText(3391) & pPt02.Y
            End With
            With pPl2
                Dim pPt11, pPt12 As IPoint
                pPt11 = .ToPoint
                pPt12 = .FromPoint
                sPt11 = pPt11.X & EmbeddedResources.GetText(3391) & pPt11.Y
                sPt12 = pPt12.X & EmbeddedResources.GetText(3391) & pPt12.Y
            End With
            ' The target layout is pPl1.ToPoint meeting pPl2.FromPoint. The tests run in this
            ' order and the first match wins.
            If sPt01 = sPt12 Then '                                                 PL1 <- PL2
                'leave as is, no need to change or swap...
            ElseIf sPt01 = sPt11 Then '                                             PL1 <- PL2
                ' ReverseOrientation changes the caller's geometry in place, because the argument
                ' is a reference to the same object.
                pPl2.ReverseOrientation()
            ElseIf sPt02 = sPt11 Then '                                             PL2 -> PL1 : Swap
                ' After the swap, the new pPl1 (the old pPl2) ends where the new pPl2 starts. Both
                ' arguments are ByRef, so the caller's variables are exchanged.
                pTemp = pPl1
                pPl1 = pPl2
                pPl2 = pTemp
            ElseIf sPt02 = sPt12 Then '                                                PL1
                ' Reversing pPl1 moves its old FromPoint to its end, where pPl2 starts.
                pPl1.ReverseOrientation()
            End If
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142741), False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receive TWO polylines P1, P2
    ''' Merge them together.
    ''' </summary>
    ''' <param name="pPl1">IPolyline: Correctly Oriented polyline to be merged into...</param>
    ''' <param name="pPl2">IPolyline: Correctly Oriented polyline to be merged into pPl1...</param>
    ''' <returns>Return a polyline object</returns>
    Function ET_MergePolylines(ByVal pPl1 As IPolyline, ByVal pPl2 As IPolyline) As IPolyline
        Dim nTemp As Integer
        Dim pNew As ISegment
        Try
            Dim pSc1, pSc2 As ISegmentCollection
            pSc1 = pPl1
            pSc2 = pPl2
            For nTemp = 0 To pSc2.SegmentCount - 1
                pNew = pSc2.Segment(nTemp)
                ' Segments are appended to pPl1 itself, so the caller's first polyline is modified
                ' and is the object returned. It should already end where pPl2 starts, as
                ' ET_FixPolylineOrientation arranges.
                pSc1.AddSegment(pNew)
            Next nTemp
            Return pSc1
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142792), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Given a closed polyline, turn it into a polygon.
    ''' </summary>
    ''' <param name="pPolyline">IPolyline: Source polyline.</param>
    ''' <returns>IPolygon: Resulting polygon.</returns>
    Function ET_PolygonFromClosedPolyline(ByVal pPolyline As IPolyline) As IPolygon
        Dim bZ, bM As Boolean
        Try
            Dim pZ As IZAware
            Dim pM As IMAware
            pZ = pPolyline
            If pZ.ZAware = True Then bZ = True Else bZ = False
            pM = pPolyline
            If pM.MAware = True Then bM = True Else bM = False
            Dim pSc, pSc2 As ISegmentCollection
            pSc = pPolyline
            pSc2 = New Ring
            Dim nTemp As Integer
            Dim pSeg As ISegment
            For nTemp = 0 To pSc.SegmentCount - 1
                pSeg = pSc.Segment(nTemp)
                ' Segments from every path go into one ring, so a multipart polyline is joined
                ' into a single ring.
                pSc2.AddSegment(pSeg)
            Next nTemp
            Dim pRing As IRing
            pRing = pSc2
            pRing.Close()
            Dim pOut As IGeometryCollection
            pOut = New Polygon
            pZ = pOut
            ' The polygon takes the input polyline's Z and M awareness before the ring is added.
            pZ.ZAware = bZ
            pM = pOut
            pM.MAware = bM
            pOut.AddGeometry(pRing)
            Return pOut
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, EmbeddedResources.GetText(142827), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get the parameters of a circular arc segment.
    ''' </summary>
    ''' <param name="pSegment">ISegment: Segment, should be an arc to get its parameters.</param>
    ''' <param name="dDirection">Double: Direction (bearing, in degrees) from start to end points.</param>
    ''' <param name="dDistance">Double: Straight distance between END and FROM points.</param>
    ''' <param name="dDelta">Double: Central angle for this segment.</param>
    ''' <param name="dRadius">Double: Radius of the circle of which this segment is a part of.</param>
    ''' <param name="dTangent">Double: Distance from the FROM point until tangent with the next point.</param>
    ''' <param name="dArcLength">Double: Length of tangent arc.</param>
    ''' <param name="sSide">String: Side of the circle this arc is on.</param>
    ''' <returns>Boolean value, true if it is an arc.</returns>
    Public Function ET_GetArcParameters(ByVal pSegment As ISegment, ByRef dDirection As Double, ByRef dDistance As Double, ByRef dDelta As Double, ByRef dRadius As Double, ByRef dTangent As Double, ByRef dArcLength As Double, ByRef sSide As String) As Boolean
        'This subroutine receives a segment, which is part of a polyline that lies on a profile.
        'From the segment, it returns
        '   (1) a direction angle (bearing), in degrees (0 - 360 degrees)
        '   (2) the length of the chord
        Try
            Dim pCa As ICircularArc
            pCa = TryCast(pSegment, ICircularArc)
            ' Segments that are not circular arcs return False and leave every ByRef output
            ' untouched.
            If pCa Is Nothing Then Return False
            Dim dPI As Double
            dPI = 4.0 * System.Math.Atan(1.0)
            Dim pLine As ILine
            pLine = New Line
            Dim pStart As IPoint, pEnd As IPoint
            pStart = pSegment.FromPoint
            pEnd = pSegment.ToPoint
            pLine.PutCoords(pStart, pEnd)
            ' The direction is the bearing of the chord from FromPoint to ToPoint, not the tangent
            ' direction at the start.
            dDirection = ET_LineGetAngle(pLine)
            dDistance = pLine.Length

            pCa = pSegment
            dDelta = pCa.CentralAngle
            dRadius = pCa.Radius
            ' A half circle would need tan(90 degrees), which is unbounded, so the tangent is
            ' reported as 0 instead.
            If System.Math.Abs(dDelta * 180.0 / dPI) = 180.0 Then
                dTangent = 0.0
            Else
                ' Tangent length is R * tan(delta / 2), with delta still in radians. Example: R =
                ' 100 and delta = 90 degrees gives 100 * tan(45) = 100. This must stay before
                ' dDelta is converted to degrees below.
                dTangent = dRadius * System.Math.Tan(dDelta / 2.0)
            End If
            dDelta = dDelta * 180.0 / dPI
            dArcLength = pCa.Length
            If pCa.IsCounterClockwise = True Then
                sSide = EmbeddedResources.GetText(12249)
            Else
                sSide = EmbeddedResources.GetText(142884)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Given a single line segment, compute the direction angle in degrees. (1-360)
    ''' </summary>
    ''' <param name="pLine">ILine: The Line.</param>
    ''' <returns>Double of 1-360 degrees</returns>
    Public Function ET_LineGetAngle(ByVal pLine As ILine) As Double
        Dim dPI As Double
        dPI = 4.0 * System.Math.Atan(1.0)
        ET_LineGetAngle = pLine.Angle
        ET_LineGetAngle = ET_LineGetAngle * 180.0 / dPI
        'customize to bearing, 0 degrees = due North, 90 = due East -> e.g. GIS -> bearing
        If ET_LineGetAngle < 90.0 Then
            ' ILine.Angle runs counterclockwise from the +X axis. This branch turns it into a
            ' bearing measured clockwise from north. East (0 degrees) gives 90, and north (90
            ' degrees) gives 450 - 90 = 360. So due north comes back as 360 and never 0, unlike
            ' ET_GetAngle, and results lie above 0 and up to 360.
            ET_LineGetAngle = 90.0 - ET_LineGetAngle
        Else
            ET_LineGetAngle = 450.0 - ET_LineGetAngle
        End If
    End Function

    ''' <summary>
    ''' Given a line segment, check that it is not vertical - and compute the slope.
    ''' </summary>
    ''' <param name="pSegment">The line object</param>
    ''' <returns>A double value.</returns>
    Public Function ET_LineZGetSlope(ByVal pSegment As ISegment) As Double
        Dim dPI As Double
        Try
            dPI = 4.0 * Math.Atan(1.0)
            ' This only rejects Nothing. A Nothing or empty segment returns 0, the same as a flat
            ' line.
            If pSegment Is Nothing Then Return 0.0
            If pSegment.IsEmpty = True Then Return 0.0
            Dim pStart As IPoint
            Dim pEnd As IPoint
            pStart = pSegment.FromPoint
            pEnd = pSegment.ToPoint
            Dim pVector As IVector3D
            pVector = New Vector3D
            pVector.ConstructDifference(pEnd, pStart)
            ET_LineZGetSlope = pVector.Inclination
            ' The inclination is converted from radians to degrees, so the result is an angle, not
            ' a rise-over-run ratio.
            ET_LineZGetSlope = ET_LineZGetSlope * 360.0 / (2 * dPI)
            Return ET_LineZGetSlope
        Catch
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Translate an Angle to a string for reporting purposes.
    ''' </summary>
    ''' <param name="dAngle">Double: Angle.</param>
    ''' <param name="sDirType">String: Direction tyep.</param>
    ''' <param name="sDirUnits">String: Direction Units.</param>
    ''' <param name="lPrec">Integer: Decimal precision.</param>
    ''' <returns>String</returns>
    Public Function ET_GetAngleString(ByVal dAngle As Double, ByVal sDirType As String, ByVal sDirUnits As String, ByVal lPrec As Integer) As String
        Try
            'Angle Direction (North, East), (or South, West), (or up..).
            Dim type1 As Integer
            Dim eDirType1 As esriDirectionType
            Select Case sDirType
                Case EmbeddedResources.GetText(142887)
                    type1 = 1
                    eDirType1 = esriDirectionType.esriDTNorthAzimuth
                Case EmbeddedResources.GetText(142912)
                    type1 = 2
                    eDirType1 = esriDirectionType.esriDTSouthAzimuth
                Case EmbeddedResources.GetText(142937)
                    type1 = 3
                    eDirType1 = esriDirectionType.esriDTPolar
                Case EmbeddedResources.GetText(142948)
                    type1 = 4
                    eDirType1 = esriDirectionType.esriDTQuadrantBearing
            End Select
            Dim units1 As Integer
            Dim eDirUnits1 As esriDirectionUnits
            Select Case sDirUnits
                Case EmbeddedResources.GetText(142979)
                    units1 = 9101
                    eDirUnits1 = esriDirectionUnits.esriDURadians
                Case EmbeddedResources.GetText(142994)
                    units1 = 2
                    eDirUnits1 = CType(2, esriDirectionUnits)
                Case EmbeddedResources.GetText(142999)
                    units1 = 3
                    eDirUnits1 = CType(3, esriDirectionUnits)
                Case EmbeddedResources.GetText(143006)
                    units1 = 9105
                    eDirUnits1 = esriDirectionUnits.esriDUGradians
                Case EmbeddedResources.GetText(143023)
                    units1 = 9106
                    eDirUnits1 = esriDirectionUnits.esriDUGons
            End Select
            ' A direction type or unit string matching no case leaves the matching enum variable
            ' at its zero value.
            Dim pAngConv As IAngularConverter
            pAngConv = New AngularConverter
            ' dAngle is always read as a north azimuth in the fixed input unit. A rejected angle
            ' or any error returns an empty string.
            If pAngConv.SetAngle(dAngle, esriDirectionType.esriDTNorthAzimuth, CType(2, esriDirectionUnits)) = False Then
                Return ""
            End If

            ET_GetAngleString = pAngConv.GetString(eDirType1, eDirUnits1, lPrec)
        Catch
            Return ""
        End Try
    End Function
End Module
End Namespace
