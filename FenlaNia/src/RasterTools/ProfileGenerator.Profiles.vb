' Profiles by layer name for the profile window and the map tools: surface, Z, interface and
' point profiles, surface heights at a point, and the layer/graphic helpers around them.
Imports System.Drawing
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia.ZalsaZo

Namespace RasterTools
Partial Module ProfileGenerator

#Region "Surface profiles"
    ' Profile with the stationing of the line and the height range of its valid points
    ' (MinHeight 999999999 / MaxHeight -999999999 when there is none).
    Private Function MakeProfile(ByVal sName As String, ByVal lstPoints As List(Of profPoint), ByVal dLength As Double) As Profile
        Dim pProf As New Profile(sName)
        pProf.pointList = lstPoints
        pProf.MinStationing = 0
        pProf.MaxStationing = dLength
        pProf.MinHeight = 999999999
        pProf.MaxHeight = -999999999
        For Each obPt As profPoint In lstPoints
            If obPt.Height = AppGlobals.NullDistance Then Continue For
            pProf.MinHeight = Math.Min(pProf.MinHeight, obPt.Height)
            pProf.MaxHeight = Math.Max(pProf.MaxHeight, obPt.Height)
        Next
        Return pProf
    End Function

    ' The items in the order of their keys (arrKeys(i) is the key of lstItems(i), and is sorted in
    ' place); items of equal keys keep their order.
    Private Function ProfilesOrderByKeys(Of T)(ByVal lstItems As IList(Of T), ByVal arrKeys() As Double) As List(Of T)
        Dim arrIndex(arrKeys.Length - 1) As Integer
        Dim iStart As Integer = 0
        Dim lstOrdered As New List(Of T)
        For i As Integer = 0 To arrKeys.Length - 1
            arrIndex(i) = i
        Next
        Array.Sort(arrKeys, arrIndex)
        For i As Integer = 1 To arrKeys.Length
            If i = arrKeys.Length OrElse arrKeys(i).CompareTo(arrKeys(iStart)) <> 0 Then
                Array.Sort(arrIndex, iStart, i - iStart)
                iStart = i
            End If
        Next
        For i As Integer = 0 To arrIndex.Length - 1
            lstOrdered.Add(lstItems(arrIndex(i)))
        Next
        Return lstOrdered
    End Function

    ' The points in station order; points of one station keep their order.
    Friend Function ETS_ProfPointsByStation(ByVal lstPoints As List(Of profPoint)) As List(Of profPoint)
        Dim arrKeys(lstPoints.Count - 1) As Double
        For i As Integer = 0 To lstPoints.Count - 1
            arrKeys(i) = lstPoints(i).Station
        Next
        Return ProfilesOrderByKeys(lstPoints, arrKeys)
    End Function

    ' Profile of the surface layer (raster, TIN or polygon-Z TIN) named sName along pPl; Nothing when
    ' the map has no such layer.
    Private Function SurfaceProfile(ByVal sName As String, ByVal pPl As IPolyline) As Profile
        Try
            If pPl Is Nothing OrElse pPl.IsEmpty Then Return Nothing
            Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
            Dim dMin As Double = 999999999, dMax As Double = -999999999
            Dim bDone As Boolean
            Dim arr() As profileStruct
            Dim pRL As IRasterLayer = LayerQueries.ET_GetRasterLayer(sName)
            If pRL IsNot Nothing Then
                arr = ETS_GzalsaZo_Raster(pPl, CType(pRL.Raster, IRaster2), GridHelpers.ETG_GetRasterCellSize(pRL.Raster), dMin, dMax, pApp, bDone)
            Else
                Dim pTL As ITinLayer = LayerQueries.ET_GetTinLayer(sName)
                If pTL IsNot Nothing Then
                    arr = ETS_GzalsaZo_EsriTIN(pPl, pTL.Dataset, dMin, dMax, pApp, bDone)
                Else
                    Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sName)
                    If pFL Is Nothing Then Return Nothing
                    arr = ETS_GzalsaZo_ETTIN(pPl, pFL.FeatureClass, dMin, dMax, pApp, bDone)
                End If
            End If
            If arr Is Nothing Then Return Nothing
            Dim arrKeys(arr.Length - 1) As Double
            For i As Integer = 0 To arr.Length - 1
                arrKeys(i) = arr(i).station
            Next
            Dim lstPoints As New List(Of profPoint)
            For Each obStruct As profileStruct In ProfilesOrderByKeys(arr, arrKeys)
                lstPoints.Add(New profPoint With {.Station = CSng(obStruct.station), .Height = CSng(obStruct.height), .Type = obStruct.Kind})
            Next
            Return MakeProfile(sName, lstPoints, pPl.Length)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "SurfaceProfile " & sName, False)
            Return Nothing
        End Try
    End Function

    Public Function ET_GetExtentProfile(ByVal sName As String, ByVal pPl As IPolyline) As Profile
        Return SurfaceProfile(sName, pPl)
    End Function
    Public Function gfenlaNiaProfile(ByVal sName As String, ByVal pPl As IPolyline) As Profile
        Return SurfaceProfile(sName, pPl)
    End Function
    Public Function ET_GzalsaZoFromLayerName(ByVal sName As String, ByVal pPl As IPolyline) As Profile
        Return SurfaceProfile(sName, pPl)
    End Function
    Public Function getSurfaceProfile(ByVal sName As String, ByVal pPl As IPolyline) As Profile
        Return SurfaceProfile(sName, pPl)
    End Function

    ' Profile of the line's own vertex heights; vertices without Z are NoData (-1000000000).
    Public Function getZProfile(ByVal pPl As IPolyline) As Profile
        If pPl Is Nothing OrElse pPl.IsEmpty Then Return Nothing
        Dim pPts As IPointCollection = CType(pPl, IPointCollection)
        Dim bZ As Boolean = CType(pPl, IZAware).ZAware
        Dim lstPoints As New List(Of profPoint)
        Dim dStation As Double = 0
        Dim pPrev As IPoint = Nothing
        For i As Integer = 0 To pPts.PointCount - 1
            Dim pPt As IPoint = pPts.Point(i)
            If pPrev IsNot Nothing Then dStation += Math.Sqrt((pPt.X - pPrev.X) ^ 2 + (pPt.Y - pPrev.Y) ^ 2)
            Dim dZ As Double
            If bZ AndAlso Not Double.IsNaN(pPt.Z) Then
                dZ = pPt.Z
            Else
                dZ = AppGlobals.NullDistance
            End If
            lstPoints.Add(New profPoint With {.Station = CSng(dStation), .Height = CSng(dZ), .Type = 1})
            pPrev = pPt
        Next
        Return MakeProfile("", lstPoints, pPl.Length)
    End Function
    Public Function ET_GetVisibilityProfile(ByVal pPl As IPolyline) As Profile
        Return getZProfile(pPl)
    End Function

    ' Surface height of the named layer at a point; -1000000000 when there is no value or no layer.
    Public Function PRIVALIN_Query_Point_Z(ByVal sName As String, ByVal pPoint As IPoint) As Double
        Try
            Dim pRL As IRasterLayer = LayerQueries.ET_GetRasterLayer(sName)
            If pRL IsNot Nothing Then Return ETS_GetRasterPointValue(CType(pRL.Raster, IRaster2), pPoint)
            Dim pTL As ITinLayer = LayerQueries.ET_GetTinLayer(sName)
            If pTL IsNot Nothing Then Return ETS_GetTinPointValue(pTL.Dataset, pPoint)
            Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sName)
            If pFL IsNot Nothing Then Return ETS_GetETTinPointValue(pFL.FeatureClass, pPoint)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_Query_Point_Z", False)
        End Try
        Return AppGlobals.NullDistance
    End Function
    Public Function ET_FindLayer(ByVal sName As String, ByVal pPoint As IPoint) As Double
        Return PRIVALIN_Query_Point_Z(sName, pPoint)
    End Function
