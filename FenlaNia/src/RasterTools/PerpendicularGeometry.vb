' Builds a line of given length at right angles to a segment, starting at the segment's first
' point. ET_PerpLine copies the two points into Vector3 values and takes two candidate ends from
' ET_PerpPoint. ET_PerpPoint gets the segment direction from ET_GetAngleVertex in polar mode,
' turns by its negative with ET_RotatePoint so the segment lies along +X, steps dLen along Y and
' turns back. Angles pass between these methods in degrees.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Friend Module PerpendicularGeometry

    ''' <summary>
    ''' The foot is pP1 whichever way bFrom is set: for False the reversed direction turns the
    ''' normal round, and the changed sign of dLen undoes that. Example: pP1 (2,2), pP2 (5,2) and
    ''' dLen 1 give candidates (2,1) and (2,3). "SideLeft" ends at (2,3), left of the way from pP1
    ''' to pP2, and "SideRight" ends at (2,1). Any other sSide leaves the polyline without points.
    ''' </summary>
    Public Function ET_PerpLine(ByVal pP1 As IPoint, _
                                ByVal pP2 As IPoint, _
                                ByVal sSide As String, _
                                ByVal dLen As Double, _
                                Optional ByVal bFrom As Boolean = True) As IPolyline
        Dim pPt0 As Vector3
        Dim pPt1 As Vector3
        ' Used as two points, not as a box: MinX/MinY holds one candidate end and MaxX/MaxY the
        ' other, unsorted.
        Dim pP As Bounds
        Dim pPerp1 As IPoint
        Dim pPerp2 As IPoint
        Dim pLn As IPolyline
        Try
            pPt0.X = pP1.X
            pPt0.Y = pP1.Y
            pPt1.X = pP2.X
            pPt1.Y = pP2.Y
            If bFrom Then
                pP = ET_PerpPoint(pPt0, pPt1, bFrom, -dLen)
            Else
                pP = ET_PerpPoint(pPt1, pPt0, bFrom, dLen)
            End If
            pPerp1 = New PointClass
            pPerp1.PutCoords(pP.MinX, pP.MinY)
            pPerp2 = New PointClass
            pPerp2.PutCoords(pP.MaxX, pP.MaxY)
            pLn = New Polyline
            If sSide = "SideLeft" Then
                pLn.FromPoint = pP1
                pLn.ToPoint = pPerp2
            ElseIf sSide = "SideRight" Then
                pLn.FromPoint = pP1
                pLn.ToPoint = pPerp1
            End If
            Return pLn
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns foot plus dLen times n in the Min pair and foot minus dLen times n in the Max pair.
    ''' Here n is the unit left normal of the direction p1 to p2, and the foot is p1 when bFrom is
    ''' True, else p2.
    ''' </summary>
    Public Function ET_PerpPoint(ByVal p1 As Vector3, _
                                 ByVal p2 As Vector3, _
                                 ByVal bFrom As Boolean, _
                                 ByVal dLen As Double) As Bounds
        Dim pPt1 As Vector3
        Dim pPt2 As Vector3
        Dim pPP1 As Vector3
        Dim pPP2 As Vector3
        Dim pPerp As Bounds
        Dim dA As Double
        Dim dX As Double
        Dim dY As Double
        Try
            ' Shifting so the smaller X and Y become zero makes the rotation turn about a local
            ' origin. The turn by -dA is undone by the turn by dA, and dX, dY are added back, so
            ' the shift leaves no trace in the result.
            dX = Math.Min(p1.X, p2.X)
            dY = Math.Min(p1.Y, p2.Y)
            pPt1.X = p1.X - dX
            pPt1.Y = p1.Y - dY
            pPt2.X = p2.X - dX
            pPt2.Y = p2.Y - dY

            pPP2.X = pPt2.X
            pPP2.Y = pPt1.Y
            ' In polar mode the angle runs counterclockwise from +X, so after turning by -dA the
            ' segment runs along +X and a step in Y is perpendicular to it.
            dA = ET_GetAngleVertex(pPt1, pPt2, True)

            If bFrom Then
                pPP2.X = pPt1.X
                pPP2.Y = pPt1.Y
            Else
                pPP2.X = pPt2.X
                pPP2.Y = pPt2.Y
            End If
            pPP2 = ET_RotatePoint(pPP2, -dA)

            pPP1.X = pPP2.X
            pPP1.Y = pPP2.Y + dLen
            pPP1 = ET_RotatePoint(pPP1, dA)
            pPP1.X = pPP1.X + dX
            pPP1.Y = pPP1.Y + dY

            pPP2.X = pPP2.X
            pPP2.Y = pPP2.Y - dLen
            pPP2 = ET_RotatePoint(pPP2, dA)
            pPP2.X = pPP2.X + dX
            pPP2.Y = pPP2.Y + dY

            pPerp.MinX = pPP1.X : pPerp.MinY = pPP1.Y
            pPerp.MaxX = pPP2.X : pPerp.MaxY = pPP2.Y

            Return pPerp

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Public Function ET_RotatePoint(ByVal p As Vector3, _
                                   ByVal Angle As Double) As Vector3
        Dim pNewPoint As Vector3
        Dim dSin As Double
        Dim dCos As Double
        Dim dpX As Double, dpy As Double
        Try

            ' Zero returns p as is; any other angle is taken in degrees and turns p
            ' counterclockwise about the origin, e.g. (1,0) by 90 gives (0,1) up to rounding.
            Select Case Angle
                Case Is <> 0
                    dSin = Math.Sin(Angle * Math.PI / 180)
                    dCos = Math.Cos(Angle * Math.PI / 180)
                    dpX = dCos * p.X - dSin * p.Y
                    dpy = dSin * p.X + dCos * p.Y
                    pNewPoint.X = dpX
                    pNewPoint.Y = dpy
                Case Else
                    pNewPoint = p
            End Select
            Return pNewPoint
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' bPolar True gives the counterclockwise angle from +X and False the clockwise bearing from
    ''' +Y, both in [0, 360). Example: p0 (0,0), p1 (-1,1): the product is -1 and dTanAngle is 45,
    ''' so polar mode gives 135 and bearing mode gives 315.
    ''' </summary>
    Public Function ET_GetAngleVertex(ByVal p0 As Vector3, _
                                      ByVal p1 As Vector3, _
                                      ByVal bPolar As Boolean) As Double
        Dim dTanAngle As Double
        Dim dAngle As Double
        Dim dDx As Double
        Dim dDy As Double
        Dim pi As Double = 4 * Math.Atan(1)

        Try
            dDx = p1.X - p0.X
            dDy = p1.Y - p0.Y
            Select Case dDx * dDy 'IN WHICH QUADRANTS
                Case Is > 0 ' BETWEEN 0 AND 90 - DX POSITIVE - DY POSITIVE
                    dTanAngle = Math.Atan(Math.Abs(dDy / dDx)) * (180 / pi)
                    If bPolar Then
                        Select Case dDy
                            Case Is > 0
                                dAngle = dTanAngle
                            Case Else
                                dAngle = 180 + dTanAngle
                        End Select
                    Else
                        Select Case dDy
                            Case Is > 0
                                dAngle = 90 - dTanAngle
                            Case Else
                                dAngle = 90 - dTanAngle + 180
                        End Select
                    End If
                Case Is < 0 ' BETWEEN 90 TO 180 - DX NEGATIVE - DY POSITIVE - OR BETWEEN 270 AND 360 ON POLAR COORDINATE STSTEM
                    dTanAngle = Math.Atan(Math.Abs(dDy / dDx)) * (180 / pi)
                    If bPolar Then
                        Select Case dDy
                            Case Is > 0
                                dAngle = 180 - dTanAngle
                            Case Else
                                dAngle = 360 - dTanAngle
                        End Select
                    Else
                        Select Case dDy
                            Case Is > 0
                                dAngle = dTanAngle + 270
                            Case Else
                                dAngle = dTanAngle + 90
                        End Select
                    End If
                Case Else
                    ' Coincident points arrive here with dDy 0, giving 270 in polar mode and 180
                    ' as a bearing.
                    If dDx = 0 Then ' DX IS EQUAL TO ZERO
                        dTanAngle = 0
                        Select Case dDy ' play with dDY because dDx is 0
                            Case Is > 0
                                If bPolar Then
                                    dAngle = dTanAngle + 90
                                Else
                                    dAngle = dTanAngle
                                End If
                            Case Else
                                If bPolar Then
                                    dAngle = dTanAngle + 270
                                Else
                                    dAngle = dTanAngle + 180
                                End If
                        End Select
                    ElseIf dDy = 0 Then ' DY IS EQUAL TO ZERO
                        dTanAngle = 0
                        Select Case dDx ' play with dDX because dDY is 0
                            Case Is > 0
                                If bPolar Then
                                    dAngle = dTanAngle
                                Else
                                    dAngle = dTanAngle + 90
                                End If
                            Case Else
                                If bPolar Then
                                    dAngle = dTanAngle + 180
                                Else
                                    dAngle = dTanAngle + 270
                                End If
                        End Select
                    End If
            End Select
            ET_GetAngleVertex = dAngle
        Catch
            Return Nothing           'So zero is the danger value
        End Try
    End Function

End Module
End Namespace
