' Helpers for raster work: picking an unused temporary raster name by probing the disk, testing
' whether a raster, grid or directory exists, building distance and kernel offset lists, sizing
' and filling flat cell arrays, turning two components into a compass-style angle, and flood-fill
' and ring-search steps over grids. ETR_GetTempRasterName calls ETR_DoesRasterExist on each
' candidate name. ETR_DistanceAdd extends a list made by ETR_Distance. ETR_ReportCheckFailure
' hands off to GeneralTerminateProcess. Most functions catch errors and return a fallback (empty
' string, Nothing, False, True or 0) instead of throwing.
Imports DormeRia

Namespace Hydrology
Module RasterFileTools

    ''' <summary>
    ''' Returns only the file name, without the directory, of the first tempRasterN.img that is
    ''' free. A name is free when it differs from sReserved and has no file set in the temp
    ''' directory. For example, if tempRaster1.img exists and sReserved is "TEMPRASTER2.IMG", the
    ''' result is tempRaster3.img. Any type other than "IMG" gives an empty string.
    ''' </summary>
    Public Function ETR_GetTempRasterName(ByVal sOutputType As String, _
                                             ByVal sReserved As String) As String
        'This function returns the next file in the series

        Dim sDirectory As String
        Dim sName As String
        Dim sPath As String
        Dim i As Long
        Dim doesExist As Boolean

        Dim tempPath As String = String.Empty

        Try
            If (sOutputType = "IMG") Then

                sDirectory = ETR_GetTemp()

                sName = "tempRaster"

                'make sure it's different from any other temp grid stored in the same directory
                doesExist = True
                i = 0
                sPath = sName & i & ".img"
                Do While (doesExist)
                    ' i is raised before the name is built, so numbering starts at 1, not 0.
                    i = i + 1
                    sPath = sName & i & ".img"
                    tempPath = sDirectory & "\" & sPath
                    ' sReserved is compared as a bare file name and ignoring case, and a match
                    ' counts as taken.
                    If (UCase(sPath) <> UCase(sReserved)) Then
                        doesExist = ETR_DoesRasterExist(tempPath, "IMG")
                    Else
                        doesExist = True
                    End If
                Loop
                Return sPath
            Else
                Return String.Empty
            End If
        Catch
            ' A failure gives the same empty string as an unsupported type.
            ETR_WriteLogEntry("utilities.modGlobal.getTempGridName()", "Error getting the next available temp grid name", False)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' A raster counts as present when any of its companion files exists. The kinds are "IMG" and
    ''' "GRID", plus "DIR" for a directory. Unknown types and any error return True, so callers
    ''' treat the path as taken.
    ''' </summary>
    Public Function ETR_DoesRasterExist(ByVal pPath As String, _
                                            ByVal sOutputType As String) As Boolean

        Dim pathS As String
        Dim oldStatus As Boolean

        Try
            If (sOutputType = "IMG") Then
                ' Everything from the first ".img" on is dropped. "C:\t\a.img" becomes "C:\t\a",
                ' and then a.img, a.ig, a.rrd and a.msk are checked.
                If (InStr(1, pPath, ".img") > 0) Then
                    pathS = Left(pPath, InStr(1, pPath, ".img") - 1)
                Else
                    pathS = pPath
                End If
                oldStatus = My.Computer.FileSystem.FileExists(pathS & ".img") Or My.Computer.FileSystem.FileExists(pathS & ".ig") Or My.Computer.FileSystem.FileExists(pathS & ".rrd") Or My.Computer.FileSystem.FileExists(pathS & ".msk")
                If (oldStatus) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (sOutputType = "GRID") Then
                If (InStr(1, pPath, ".") > 0) Then
                    ' The cut is made at the first dot anywhere in the path, including a dot in a
                    ' folder name.
                    pathS = Left(pPath, InStr(1, pPath, ".") - 1)
                Else
                    pathS = pPath
                End If
                oldStatus = My.Computer.FileSystem.FileExists(pathS & ".") Or My.Computer.FileSystem.FileExists(pathS & ".ig") Or My.Computer.FileSystem.FileExists(pathS & ".rrd") Or My.Computer.FileSystem.FileExists(pathS & ".msk")
                If (oldStatus) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (sOutputType = "DIR") Then
                'this is a directory then check if the directory exists
                If (My.Computer.FileSystem.DirectoryExists(pPath)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Catch
            ETR_WriteLogEntry(Err.Description & getGenericErrorMessage(), "utilities.modGlobal.CheckGridExists()", False)
            ' A failed check reports True, so the path is treated as existing.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Builds one octant of offsets: x runs 1..num and y runs 0..x, with weight sqrt(x²+y²). The
    ''' list is then ordered by DistanceComparer. num = 2 gives 5 entries, (1,0), (1,1), (2,0),
    ''' (2,1) and (2,2), and in general num(num+3)/2. Any exception returns Nothing.
    ''' </summary>
    Public Function ETR_Distance(ByVal num As Integer) As List(Of clsDist)

        Dim distance As List(Of clsDist) = New List(Of clsDist)
        Dim x As Integer
        Dim y As Integer

        Dim wgt As Double
        Dim dst As DistanceComparer

        Try
            For x = 1 To num
                For y = 0 To x
                    wgt = Math.Sqrt(x * x + y * y)
                    distance.Add(New clsDist(x, y, wgt))
                Next y
            Next x

            ' Sort them by distance
            dst = New DistanceComparer
            distance.Sort(dst)

            Return distance

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds offsets for x = startValue+1 to startValue+addValue under the same octant rule, then
    ''' re-sorts the whole list. To continue a list from ETR_Distance(num), pass startValue = num.
    ''' For example, startValue 2 and addValue 1 add the four x = 3 entries. On an exception the
    ''' list may already be partly extended when False is returned.
    ''' </summary>
    Public Function ETR_DistanceAdd(ByRef distList As List(Of clsDist), ByVal startValue As Integer, ByVal addValue As Integer) As Boolean

        Dim x As Integer
        Dim y As Integer
        Dim wgt As Double
        Dim dst As DistanceComparer

        Try
            For x = startValue + 1 To startValue + addValue
                For y = 0 To x
                    wgt = Math.Sqrt(x * x + y * y)
                    distList.Add(New clsDist(x, y, wgt))
                Next y
            Next x

            ' Sort them by distance
            dst = New DistanceComparer
            distList.Sort(dst)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#Region "Raster Array Handling"

    ''' <summary>
    ''' Sizes the array to i*j elements (indices 0 to i*j-1) and discards earlier contents, because
    ''' ReDim is used without Preserve. i*j = 0 gives an empty array, and an overflowing product
    ''' returns False.
    ''' </summary>
    Public Function ETR_RedimSingle(ByRef gridArray() As Single, ByVal i As Integer, ByVal j As Integer) As Boolean
        Try
            Dim arrayMax As Integer = i * j - 1
            ReDim gridArray(arrayMax)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sizing rule as ETR_RedimSingle, for Short cells; the Integer and Byte versions below
    ''' follow it too.
    ''' </summary>
    Public Function ETR_RedimShort(ByRef gridArray() As Short, ByVal i As Integer, ByVal j As Integer) As Boolean
        Try
            ReDim gridArray(i * j - 1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ETR_RedimInteger(ByRef gridArray() As Integer, ByVal i As Integer, ByVal j As Integer) As Boolean
        Try
            ReDim gridArray(i * j - 1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ETR_RedimByte(ByRef gridArray() As Byte, ByVal i As Integer, ByVal j As Integer) As Boolean
        Try
            ReDim gridArray(i * j - 1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets every element to initValue. A Nothing array raises an error, which is caught and
    ''' returns False.
    ''' </summary>
    Public Function ETR_InitSingle(ByRef gridArray() As Single, ByVal initValue As Single) As Boolean

        Dim i As Integer
        Dim iMax As Integer
        Try
            iMax = gridArray.Length - 1
            For i = 0 To iMax
                gridArray(i) = initValue
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns (column, row) offsets around a centre cell, with rad = iWidth \ 2. So an even width
    ''' of 4 acts like 5. "square" gives all (2·rad+1)² offsets row by row. "circle" keeps only
    ''' offsets with c²+r² ≤ rad²: at rad 1 it keeps 5 of the 9, dropping the corners, whose
    ''' distance is 2. The type name ignores case, and any other type gives an empty list.
    ''' </summary>
    Public Function ETR_GetKernel(ByVal iWidth As Integer, ByVal sKernelType As String) As List(Of clsXY)

        Dim dists As List(Of clsXY) = New List(Of clsXY)
        Dim c As Integer
        Dim d As Integer
        Dim n As Integer
        Dim r As Integer
        Dim rad As Integer


        'This function gets the row, column offsets to use for an IDW style, overlaping
        'cell search within the input square raster.
        Try
            rad = iWidth \ 2

            ' Square Search
            If (LCase(sKernelType) = "square") Then
                For r = -rad To rad
                    For c = -rad To rad
                        dists.Add(New clsXY(c, r))
                    Next
                Next

                ' Radial Search
            ElseIf (LCase(sKernelType) = "circle") Then
                n = rad * rad
                For r = -rad To rad
                    For c = -rad To rad
                        d = c * c + r * r
                        If d <= n Then
                            dists.Add(New clsXY(c, r))
                        End If
                    Next
                Next
            End If

            Return dists
        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Converts a component pair to degrees. (0,1) gives 180, (1,0) gives 90, (0,-1) gives 0 and
    ''' (-1,0) gives 270. Two zeros give -1, meaning no direction.
    ''' </summary>
    Public Function ETR_AngleRadDeg(ByVal dTop As Double, ByVal dBot As Double) As Double

        Dim dAngle As Double
        Dim PI As Double

        ' 4·atan(1) equals π.
        PI = 4 * Math.Atan(1)

        Try
            ' If one of the divisors is 0.0 then the PI value 
            ' is defined by the other divisior sign (+ or -)

            If ((dTop = 0) And (dBot = 1)) Then
                dAngle = 180.0
            ElseIf ((dTop = 1) And (dBot = 0)) Then
                dAngle = 90.0
            ElseIf ((dTop = 0) And (dBot = -1)) Then
                dAngle = 0
            ElseIf ((dTop = -1) And (dBot = 0)) Then
                dAngle = 270.0
            ElseIf ((dTop = 0) And (dBot = 0)) Then
                dAngle = -1
            Else

                ' With dBot = 0, only the sign of dTop is left to decide, so it selects 90 or 270.
                Select Case dBot

                    Case 0.0

                        If dTop > 0.0 Then
                            dAngle = 90.0
                        ElseIf dTop < 0.0 Then
                            dAngle = 270.0
                        Else
                            dAngle = -1
                        End If

                    Case Else    ' + or - 
                        ' Worked quadrants: top 1, bot 1 gives atan(-1) = -45, and adding 180
                        ' gives 135. top 1, bot -1 gives 45, which is unchanged. top -1, bot -1
                        ' gives -45 + 360 = 315. top -1, bot 1 gives 45 + 180 = 225.
                        dAngle = Math.Atan(-1 * dTop / dBot) ' Calculate the tan of the angle

                        dAngle = dAngle * 180.0 / PI  ' Convert radians into angle degrees

                        ' Determine quadrant 

                        If dBot > 0.0 Then
                            dAngle = 180.0 + dAngle
                        ElseIf dTop < 0.0 Then
                            dAngle = 360 + dAngle
                        End If
                        GoTo Jump

                End Select

            End If
Jump:

            Return dAngle
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & getGenericErrorMessage(), "utilities.modGlobal.AngleRadDeg()", False)
            ' Errors return 0, which is also a valid angle.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Ends a run that the licence check refused: logs sMessage and closes the progress window.
    ''' Returns False, the run's state.
    ''' </summary>
    Public Function GeneralTerminateProcess(ByVal sMessage As String, ByRef frmProg As frmRun) As Boolean
        ETR_WriteLogEntry(sMessage, "GeneralTerminateProcess", True)
        If frmProg IsNot Nothing Then frmProg.Close()
        Return False
    End Function
    ''' <summary>
    ''' Pass-through to GeneralTerminateProcess, so the result is always False, which a caller can
    ''' return as its own result.
    ''' </summary>
    Public Function ETR_ReportCheckFailure(ByVal sMessage As String, ByRef frmProg As frmRun) As Boolean
        Return GeneralTerminateProcess(sMessage, frmProg)
    End Function

    ''' <summary>
    ''' Scanline step of the zone flood: from column i of row j, the run of cells equal to iValue
    ''' is widened left and right, set to iZone and returned as a range; Nothing when cell (i, j)
    ''' does not hold iValue. iMaskGrid is indexed (column, row).
    ''' </summary>
    Public Function ETR_SetCells(ByRef iMaskGrid(,) As Short, ByVal i As Integer, ByVal j As Integer, ByVal iZone As Short, ByVal iValue As Integer) As clsRange
        ' Once a run is set to an iZone different from iValue, its cells no longer match, so a
        ' repeat call there returns Nothing.
        If iMaskGrid(i, j) <> iValue Then Return Nothing
        Dim iX1 As Integer = i, iX2 As Integer = i
        ' Grows left while the neighbour matches, stopping at column 0. In the row [5,7,7,7,5],
        ' starting at i=2 with iValue 7 gives iX1 = 1.
        Do While iX1 > 0 AndAlso iMaskGrid(iX1 - 1, j) = iValue
            iX1 -= 1
        Loop
        ' Grows right up to the last index of the first dimension. In the same row this gives iX2
        ' = 3, and the result is range (j, 1, 3).
        Do While iX2 < UBound(iMaskGrid, 1) AndAlso iMaskGrid(iX2 + 1, j) = iValue
            iX2 += 1
        Loop
        For k As Integer = iX1 To iX2
            iMaskGrid(k, j) = iZone
        Next
        Return New clsRange(j, iX1, iX2)
    End Function

    ''' <summary>
    ''' The cells of the square ring at distance iRadius around (iX, iY) that lie on an iWidth by
    ''' iHeight grid, ordered by their angle from the x axis (0 to 2 pi). Empty when the ring lies
    ''' wholly off the grid.
    ''' </summary>
    Public Function GetSquareRingCells(ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iRadius As Integer) As List(Of clsXY)
        ' Each ring cell has Chebyshev distance exactly iRadius. A ring fully on the grid has
        ' 8·iRadius cells, and radius 0 yields only the centre cell.
        Dim pRing As New List(Of clsXY)
        For iDY As Integer = -iRadius To iRadius
            For iDX As Integer = -iRadius To iRadius
                If Math.Max(Math.Abs(iDX), Math.Abs(iDY)) = iRadius AndAlso iX + iDX >= 0 AndAlso iX + iDX < iWidth AndAlso iY + iDY >= 0 AndAlso iY + iDY < iHeight Then
                    pRing.Add(New clsXY(iX + iDX, iY + iDY))
                End If
            Next
        Next
        ' every ring cell lies in another direction, so no two angles are equal
        Dim pCells() As clsXY = pRing.ToArray()
        Dim dAngles(pCells.Length - 1) As Double
        For i As Integer = 0 To pCells.Length - 1
            ' Atan2 returns -π to π. Adding 2π and taking Mod 2π maps this to [0, 2π), so the
            ' offset (0,-1) goes from -π/2 to 3π/2.
            dAngles(i) = (Math.Atan2(pCells(i).y - iY, pCells(i).x - iX) + 2 * Math.PI) Mod (2 * Math.PI)
        Next
        ' Sorts the angle keys and reorders pCells the same way, so cells come out in angle order.
        Array.Sort(dAngles, pCells)
        Return New List(Of clsXY)(pCells)
    End Function
End Module
End Namespace