#End Region

#Region "Interface and point profiles"
    ' Distance along pPl of the point's projection onto it; dFrom gets the distance from the line.
    Private Function StationOf(ByVal pPl As IPolyline, ByVal pPoint As IPoint, Optional ByRef dFrom As Double = 0, Optional ByRef pOn As IPoint = Nothing) As Double
        Dim dAlong As Double, bRight As Boolean
        pOn = New ESRI.ArcGIS.Geometry.Point
        pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pOn, dAlong, dFrom, bRight)
        Return dAlong
    End Function

    Private Function ValueText(ByVal pF As IFeature, ByVal iFld As Integer) As String
        If iFld < 0 OrElse IsDBNull(pF.Value(iFld)) OrElse pF.Value(iFld) Is Nothing Then Return ""
        Return CStr(pF.Value(iFld))
    End Function

    ' Stretches of pPl inside the polygons (or crossings with the lines) of layer sLayer, described by
    ' the value of sField.
    Public Function ET_GetInterfaceProfile(ByVal pPl As IPolyline, ByVal sLayer As String, ByVal sField As String) As List(Of sInter)
        Dim lstInter As New List(Of sInter)
        Dim pCur As IFeatureCursor = Nothing
        Try
            Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sLayer)
            If pFL Is Nothing OrElse pPl Is Nothing Then Return lstInter
            Dim pFC As IFeatureClass = pFL.FeatureClass
            Dim iFld As Integer = -1
            If Not String.IsNullOrEmpty(sField) Then iFld = pFC.FindField(sField)
            Dim pSF As ISpatialFilter = New SpatialFilter
            pSF.Geometry = pPl
            pSF.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            pSF.GeometryField = pFC.ShapeFieldName
            Dim pTopo As ITopologicalOperator = CType(pPl, ITopologicalOperator)
            pCur = pFC.Search(pSF, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                Dim pShape As IGeometry = pF.ShapeCopy
                pShape.Project(pPl.SpatialReference)
                Dim sDesc As String = ValueText(pF, iFld)
                If pShape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    Dim pParts As IGeometryCollection = CType(pTopo.Intersect(pShape, esriGeometryDimension.esriGeometry1Dimension), IGeometryCollection)
                    For k As Integer = 0 To pParts.GeometryCount - 1
                        Dim pPart As ICurve = CType(pParts.Geometry(k), ICurve)
                        lstInter.Add(NewInter(StationOf(pPl, pPart.FromPoint), StationOf(pPl, pPart.ToPoint), sDesc))
                    Next
                Else
                    Dim pPts As IPointCollection = CType(pTopo.Intersect(pShape, esriGeometryDimension.esriGeometry0Dimension), IPointCollection)
                    For k As Integer = 0 To pPts.PointCount - 1
                        Dim dStation As Double = StationOf(pPl, pPts.Point(k))
                        lstInter.Add(NewInter(dStation, dStation, sDesc))
                    Next
                End If
                pF = pCur.NextFeature
            Loop
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_GetInterfaceProfile " & sLayer, False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
        End Try
        Dim arrKeys(lstInter.Count - 1) As Double
        For i As Integer = 0 To lstInter.Count - 1
            arrKeys(i) = lstInter(i).startStation
        Next
        Return ProfilesOrderByKeys(lstInter, arrKeys)
    End Function
    Private Function NewInter(ByVal d1 As Double, ByVal d2 As Double, ByVal sDesc As String) As sInter
        Return New sInter With {.startStation = CSng(Math.Min(d1, d2)), .endStation = CSng(Math.Max(d1, d2)), .Description = sDesc, .Category = sDesc}
    End Function
    Public Function getLayerProfile(ByVal pPl As IPolyline, ByVal sLayer As String, ByVal sField As String) As List(Of sInter)
        Return ET_GetInterfaceProfile(pPl, sLayer, sField)
    End Function

    ' Surface height at a station by linear interpolation between valid profile points.
    Private Function HeightAt(ByVal pProf As Profile, ByVal dStation As Double) As Single
        If pProf Is Nothing OrElse pProf.pointList Is Nothing Then Return CSng(AppGlobals.NullDistance)
        Dim lstValid As New List(Of profPoint)
        For Each obPt As profPoint In pProf.pointList
            If obPt.Height <> AppGlobals.NullDistance Then lstValid.Add(obPt)
        Next
        Dim lstPts As List(Of profPoint) = ETS_ProfPointsByStation(lstValid)
        If lstPts.Count = 0 Then Return CSng(AppGlobals.NullDistance)
        If dStation <= lstPts(0).Station Then Return lstPts(0).Height
        For i As Integer = 1 To lstPts.Count - 1
            If dStation <= lstPts(i).Station Then
                Dim dSpan As Double = lstPts(i).Station - lstPts(i - 1).Station
                If dSpan <= 0 Then Return lstPts(i).Height
                Return CSng(lstPts(i - 1).Height + (lstPts(i).Height - lstPts(i - 1).Height) * (dStation - lstPts(i - 1).Station) / dSpan)
            End If
        Next
        Return lstPts(lstPts.Count - 1).Height
    End Function

    ' Gives every interface stretch the path of the surface profile between its start and end station.
    Public Sub ETSetInterfaceHeights(ByVal pInt As pInter, ByVal pSurface As Profile)
        If pInt Is Nothing OrElse pInt.pointList Is Nothing Then Exit Sub
        For i As Integer = 0 To pInt.pointList.Count - 1
            Dim obInter As sInter = pInt.pointList(i)
            Dim lstPts As New List(Of PointF)
            lstPts.Add(New PointF(obInter.startStation, HeightAt(pSurface, obInter.startStation)))
            If pSurface IsNot Nothing AndAlso pSurface.pointList IsNot Nothing Then
                For Each obPt As profPoint In ETS_ProfPointsByStation(pSurface.pointList)
                    If obPt.Station > obInter.startStation AndAlso obPt.Station < obInter.endStation AndAlso obPt.Height <> AppGlobals.NullDistance Then lstPts.Add(New PointF(obPt.Station, obPt.Height))
                Next
            End If
            lstPts.Add(New PointF(obInter.endStation, HeightAt(pSurface, obInter.endStation)))
            obInter.grPath = New Drawing2D.GraphicsPath
            obInter.grPath.AddLines(lstPts.ToArray())
            pInt.pointList(i) = obInter
        Next
    End Sub
    Public Sub Update_Inter_Symbol(ByVal pInt As pInter, ByVal pSurface As Profile)
        ETSetInterfaceHeights(pInt, pSurface)
    End Sub
    Public Sub updateProfilePoints(ByVal pInt As pInter, ByVal pSurface As Profile)
        ETSetInterfaceHeights(pInt, pSurface)
    End Sub

    ' Points of layer sLayer within dBuffer of pPl: station along the line, surface height (bHeight)
    ' of sSurface there, and point height (pHeight) from field sElevField, else the point's Z, else
    ' the surface height; stacked heights are added on the surface. sField gives the description, and
    ' the category when one of pDefs is defined for that value. sType is the display type of the chart.
    Public Function ET_GetPointsProfile(ByVal pPl As IPolyline, ByVal sLayer As String, ByVal sSurface As String, ByVal sField As String, _
                                        ByVal dBuffer As Single, ByVal sType As String, ByVal sElevField As String, ByVal bStacked As Boolean, _
                                        ByVal pDefs As List(Of graphDefinition)) As List(Of sPoint)
        Dim lstPoints As New List(Of sPoint)
        Dim pCur As IFeatureCursor = Nothing
        Try
            Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sLayer)
            If pFL Is Nothing OrElse pPl Is Nothing Then Return lstPoints
            Dim pFC As IFeatureClass = pFL.FeatureClass
            Dim iFld As Integer = -1
            If Not String.IsNullOrEmpty(sField) Then iFld = pFC.FindField(sField)
            Dim iElev As Integer = -1
            If Not String.IsNullOrEmpty(sElevField) Then iElev = pFC.FindField(sElevField)
            Dim bZ As Boolean = ArcGisHelpers.ET_FCHasZ(pFC)
            pCur = pFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                Dim pPt As IPoint = CType(pF.ShapeCopy, IPoint)
                pPt.Project(pPl.SpatialReference)
                Dim dFrom As Double, pOn As IPoint = Nothing
                Dim obPoint As New sPoint
                obPoint.Station = CSng(StationOf(pPl, pPt, dFrom, pOn))
                If dFrom <= dBuffer Then
                    obPoint.bHeight = CSng(PRIVALIN_Query_Point_Z(sSurface, pOn))
                    Dim dH As Double = obPoint.bHeight
                    If iElev >= 0 AndAlso IsNumeric(pF.Value(iElev)) Then
                        dH = CDbl(pF.Value(iElev))
                        If bStacked AndAlso obPoint.bHeight <> AppGlobals.NullDistance Then dH += obPoint.bHeight
                    ElseIf bZ AndAlso Not Double.IsNaN(pPt.Z) Then
                        dH = pPt.Z
                    End If
                    obPoint.pHeight = CSng(dH)
                    obPoint.Description = ValueText(pF, iFld)
                    If HasGraphDefinition(pDefs, obPoint.Description) Then
                        obPoint.pCategory = obPoint.Description
                    Else
                        obPoint.pCategory = ""
                    End If
                    lstPoints.Add(obPoint)
                End If
                pF = pCur.NextFeature
            Loop
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_GetPointsProfile " & sLayer, False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
        End Try
        Dim arrKeys(lstPoints.Count - 1) As Double
        For i As Integer = 0 To lstPoints.Count - 1
            arrKeys(i) = lstPoints(i).Station
        Next
        Return ProfilesOrderByKeys(lstPoints, arrKeys)
    End Function

    ' True when one of pDefs is defined for the value sValue.
    Private Function HasGraphDefinition(ByVal pDefs As List(Of graphDefinition), ByVal sValue As String) As Boolean
        If pDefs Is Nothing Then Return False
        For Each pDef As graphDefinition In pDefs
            If pDef.pField = sValue Then Return True
        Next
        Return False
    End Function
    Public Function getLayerProfile(ByVal pPl As IPolyline, ByVal sLayer As String, ByVal sSurface As String, ByVal sField As String, _
                                    ByVal dBuffer As Single, ByVal sType As String, ByVal sElevField As String, ByVal bStacked As Boolean, _
                                    ByVal pDefs As List(Of graphDefinition)) As List(Of sPoint)
        Return ET_GetPointsProfile(pPl, sLayer, sSurface, sField, dBuffer, sType, sElevField, bStacked, pDefs)
    End Function
    Public Function ET_GenerateGraph(ByVal pPl As IPolyline, ByVal sLayer As String, ByVal sSurface As String, ByVal sField As String, _
                                     ByVal dBuffer As Single, ByVal sType As String, ByVal sElevField As String, ByVal bStacked As Boolean, _
                                     ByVal pDefs As List(Of graphDefinition)) As List(Of sPoint)
        Return ET_GetPointsProfile(pPl, sLayer, sSurface, sField, dBuffer, sType, sElevField, bStacked, pDefs)
    End Function
