' Computes volumes and areas above and below a reference level over a triangulated surface, and
' builds per-polygon 3D outputs from such a surface. The two volume functions walk triangles,
' either by index from an ITin or as polygon features of a triangle feature class, and pass each
' one to ET_GetVolume, adding its results to ByRef totals. The ITin entry points first turn the
' TIN into a temporary triangle feature class with ET_TinToFC, hand that to the feature-class
' routine, then delete it. ET_PolygonToMultipatchETTIN aligns spatial references and clips the
' surface to the polygons. For each polygon it then gathers the triangles whose center point lies
' inside, summarises their slope and area values, and writes one feature as a multipatch or as the
' polygon itself. Progress dialogs and cursors are released in Finally blocks.
Option Explicit On
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Namespace RasterTools
Partial Module TinVolumeCalculator
    ''' <summary>
    ''' Walks every triangle of an ITin by index and drops those outside the data area, those that
    ''' are empty and those with a NaN node height. It passes the rest to ET_GetVolume with the
    ''' triangle's ring and planimetric area. Results are added onto the four ByRef totals without
    ''' clearing them first, so callers must pass zeros to get totals for this TIN alone. Returns
    ''' False on no triangles, cancel or exception.
    ''' </summary>
    Public Function ET_VolumeOfEsriTin(ByVal pInTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal dLevel As Double, ByRef dABelow As Double, ByRef dAAbove As Double, _
                                ByRef dVolBelow As Double, ByRef dVolAbove As Double) As Boolean
        'Description:  Calculate volumes at a given level in a tin 
        '   Factor attributes for each tin triangle and accumulates total.
        'Dependencies:ET_GetVolume
        'Assumes:       The input tin has 3 dimensions.
        Dim bReturnVal As Boolean
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim dArea As Double, dSurfArea As Double
        Dim pAdvTin As ESRI.ArcGIS.Geodatabase.ITinAdvanced2
        Dim pRing As IRing
        Dim pTinTri As ITinTriangle
        Dim pTinNode As ITinNode
        Dim pPtColl As IPointCollection
        Dim nTri As Integer
        Dim bAt3D As Boolean
        Dim bIsin As Boolean
        Dim i As Integer = 0
        Dim nstart As Integer
        Dim nt As Integer

        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor = Nothing
        Dim pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = Nothing
        Dim pProDlg As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
        Dim sMess As String
        Dim dVolumeAbove As Double
        Dim dVolumeBelow As Double
        Try
            ' Viewed as ITinAdvanced2 for TriangleCount and index-based GetTriangle access.
            pAdvTin = pInTin
            nTri = pAdvTin.TriangleCount
            ' An empty TIN is rejected before any progress dialog exists, so the Finally release
            ' then receives Nothing references.
            If nTri = 0 Then
                LogFile.ET_WriteLogEntry("There are no triangles in the surface." & vbNewLine & _
                                        "Aborting.", ".ET_VolumeOfEsriTin", False)
                Return False
            End If
            sMess = "Reading input surface."
            bReturnVal = ArcGisHelpers.ET_InitProgDialogNonCan2(pProDlg, pStepPro, pTrackCancel, nTri, 1, sMess, "", True)
            'TIN triangles are indexed from 1.
            For nstart = 1 To nTri
                ' i counts triangles already handled, so for N triangles the first message reads
                ' "0 of N processed."
                pStepPro.Message = CStr(i) & _
                    " of " & CStr(nTri) & _
                    " processed."
                ' Continue is checked before the triangle is read. A cancel leaves the current
                ' triangle unprocessed and exits with bReturnVal False, which the test after the
                ' loop turns into a logged abort.
                bReturnVal = pTrackCancel.Continue
                pStepPro.Step()
                If Not bReturnVal Then Exit For
                pTinTri = pAdvTin.GetTriangle(nstart)
                ' The inside-data-area and non-empty tests are chained, so a triangle must pass
                ' both before its nodes are read.
                bIsin = pTinTri.IsInsideDataArea
                If bIsin Then
                    bIsin = Not pTinTri.IsEmpty
                End If
                If bIsin Then
                    ' A node with a NaN Z rejects the whole triangle, so only triangles with three
                    ' numeric heights reach ET_GetVolume.
                    For nt = 0 To 2 'Triangle is zero indexed for the nodes, zero, one and two.
                        pTinNode = pTinTri.Node(nt)
                        x = pTinNode.X
                        y = pTinNode.Y
                        z = pTinNode.Z
                        If Double.IsNaN(z) Then bIsin = False : Exit For
                    Next nt
                End If
                If bIsin Then 'Get the plane properties
                    ' A fresh Ring receives the triangle's outline from QueryAsRing, then is
                    ' viewed as an IPointCollection for ET_GetVolume.
                    pRing = New Ring
                    pTinTri.QueryAsRing(pRing)
                    pPtColl = pRing
                    ' The area outputs are zeroed for each triangle, so values from the previous
                    ' triangle are not passed in.
                    dArea = 0
                    dSurfArea = 0
                    bAt3D = TinVolumeTools.ET_GetVolume(pPtColl, pTinTri.Area, dLevel, dVolumeBelow, dVolumeAbove, dArea, dSurfArea)
                    ' Only triangles for which ET_GetVolume returns True contribute. Each volume
                    ' is rounded to six decimals before it is added, e.g. 2.71828183 adds
                    ' 2.718282. Math.Round rounds half to even by default.
                    If bAt3D Then
                        dVolAbove = dVolAbove + Math.Round(dVolumeAbove, 6)
                        dVolBelow = dVolBelow + Math.Round(dVolumeBelow, 6)
                        dABelow = dABelow + dArea
                        dAAbove = dAAbove + dSurfArea
                    End If
                End If
                i = i + 1
            Next nstart
            ' Here bReturnVal holds the last Continue result, since nTri is at least 1 and every
            ' pass reads Continue.
            If Not bReturnVal Then
                LogFile.ET_WriteLogEntry("Function aborted.", ".ET_VolumeOfEsriTin", False)
                Return False
            End If

            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), ".ET_VolumeOfEsriTin", False)
            Return False
        Finally

            bReturnVal = ArcGisHelpers.ET_ReleaseProgDialog(pProDlg, pStepPro, pTrackCancel)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same accumulation as ET_VolumeOfEsriTin, but reads each triangle as a polygon
    ''' feature from a feature class and zeroes the four totals first. Each polygon is handed to
    ''' ET_GetVolume as a point collection, with its IArea.Area as the planimetric area.
    ''' </summary>
    Public Function ET_VolumeOfETTin(ByVal pSurfaceFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal dLevel As Double, ByRef dABelow As Double, ByRef dAAbove As Double, _
                ByRef dVolBelow As Double, ByRef dVolAbove As Double) As Boolean
        'Description:  Calculate volumes at a given level in a tin 
        '   Factor attributes for each surface area and accumulates total; uses TIN feature class
        'Dependencies:ET_GetVolume
        'Assumes:       The input surface has 3 dimensions.  Input tin must contain triangles not rings.
        Dim bReturn As Boolean
        Dim bVolOk As Boolean
        Dim dBel As Double
        Dim dAbv As Double
        Dim dTriArea As Double, dSurfArea As Double
        Dim pSrcPoly As IPolygon
        Dim pGeomColl As IPointCollection
        Dim pAreaGeom As IArea
        Dim pFeat As IFeature
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pGeoData As IGeoDataset
        Dim pSref As ISpatialReference
        Dim pProDlg As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor = Nothing
        Dim pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = Nothing
        Dim iCount As Integer
        Dim iStart As Long

        Try
            pGeoData = pSurfaceFC
            pSref = pGeoData.SpatialReference
            ' FeatureCount(Nothing) counts all rows and sizes the progress bar. Zero features
            ' aborts before any dialog is shown.
            iCount = pSurfaceFC.FeatureCount(Nothing)
            If iCount = 0 Then
                LogFile.ET_WriteLogEntry("The input surface feature class has no features!", ".ET_VolumeOfETTin", False)
                Return False
            End If
            bReturn = ArcGisHelpers.ET_InitProgDialogNonCan2(pProDlg, pStepPro, pTrackCancel, iCount, 1, "Reading input surface.", "", True)
            ' The non-recycling cursor (False) returns a separate feature object for each row.
            pFCursor = pSurfaceFC.Search(Nothing, False)
            pFeat = pFCursor.NextFeature
            iStart = 0
            dVolAbove = 0
            dVolBelow = 0
            dABelow = 0
            dAAbove = 0
            Do Until pFeat Is Nothing
                ' ShapeCopy gives a copy of the geometry, so the point-collection view passed on
                ' is not the feature's own shape object.
                pSrcPoly = pFeat.ShapeCopy
                pAreaGeom = pSrcPoly
                ' Empty shapes are skipped without stepping the progress bar, but iStart still
                ' counts them. The message therefore reflects features read rather than features
                ' measured.
                If Not pSrcPoly.IsEmpty Then
                    pStepPro.Message = (CStr(iStart) & " of " & CStr(iCount) & " processed.")
                    ' If every shape is empty, Continue is never read and the result after the
                    ' loop rests on the value returned by ET_InitProgDialogNonCan2.
                    bReturn = pTrackCancel.Continue
                    pStepPro.Step()
                    If Not bReturn Then Exit Do
                    dTriArea = 0
                    dSurfArea = 0
                    pGeomColl = pSrcPoly
                    ' dTriArea and dSurfArea are reset for each feature. The two area results go
                    ' to dABelow and dAAbove, and the volumes are rounded to six decimals as in
                    ' ET_VolumeOfEsriTin.
                    bVolOk = TinVolumeTools.ET_GetVolume(pGeomColl, pAreaGeom.Area, dLevel, dBel, dAbv, dTriArea, dSurfArea)
                    If bVolOk Then
                        dVolAbove = dVolAbove + Math.Round(dAbv, 6)
                        dVolBelow = dVolBelow + Math.Round(dBel, 6)
                        dABelow = dABelow + dTriArea
                        dAAbove = dAAbove + dSurfArea
                    End If
                End If
                pFeat = pFCursor.NextFeature
                iStart = iStart + 1
            Loop
            If Not bReturn Then
                LogFile.ET_WriteLogEntry("Function aborted.", ".ET_VolumeOfETTin", False)
                Return False
            End If
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), ".ET_VolumeOfETTin", False)
            Return False
        Finally
            ' The cursor is released in Finally, so an exception mid-loop still frees it.
            ArcGisHelpers.ET_ReleaseObject(pFCursor)
            bReturn = ArcGisHelpers.ET_ReleaseProgDialog(pProDlg, pStepPro, pTrackCancel)
        End Try
    End Function
    ''' <summary>
    ''' Passes the triangle feature class first and the polygon class second to ET_LoadTriangles,
    ''' together with the level, the optional level field name and a False flag. Returns its feature
    ''' class or Nothing.
    ''' </summary>
    Public Function ETS_VolumeOfPolygonsETTin(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pInTinFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutFName As String, _
                                              ByVal dLevel As Double, Optional ByVal sLevelField As String = "", Optional ByVal sMessage As String = "") As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Try
            Dim pTempFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            pTempFC = ET_LoadTriangles(pInTinFC, pFC, sOutFName, sLevelField, dLevel, False)
            If pTempFC Is Nothing Then
                sMessage = "Function failed!"
            End If
            Return pTempFC
        Catch ex As Exception
            Dim sMsg As String
            Dim bBool As Boolean
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            ' Errors are logged under this function's name and Nothing is returned rather than
            ' rethrown.
            bBool = LogFile.ET_WriteLogEntry(sMsg, ".ETS_VolumeOfPolygonsETTin", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts the ITin into a temporary triangle feature class, runs on it the same
    ''' ET_LoadTriangles step as ETS_VolumeOfPolygonsETTin, and deletes the temporary class
    ''' afterwards.
    ''' </summary>
    Public Function ETS_VolumeOfPolygonsEsriTin(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pInTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal sOutFName As String, _
                                              ByVal dLevel As Double, Optional ByVal sLevelField As String = "", Optional ByVal sMessage As String = "") As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pTempFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pIGeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pDS As ESRI.ArcGIS.Geodatabase.IDataset
            ' The same object is read through IDataset for its browse name and through IGeoDataset
            ' for its spatial reference, because ET_TinToFC takes the name, not the ITin.
            pDS = pInTin
            Dim sInTinName As String = pDS.BrowseName
            pIGeoDS = pInTin
            pSRef = pIGeoDS.SpatialReference
            Dim sTempFC As String = FieldConverter.ET_GetTempLayerFilename("tmpFC", sOutFName)
            Dim pTinFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = ConversionFlags.ET_TinToFC(sInTinName, pSRef, sTempFC, 0, 0, sMessage)
            If pTinFC Is Nothing Then
                sMessage = "Function failed!"
                Return Nothing
            End If
            pTempFC = ET_LoadTriangles(pTinFC, pFC, sOutFName, sLevelField, dLevel, False)
            ' The temporary triangles are deleted before the null check, so they are removed
            ' whether or not ET_LoadTriangles produced a result.
            WorkspaceTypeResolver.ET_DeleteShapeFile(pTinFC)
            If pTempFC Is Nothing Then
                sMessage = "Function failed!"
                Return Nothing
            End If
            Return pTempFC
        Catch ex As Exception
            Dim sMsg As String
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            LogFile.ET_WriteLogEntry(sMsg, ".ETS_VolumeOfPolygonsEsriTin", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs ET_PolygonToMultipatchETTIN with "MULTIPATCH", which makes each output feature's shape
    ''' the triangle multipatch built for its polygon. On Nothing, sMessage is set to "Function
    ''' failed!" for the caller.
    ''' </summary>
    Public Function ETS_PolygonToMultipatchETTIN(ByVal pPgFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pSurfaceFCIn As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutFName As String, ByRef sMessage As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pRetFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim sGeomName As String
        Try
            sGeomName = "MULTIPATCH"
            pRetFC = ET_PolygonToMultipatchETTIN(pPgFC, pSurfaceFCIn, sOutFName, sGeomName, sMessage)
            If pRetFC Is Nothing Then
                sMessage = "Function failed!"
            End If
            Return pRetFC
        Catch ex As Exception
            Dim sMsg As String
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            LogFile.ET_WriteLogEntry(sMsg, ".ETS_VolumeOfPolygonsETTin", False)
            Return Nothing
        End Try
    End Function

    Public Function ETS_PolygonToMultipatchEsriTIN(ByVal pPgFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pInTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal sOutFName As String, ByRef sMessage As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        'Description:Do a Tin to Multipatch of the parts of a tin which are in the extent of a polygon feature class.
        'Dependencies:ET_PolygonToMultipatchETTIN, ET_TinToFC, ET_DeleteShapeFile
        Try
            Dim pIGeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pDS As ESRI.ArcGIS.Geodatabase.IDataset
            pDS = pInTin
            Dim sInTinName As String = pDS.BrowseName
            pIGeoDS = pInTin
            pSRef = pIGeoDS.SpatialReference
            Dim sTempFC As String = FieldConverter.ET_GetTempLayerFilename("tmpFC", sOutFName)
            ' ET_TinToFC is given the TIN's browse name and spatial reference. A Nothing result
            ' ends the call before any output is built.
            Dim pTinFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = ConversionFlags.ET_TinToFC(sInTinName, pSRef, sTempFC, 0, 0, sMessage)
            If pTinFC Is Nothing Then
                Return Nothing
            End If
            Dim sGeomName As String = "MULTIPATCH"
            Dim pMP As ESRI.ArcGIS.Geodatabase.IFeatureClass
            ' The temporary triangle class is deleted right after ET_PolygonToMultipatchETTIN
            ' returns, whatever its result.
            pMP = ET_PolygonToMultipatchETTIN(pPgFC, pTinFC, sOutFName, sGeomName, sMessage)
            WorkspaceTypeResolver.ET_DeleteShapeFile(pTinFC)
            Return pMP
        Catch ex As Exception
            Dim sMsg As String
            Dim bBool As Boolean
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            bBool = LogFile.ET_WriteLogEntry(sMsg, ".ET_PolygonToMultipatchEsriTIN", False)
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Works like ETS_PolygonToMultipatchETTIN but passes ":ET3Dchars". Output features then keep
    ''' the source polygon shape, and only their attributes describe the surface. The bSaveToRaster
    ''' flag given to the output builder follows ET_FCHasZ on the polygon class instead of being
    ''' forced True.
    ''' </summary>
    Public Function ETS_Polygon3DCharsETTin(ByVal pPgFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pSurfaceFCIn As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                          ByVal sOutFName As String, ByRef sMessage As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pRetFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim sGeomName As String
        Try
            sGeomName = ":ET3Dchars"
            pRetFC = ET_PolygonToMultipatchETTIN(pPgFC, pSurfaceFCIn, sOutFName, sGeomName, sMessage)
            If pRetFC Is Nothing Then
                sMessage = "Function failed!"
            End If
            Return pRetFC
        Catch ex As Exception
            Dim sMsg As String
            Dim bBool As Boolean
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            bBool = LogFile.ET_WriteLogEntry(sMsg, ".ETS_VolumeOfPolygonsETTin", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts the ITin to a temporary triangle class, calls ET_PolygonToMultipatchETTIN with
    ''' ":ET3Dchars", then deletes the temporary class.
    ''' </summary>
    Public Function ETS_Polygon3DCharsEsriTIN(ByVal pPgFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pInTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal sOutFName As String, ByRef sMessage As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pIGeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pDS As ESRI.ArcGIS.Geodatabase.IDataset
            pDS = pInTin
            Dim sInTinName As String = pDS.BrowseName
            pIGeoDS = pInTin
            pSRef = pIGeoDS.SpatialReference
            Dim sTempFC As String = FieldConverter.ET_GetTempLayerFilename("tmpFC", sOutFName)
            Dim pTinFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = ConversionFlags.ET_TinToFC(sInTinName, pSRef, sTempFC, 0, 0, sMessage)
            If pTinFC Is Nothing Then Return Nothing
            Dim sGeomName As String = ":ET3Dchars"
            Dim pMP As ESRI.ArcGIS.Geodatabase.IFeatureClass
            pMP = ET_PolygonToMultipatchETTIN(pPgFC, pTinFC, sOutFName, sGeomName, sMessage)
            WorkspaceTypeResolver.ET_DeleteShapeFile(pTinFC)
            Return pMP
        Catch ex As Exception
            Dim sMsg As String
            Dim bBool As Boolean
            sMsg = ex.Message & ArcGisHelpers.ET_GetVerString()
            bBool = LogFile.ET_WriteLogEntry(sMsg, ".ET_PolygonToMultipatchEsriTIN", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one output feature per polygon from the surface triangles whose center point lies
    ''' inside it. Polygons are first brought into the surface's spatial reference, and the surface
    ''' is clipped once to all polygons. Each polygon then selects and interpolates its own
    ''' triangles into temporary classes that are deleted after use. Returns the output in the
    ''' polygon's spatial reference, or Nothing on a mismatch, empty input or error.
    ''' </summary>
    Public Function ET_PolygonToMultipatchETTIN(ByVal pPgFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pSurfaceFCIn As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                        ByVal sOutFName As String, ByVal sOutGeom As String, ByRef sMessage As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        'Description:Intersect two feature classes' geometry, put the intersection result in a new feature class.
        'Polygon geometry and Surface XY extent are intersected and selected with it.
        'Dependencies:ET_CreateMultipatchFC, ET_SelectWithGeomExport, ET_PolygonToTinInterpolate, ET_GetTriangleChars
        Dim pOutSurfFC As ESRI.ArcGIS.Geodatabase.IFeatureClass '  This would be the polygon FC in the spatial reference of the surface
        Dim pClipSurfFC As ESRI.ArcGIS.Geodatabase.IFeatureClass '  This would be the surface FC clipped to the polygons
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim i As Integer
        Dim iCount As Integer
        Dim sFN As String
        Dim bReturnVal As Boolean
        Dim bProjected As Boolean
        Dim pSrcPoly As ESRI.ArcGIS.Geometry.IPolygon
        Dim pPolygon3D As ESRI.ArcGIS.Geometry.IPolygon
        Dim pFBAreaFull As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = Nothing
        Dim pFCurAreaInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pFeatCl As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFC2 As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim dMinSlope As Double
        Dim dMaxSlope As Double
        Dim dMsarea As Double
        Dim dMparea As Double
        Dim dAvgSlope As Double
        Dim dArea As Double
        Dim dSurfArea As Double
        Dim pPtColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pTempFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pRelOp As ESRI.ArcGIS.Geometry.IRelationalOperator
        Dim pPtComputed As ESRI.ArcGIS.Geometry.IPoint
        Dim pGeomPatch As ESRI.ArcGIS.Geometry.IGeometryCollection
        Dim pGeomTri As ESRI.ArcGIS.Geometry.IGeometry
        Dim pSRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pPgCollection As ESRI.ArcGIS.Geometry.IPointCollection
        Dim bSaveToRaster As Boolean
        Dim sTriFName As String
        Dim pTriStrip As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pTriFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pSearCur As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pTriFeat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim sFC1FileName As String
        Dim sMaxSlope As String
        Dim pGeoData As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Try
            sMaxSlope = "Degrees"
            pGeoData = pPgFC
            pSRef = pGeoData.SpatialReference
            pGeoData = pSurfaceFCIn
            Dim pSRefSurface As ISpatialReference = pGeoData.SpatialReference
            Dim dictRepFieldMapPGFC As New Dictionary(Of String, String) 'polygon fc
            Dim dictRepFieldMapSRFC As Dictionary(Of String, String) 'surface fc
            ' There are three cases. Identical references use the polygons as they are. The same
            ' geographic system with a different projection reprojects the polygons into the
            ' surface reference as "proj_Polys.shp" and sets bProjected, so results are projected
            ' back at the end. Anything else aborts.
            If ArcGisHelpers.ET_CompareSrefs(pSRef, pSRefSurface) Then
                bProjected = False
                pOutSurfFC = pPgFC
                sFC1FileName = "FC"

            Else 'sref are not equal
                If ArcGisHelpers.ET_CompareGCS(pSRef, pSRefSurface) Then 'same gcs different projection
                    bProjected = True
                    'create projected fc, with same spatial reference as pSurfaceFCIn
                    pOutSurfFC = FieldConverter.ET_ReprojectFC(pPgFC, sOutFName, "proj_Polys.shp", pSRefSurface, dictRepFieldMapPGFC, False, False)
                    sFC1FileName = "proj_Polys.shp"
                Else
                    LogFile.ET_WriteLogEntry("Spatial reference mismatch!", ".ET_PolygonToMultipatchETTIN", False)
                    Return Nothing
                End If
            End If
            Dim pRingColl As IGeometryCollection
            ' The result of ET_GetPolygonCollection is the clip geometry for the whole surface.
            ' Nothing or zero geometries leaves nothing to clip with, so the call aborts.
            pRingColl = TinVolumeTools.ET_GetPolygonCollection(pOutSurfFC)
            If pRingColl Is Nothing Then
                LogFile.ET_WriteLogEntry("Function aborted. Exiting subroutine.", ".ET_PolygonToMultipatchETTIN", False)
                Return Nothing
            ElseIf pRingColl.GeometryCount = 0 Then
                LogFile.ET_WriteLogEntry("Function aborted. Exiting subroutine.", ".ET_PolygonToMultipatchETTIN", False)
                Return Nothing
            End If
            ' Clipping once to all polygons means each per-polygon selection below searches only
            ' pClipSurfFC. This clipped class is deleted after the polygon loop.
            pClipSurfFC = TinVolumeTools.ET_SelectWithGeomExport(pSurfaceFCIn, sOutFName, pRingColl, "proj_Polys.shp", sMaxSlope, False)
            If pClipSurfFC Is Nothing Then
                LogFile.ET_WriteLogEntry("Function failed. Exiting subroutine.", ".ET_PolygonToMultipatchETTIN", False)
                Return Nothing
            End If
            dictRepFieldMapPGFC = New Dictionary(Of String, String)
            dictRepFieldMapSRFC = New Dictionary(Of String, String)
            Dim pFields As IFields = pOutSurfFC.Fields
            Dim pField As IField
            ' Dictionary.Add throws on a repeated key, but field names within one feature class
            ' are distinct, so each name is added once.
            For i = 0 To pFields.FieldCount - 1
                pField = pFields.Field(i)
                dictRepFieldMapSRFC.Add(pField.Name, "")
            Next

            iCount = pOutSurfFC.FeatureCount(Nothing)
            If iCount = 0 Then
                LogFile.ET_WriteLogEntry("The input surface feature class has no features!", ".ET_PolygonToMultipatchETTIN", False)
                Return Nothing
            End If
            ' Three creation paths follow. Projected runs use the surface reference. A "tmpFC"
            ' workspace uses the polygon reference. Otherwise a new class is made with the polygon
            ' reference after its Z domain is set.
            sFN = WorkspaceTypeResolver.ET_GetWorkspaceType(sOutFName)
            ' bSaveToRaster is forced True for multipatch output. For attribute-only output it
            ' follows whether the polygon class in use, possibly reprojected, has Z values.
            If sOutGeom = "MULTIPATCH" Then
                bSaveToRaster = True
            Else
                bSaveToRaster = ArcGisHelpers.ET_FCHasZ(pOutSurfFC)
            End If

            If bProjected = True Then
                pFeatCl = FieldConverter.ET_CreateMultipatchFC(sOutFName, "ofd1", sOutGeom, pSRefSurface, "proj_Polys.shp", bSaveToRaster, False, Nothing)
            ElseIf sFN = "tmpFC" Then
                pFeatCl = FieldConverter.ET_CreateMultipatchFC(sOutFName, "ofd1", sOutGeom, pSRef, "FC", bSaveToRaster, False, Nothing)
            Else
                ' The Z domain is set to -1,000,000,000 to 999,999,999 on pSRef before the new
                ' class is created with it.
                pSRef.SetZDomain(-1000000000.0, 999999999.0)
                pFeatCl = FieldConverter.ET_CreateNewMultipatchFC(sOutFName, "ofd1", sOutGeom, pSRef, "FC", bSaveToRaster, False, Nothing)
            End If
            If pFeatCl Is Nothing Then Return Nothing
            ' Five Double fields receive the per-polygon statistics. Their indexes are then looked
            ' up by name, and FindField returns -1 for a name that is not present.
            WorkspaceTypeResolver.ET_AddField(pFeatCl, "eslimit", "Double", 16, 5, "", 0)
            WorkspaceTypeResolver.ET_AddField(pFeatCl, "eslimit_1", "Double", 16, 5, "", 0)
            WorkspaceTypeResolver.ET_AddField(pFeatCl, "msarea", "Double", 16, 5, "", 0)
            WorkspaceTypeResolver.ET_AddField(pFeatCl, "mparea", "Double", 16, 5, "", 0)
            WorkspaceTypeResolver.ET_AddField(pFeatCl, "Areaparea", "Double", 16, 5, "", 0)

            'Define the field indexes of the output fc.
            Dim iElimit As Integer = pFeatCl.FindField("eslimit")
            Dim iElimit_1 As Integer = pFeatCl.FindField("eslimit_1")
            Dim iMsarea As Integer = pFeatCl.FindField("msarea")
            Dim iMparea As Integer = pFeatCl.FindField("mparea")
            Dim iAreaparea As Integer = pFeatCl.FindField("Areaparea")
            pFCursor = pOutSurfFC.Search(Nothing, False)
            pFeat = pFCursor.NextFeature
            ' Insert(True) opens a buffered insert cursor, so rows may stay in memory until Flush
            ' or release. One feature buffer is reused and overwritten for every polygon.
            pFCurAreaInsert = pFeatCl.Insert(True)
            pFBAreaFull = pFeatCl.CreateFeatureBuffer
            i = 1
            Dim dElimit As Double, dElimit_1 As Double
            Dim dOutMsarea As Double, dOutAreaparea As Double, dOutMparea As Double
            ' eslimit tracks a minimum, so it starts at 1e19; eslimit_1 tracks a maximum, so it
            ' starts at -1e19. Both are reset again for each polygon inside the loop.
            dElimit = 1.0E+19
            dElimit_1 = -1.0E+19
            dOutMsarea = 0.0
            dOutAreaparea = 0.0
            dOutMparea = 0.0
            Dim dPI As Double = 4 * Math.Atan(1)
            Do Until pFeat Is Nothing
                ' pSrcPoly serves as the spatial filter and as the containment test through
                ' IRelationalOperator. For non-multipatch output it is also the shape written.
                pSrcPoly = pFeat.Shape 'clip polygon to be used as spatial filter on triangles
                pRelOp = pSrcPoly
                ' In this polygon's extent, select the intersecting tin triangles
                pTempFC = TinVolumeTools.ET_SelectWithGeomExport(pClipSurfFC, sOutFName, pSrcPoly, "proj_Polys.shp", sMaxSlope, True)
                sTriFName = FieldConverter.ET_GetTempLayerFilename("tmpFC", sOutFName)
                pTriFC = TinVolumeTools.ET_PolygonToTinInterpolate(pTempFC, sTriFName, "proj_Polys.shp", pSrcPoly, "Interpolate")
                If Not pTriFC Is Nothing Then
                    pGeomPatch = New MultiPatch
                    pSearCur = pTriFC.Search(Nothing, False)
                    pTriFeat = pSearCur.NextFeature()
                    dElimit = 1.0E+19
                    dElimit_1 = -1.0E+19
                    dOutMsarea = 0.0
                    dOutAreaparea = 0.0
                    dOutMparea = 0.0
                    'Create the attribute data records
                    Do Until pTriFeat Is Nothing
                        pPolygon3D = pTriFeat.Shape

                        pPtComputed = TinVolumeTools.ET_GetTriangleCenter(pPolygon3D)
                        If Not pPtComputed Is Nothing Then
                            ' A triangle is kept or dropped whole by testing only the point from
                            ' ET_GetTriangleCenter. A triangle straddling the boundary counts
                            ' fully when that point is inside and not at all otherwise.
                            If pRelOp.Contains(pPtComputed) Then 'process when contained.

                                ' A failed characteristics call jumps past the accumulation, so
                                ' that triangle adds neither statistics nor geometry.
                                bReturnVal = TinVolumeTools.ET_GetTriangleChars(pPolygon3D, dMinSlope, dMaxSlope, dMsarea, dMparea, dAvgSlope, dArea, dSurfArea, 45, 315)
                                If Not bReturnVal Then GoTo ContinueNextTriangle
                                ' For each polygon, eslimit is the smallest dMaxSlope, eslimit_1
                                ' the largest dMsarea and msarea the largest dMinSlope but never
                                ' below 0. Areaparea is the sum of dMparea and mparea the sum of
                                ' dAvgSlope. Take two kept triangles with dMaxSlope 12 and 30,
                                ' dMsarea 5 and 8, and dMparea 2.5 and 4: they give eslimit 12,
                                ' eslimit_1 8 and Areaparea 6.5.
                                If dMaxSlope < dElimit Then dElimit = dMaxSlope
                                If dMsarea > dElimit_1 Then dElimit_1 = dMsarea
                                If dMinSlope > dOutMsarea Then dOutMsarea = dMinSlope
                                dOutAreaparea = dOutAreaparea + dMparea
                                dOutMparea = dOutMparea + dAvgSlope
                                'Triangle points, Triangle strip geom type
                                pPgCollection = TinVolumeTools.ET_TriangleAsPointColl(pPolygon3D)
                                'Create a geom to add to the Multipatch geometry.
                                pTriStrip = New TriangleStrip
                                ' Each kept triangle's three points form one TriangleStrip part,
                                ' so the polygon's multipatch has one part per kept triangle.
                                pTriStrip.AddPointCollection(pPgCollection)
                                pGeomTri = pTriStrip
                                pGeomPatch.AddGeometry(pGeomTri)
                            End If
                        End If
ContinueNextTriangle:
                        pTriFeat = pSearCur.NextFeature()
                    Loop
                    ' A polygon with no kept triangles writes no row, and its statistics are
                    ' discarded.
                    If pGeomPatch.GeometryCount > 0 Then
                        ' write the polygon attributes as well as the geometry to the new feature.
                        pFBAreaFull.Value(iElimit) = dElimit
                        pFBAreaFull.Value(iElimit_1) = dElimit_1
                        pFBAreaFull.Value(iMsarea) = dOutMsarea
                        pFBAreaFull.Value(iAreaparea) = dOutAreaparea
                        pFBAreaFull.Value(iMparea) = dOutMparea
                        If sOutGeom = "MULTIPATCH" Then
                            'geometry is a multipatch
                            pFBAreaFull.Shape = pGeomPatch
                        Else
                            pFBAreaFull.Shape = pSrcPoly
                        End If
                        Dim pNewFeature As Object
                        ' Nothing from the previous polygon survives in the buffer, since all five
                        ' fields and the shape are set before each insert.
                        pNewFeature = pFCurAreaInsert.InsertFeature(pFBAreaFull)
                    End If
                    ' The triangle cursor is released before its class is deleted. Both
                    ' temporaries for this polygon are removed before the next polygon.
                    ArcGisHelpers.ET_ReleaseObject(pSearCur)
                    pSearCur = Nothing
                    WorkspaceTypeResolver.ET_DeleteShapeFile(pTriFC)
                    WorkspaceTypeResolver.ET_DeleteShapeFile(pTempFC)
                End If
                pFeat = pFCursor.NextFeature
            Loop
            WorkspaceTypeResolver.ET_DeleteShapeFile(pClipSurfFC)
            If bProjected = True Then
                'Project the results to the original coordinate system.
                pFCurAreaInsert.Flush()
                dictRepFieldMapPGFC = New Dictionary(Of String, String)
                pFC2 = FieldConverter.ET_ReprojectFC(pFeatCl, sOutFName, "FC.shp", pSRef, dictRepFieldMapPGFC, bSaveToRaster, False)
                'Delete the intermediate temp feature classes.
                WorkspaceTypeResolver.ET_DeleteShapeFile(pOutSurfFC)
                WorkspaceTypeResolver.ET_DeleteShapeFile(pFeatCl)
            Else
                ' With matching references, the output class is returned as created, without
                ' reprojection.
                pFC2 = pFeatCl
            End If
            Return pFC2
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), ".ET_PolygonToMultipatchETTIN", False)
            Return Nothing
        Finally
            ' Finally releases both cursors, the buffer and the insert cursor on every exit path,
            ' including the early Returns, when they may still be Nothing.
            ArcGisHelpers.ET_ReleaseObject(pFCursor)
            ArcGisHelpers.ET_ReleaseObject(pSearCur)
            ArcGisHelpers.ET_ReleaseObject(pFBAreaFull)
            ArcGisHelpers.ET_ReleaseObject(pFCurAreaInsert)
        End Try
    End Function
End Module
End Namespace