#End Region

#Region "Layers and graphics"
    Public Function PRIVALIN_PopulateHydroCombo(ByVal frmSLCombo As RasterSelectForm) As Boolean
        Return ETS_PopulateHydroCombo(frmSLCombo)
    End Function

    ' Opens (or reuses) the profile window and profiles the line; sSource names where it came from. The hydrology
    ' raster chosen in PRIVALIN_HydroLayerCombo (AppGlobals.ProfileCaption) is left as it is.
    Public Sub ET_SelectLayer(ByVal pPolyline As IPolyline, ByVal sSource As String)
        If AppGlobals.ProfileForm Is Nothing OrElse AppGlobals.ProfileForm.IsDisposed Then AppGlobals.ProfileForm = New FenlaNia.frmETS_Profile
        AppGlobals.ProfileForm.Show()
        AppGlobals.ProfileForm.newProfile(pPolyline)
    End Sub

    Public Sub ETS_AddGraphicLine(ByVal pLine As IPolyline, ByVal sName As String)
        MapDrawingHelpers.ETS_DrawPolylineGraphic(pLine, sName)
    End Sub
    Public Sub ET_AddProfileElement(ByVal pLine As IPolyline, ByVal sName As String)
        MapDrawingHelpers.ETS_DrawPolylineGraphic(pLine, sName)
    End Sub

    ' Stores the geometry as a new feature of the map layer sLayer (projected to the layer).
    Public Function ET_AddFeature(ByVal pGeometry As IGeometry, ByVal sLayer As String) As Boolean
        Try
            Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sLayer)
            If pFL Is Nothing OrElse pGeometry Is Nothing Then Return False
            Dim pGeo As IGeometry = CType(CType(pGeometry, ESRI.ArcGIS.esriSystem.IClone).Clone, IGeometry)
            pGeo.Project(CType(pFL.FeatureClass, IGeoDataset).SpatialReference)
            Dim pF As IFeature = pFL.FeatureClass.CreateFeature
            pF.Shape = pGeo
            pF.Store()
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_AddFeature " & sLayer, False)
            Return False
        End Try
    End Function

    ' Lets the user pick one of the focus map's feature layers of the given shape types (only visible
    ' ones with bVisible, only Z-aware ones with bZ); Nothing when there is none or on cancel.
    Public Function getLayerFromList(ByVal pTypes As List(Of esriGeometryType), ByVal bVisible As Boolean, ByVal bZ As Boolean) As IFeatureLayer
        Dim pMxDoc As IMxDocument = CType(CType(ElevationTools.MxApplication, IApplication).Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim lstNames As New List(Of String)
        For i As Integer = 0 To pMap.LayerCount - 1
            Dim pFL As IFeatureLayer = TryCast(pMap.Layer(i), IFeatureLayer)
            If pFL Is Nothing OrElse pFL.FeatureClass Is Nothing Then Continue For
            If Not pTypes.Contains(pFL.FeatureClass.ShapeType) Then Continue For
            If bVisible AndAlso Not pFL.Visible Then Continue For
            If bZ AndAlso Not ArcGisHelpers.ET_FCHasZ(pFL.FeatureClass) Then Continue For
            lstNames.Add(pFL.Name)
        Next
        If lstNames.Count = 0 Then Return Nothing
        Using frmPick As New Form, cboLayers As New ComboBox, btnOK As New Button
            frmPick.FormBorderStyle = FormBorderStyle.FixedDialog
            frmPick.StartPosition = FormStartPosition.CenterScreen
            frmPick.ClientSize = New Size(260, 70)
            cboLayers.DropDownStyle = ComboBoxStyle.DropDownList
            cboLayers.SetBounds(10, 10, 240, 21)
            cboLayers.Items.AddRange(lstNames.ToArray())
            cboLayers.SelectedIndex = 0
            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.SetBounds(175, 40, 75, 23)
            frmPick.Controls.AddRange(New Control() {cboLayers, btnOK})
            frmPick.AcceptButton = btnOK
            If frmPick.ShowDialog() <> DialogResult.OK Then Return Nothing
            Return LayerQueries.ET_getLayer(cboLayers.Text)
        End Using
    End Function
#End Region

End Module
End Namespace
