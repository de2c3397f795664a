' Builds elevation profiles along a polyline from an ArcGIS TIN, a raster, or a feature class of
' triangle polygons, and provides the layer lists and output feature classes that go with them.
' Each ETS_GzalsaZo_ builder returns an array of profileStruct holding a station (the distance
' along the line), a height and a Kind flag. Polyline vertices are sampled first with Kind 1, then
' interval samples or surface crossings are appended with Kind 0. The builders widen the caller's
' ByRef min and max heights and drive the ArcMap status bar progressor; the TIN and raster readers
' return -1000000000 when no height could be read. ETS_GetMapLayers and the two feature-class
' routines fetch the focus map from ElevationTools.MxApplication and release the document and map
' when done.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Module ProfileGenerator

#Region "Structures"
    ''' <summary>
    ''' Profile
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure profileStruct
        ''' <summary>
        ''' Distance along the profile polyline from its start, as returned by QueryPointAndDistance
        ''' or set directly for the end vertices; how it is rounded differs between builders.
        ''' </summary>
        Public station As Double
        ''' <summary>
        ''' Surface height at the station, or -1000000000 when the reader could not obtain one.
        ''' </summary>
        Public height As Double
        ''' <summary>
        ''' 1 for a sample at a polyline vertex (in ETS_GzalsaZo_ETTIN_Sample, at a vertex station),
        ''' 0 for an added interval sample or surface crossing; ETS_GzalsaZo_ETTIN also reads it as
        ''' a "vertex already sampled" flag.
        ''' </summary>
        Public Kind As Integer
    End Structure

#End Region

#Region "Layer Lists"

    ''' <summary>
    ''' Fill the layer combo with the surface layers and the feature layers of the map
    ''' </summary>
    ''' <param name="frmSLCombo">Layer selection form</param>
    ''' <returns>True if the combo was filled</returns>
    ''' <remarks></remarks>
    Public Function ETS_PopulateSurfaceLayersCombo(ByVal frmSLCombo As LayerSelectForm) As Boolean

        ' Lists the entries of two layer queries in one combo, the first collection's entries
        ' before the second's, with duplicate names dropped, and keeps the previous text only when
        ' some returned entry still has that name. Any exception returns False, and the combo may
        ' then be partly filled.
        Dim bFound As Boolean
        Dim cboLayers As System.Windows.Forms.ComboBox
        Dim i As Integer
        Dim colLayers As New Collection
        cboLayers = frmSLCombo.LayerComboBox
        Dim lstAdded As New List(Of String)

        Try
            Dim sCurrent As String
            'remember the current selection
            sCurrent = Trim(cboLayers.Text)
            ' The old text is read before Items.Clear so it can be compared with the refreshed
            ' entries and restored at the end.
            cboLayers.Items.Clear()
            colLayers = LayerQueries.ET_GfenlaNiaLayers(EmbeddedResources.GetString(71079), True, 0)
            bFound = False
            If colLayers IsNot Nothing Then
                ' ProfileIndex takes the raw count of the first collection, duplicates included,
                ' so three entries of which two share a name give 3 while the combo gets 2 items;
                ' entries from the second query are never counted.
                AppGlobals.ProfileIndex = colLayers.Count
                If colLayers.Count > 0 Then
                    For i = 1 To colLayers.Count
                        ' The name match is tested before the duplicate check, so a layer that is
                        ' skipped as a duplicate still counts as found.
                        If colLayers(i).ToString = sCurrent Then
                            bFound = True
                        End If
                        ' lstAdded is shared by both loops, so names are unique across the whole
                        ' combo and the first occurrence is the one kept, the first query's when
                        ' both hold it.
                        If Not lstAdded.Contains(colLayers(i).ToString) Then
                            cboLayers.Items.Add(colLayers(i))
                            lstAdded.Add(colLayers(i).ToString)
                        End If
                    Next i
                End If
            Else
                AppGlobals.ProfileIndex = 0
            End If
            '
            colLayers = LayerQueries.ET_GetFeatureLayers(EmbeddedResources.GetString(136163), True)
            ' Same pass for the second query; a Nothing result here adds nothing and leaves
            ' ProfileIndex as set above.
            If colLayers IsNot Nothing Then
                If colLayers.Count > 0 Then
                    For i = 1 To colLayers.Count
                        If colLayers(i).ToString = sCurrent Then
                            bFound = True
                        End If
                        If Not lstAdded.Contains(colLayers(i).ToString) Then
                            cboLayers.Items.Add(colLayers(i))
                            lstAdded.Add(colLayers(i).ToString)
                        End If
                    Next i
                End If
            End If
            'restore the selection if the layer is still there
            If Len(sCurrent) <> 0 Then
                ' Nothing is assigned when the old text was empty; otherwise the old name comes
                ' back only if found, and an unmatched name is cleared instead of being left as
                ' stale text.
                If bFound Then
                    cboLayers.Text = sCurrent
                Else
                    cboLayers.Text = String.Empty
                End If
            End If
            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Only the local reference is dropped here; the Boolean result is already set by the
            ' Try or the Catch.
            colLayers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fill the raster combo with the surface layers of the map
    ''' </summary>
    ''' <param name="frmSLCombo">Raster selection form</param>
    ''' <returns>True if the combo was filled</returns>
    ''' <remarks></remarks>
    Public Function ETS_PopulateHydroCombo(ByVal frmSLCombo As RasterSelectForm) As Boolean

        Dim bFound As Boolean
        Dim cboLayers As System.Windows.Forms.ComboBox
        Dim i As Integer
        Dim colLayers As New Collection
        cboLayers = frmSLCombo.RasterComboBox
        Dim lstAdded As New List(Of String)

        ' Same refresh pattern as ETS_PopulateSurfaceLayersCombo but with a single query. It also
        ' overwrites AppGlobals.ProfileIndex, so whichever of the two fill routines ran last
        ' decides that value.
        Try
            Dim sCurrent As String
            'remember the current selection
            sCurrent = Trim(cboLayers.Text)
            cboLayers.Items.Clear()
            colLayers = LayerQueries.ET_GfenlaNiaLayers(EmbeddedResources.GetString(67279), True, 0)
            bFound = False
            If colLayers IsNot Nothing Then
                ' As in the other fill routine, the count includes duplicate names that the combo
                ' skips, and a Nothing collection sets it to 0.
                AppGlobals.ProfileIndex = colLayers.Count
                If colLayers.Count > 0 Then
                    For i = 1 To colLayers.Count
                        If colLayers(i).ToString = sCurrent Then
                            bFound = True
                        End If
                        If Not lstAdded.Contains(colLayers(i).ToString) Then
                            cboLayers.Items.Add(colLayers(i))
                            lstAdded.Add(colLayers(i).ToString)
                        End If
                    Next i
                End If
            Else
                AppGlobals.ProfileIndex = 0
            End If
            'restore the selection if the layer is still there
            If Len(sCurrent) <> 0 Then
                If bFound Then
                    cboLayers.Text = sCurrent
                Else
                    cboLayers.Text = String.Empty
                End If
            End If
            Return True

        Catch ex As Exception
            Return False
        Finally
            colLayers = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Get the layers of the focus map with the path of their data
    ''' </summary>
    ''' <returns>Layer name and data path, or Nothing if the map has no layers</returns>
    ''' <remarks></remarks>
    Public Function ETS_GetMapLayers() As Dictionary(Of String, String)

        ' Maps each layer name of the focus map to a data path: a raster layer's FilePath, or for
        ' TIN and feature layers the workspace PathName joined to the dataset name with a
        ' separator read from EmbeddedResources.
        Dim dictLayers As New Dictionary(Of String, String)
        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        pMap = pMxDoc.FocusMap

        Dim i As Integer
        Dim sLayerName As String
        Dim pLayer As ILayer
        Dim sLayerPath As String
        Dim pRasterLayer As IRasterLayer
        Dim pTinDataset As IDataset
        Dim pTinLayer As ITinLayer2
        Dim pTinWorkspace As IWorkspace
        Dim pFeatDataset As IDataset
        Dim pFC As IFeatureClass
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatWorkspace As IWorkspace

        Try
            ' An empty map yields Nothing rather than an empty dictionary, the same as the error
            ' path, so callers must test for Nothing.
            If pMap.LayerCount = 0 Then
                Return Nothing
            End If
            For i = 0 To pMap.LayerCount - 1
                pLayer = pMap.Layer(i)
                sLayerName = pLayer.Name
                sLayerPath = String.Empty
                ' Only layers reached through IMap.Layer are visited, and any layer that is not a
                ' raster, TIN or feature layer gets no entry; the TIN case is tested before the
                ' feature-layer case.
                If TypeOf pLayer Is IRasterLayer Then
                    pRasterLayer = CType(pLayer, IRasterLayer)
                    sLayerPath = pRasterLayer.FilePath
                    ' The name is the key, so when two layers share a name the first one in map
                    ' order keeps its path.
                    If Not dictLayers.ContainsKey(sLayerName) Then
                        dictLayers.Add(sLayerName, sLayerPath)
                    End If
                ElseIf TypeOf pLayer Is ITinLayer Then
                    pTinLayer = CType(pLayer, ITinLayer2)
                    pTinDataset = CType(pTinLayer.Dataset, IDataset)
                    pTinWorkspace = pTinDataset.Workspace
                    sLayerPath = pTinWorkspace.PathName & EmbeddedResources.GetString(3202) & pTinDataset.Name
                    If Not dictLayers.ContainsKey(sLayerName) Then
                        dictLayers.Add(sLayerName, sLayerPath)
                    End If
                ElseIf TypeOf pLayer Is IFeatureLayer Then
                    pFeatLayer = CType(pLayer, IFeatureLayer)
                    pFC = pFeatLayer.FeatureClass
                    pFeatDataset = CType(pFC, IDataset)
                    pFeatWorkspace = pFeatDataset.Workspace
                    sLayerPath = pFeatWorkspace.PathName & EmbeddedResources.GetString(3202) & pFeatDataset.Name
                    If Not dictLayers.ContainsKey(sLayerName) Then
                        dictLayers.Add(sLayerName, sLayerPath)
                    End If
                End If
            Next i
            Return dictLayers

        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs on every exit, including the early Return Nothing, so the document and map
            ' references are released whatever happened.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

#End Region

#Region "Output Feature Classes"

    ''' <summary>
    ''' Create the feature class for exported features
    ''' </summary>
    ''' <param name="sOutFName">Output feature class</param>
    ''' <param name="sShapeType">Shape type</param>
    ''' <param name="dZMin">Min elevation</param>
    ''' <param name="dZMax">Max elevation</param>
    ''' <returns>The new feature class, or Nothing on error</returns>
    ''' <remarks></remarks>
    Public Function ETS_CreateExportFClass(ByVal sOutFName As String, ByVal sShapeType As String, ByVal dZMin As Double, ByVal dZMax As Double) As IFeatureClass

        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pFClass As IFeatureClass
        Dim pSpatRef As ISpatialReference
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        pMap = pMxDoc.FocusMap

        ' Creates the class in the map's spatial reference with a Z domain padded around the given
        ' range. For one shape type it then adds an extra field. Failures are logged and give
        ' Nothing.
        Try
            Dim sWorkspaceType As String
            sWorkspaceType = WorkspaceTypeResolver.GetWorkspaceType(sOutFName)
            'use the map's spatial reference with a Z domain around the surface
            pSpatRef = pMap.SpatialReference
            ' For dZMin 100 and dZMax 250 the Z domain becomes 99 to 251, so Z values at the exact
            ' extremes fall inside it; the domain is set on the object that pMap.SpatialReference
            ' returns.
            pSpatRef.SetZDomain(dZMin - 1, dZMax + 1)
            ' The sixth argument is True here and False in ETS_CreateProfileFClass; the other
            ' arguments follow the same pattern in both.
            pFClass = FieldConverter.CreateFeatureClass(sOutFName, EmbeddedResources.GetString(56796), sShapeType, pSpatRef, EmbeddedResources.GetString(9310), True, False)
            ' The extra field is added only when sShapeType equals this resource string; other
            ' shape types get the class exactly as created.
            If sShapeType = EmbeddedResources.GetString(3047) Then
                WorkspaceTypeResolver.AddField(pFClass, EmbeddedResources.GetString(104585), EmbeddedResources.GetString(9645), 12, 3, EmbeddedResources.GetString(3985), 0)
            End If
            Return pFClass

        Catch ex As Exception
            ' The message has the ET_GetVerString text appended, and the log entry carries a
            ' resource string as its location label.
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.GetString(136172), False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

    ''' <summary>
    ''' Create the feature class for profiles
    ''' </summary>
    ''' <param name="sOutFName">Output feature class</param>
    ''' <param name="sShapeType">Shape type</param>
    ''' <returns>The new feature class, or Nothing on error</returns>
    ''' <remarks></remarks>
    Public Function ETS_CreateProfileFClass(ByVal sOutFName As String, ByVal sShapeType As String) As IFeatureClass

        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pFClass As IFeatureClass
        Dim pSpatRef As ISpatialReference
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        pMap = pMxDoc.FocusMap

        Try
            Dim sWorkspaceType As String
            sWorkspaceType = WorkspaceTypeResolver.GetWorkspaceType(sOutFName)
            pSpatRef = pMap.SpatialReference
            ' Unlike the export class, the map's spatial reference is used without setting a Z
            ' domain, and False is passed as the sixth argument.
            pFClass = FieldConverter.CreateFeatureClass(sOutFName, EmbeddedResources.GetString(56796), sShapeType, pSpatRef, EmbeddedResources.GetString(9310), False, False)
            ' A Nothing result returns before AddField is tried; the Finally still releases the
            ' document and map.
            If pFClass Is Nothing Then
                Return Nothing
            End If
            WorkspaceTypeResolver.AddField(pFClass, EmbeddedResources.GetString(102205), EmbeddedResources.GetString(9850), 30, 0, "", 0)
            Return pFClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.GetString(136215), False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

#End Region

#Region "Profile Generation"

    ''' <summary>
    ''' Get Profile from ESRI TIN
    ''' </summary>
    ''' <param name="pPl"></param>
    ''' <param name="pTin"></param>
    ''' <param name="dYMin1"></param>
    ''' <param name="dYMax1"></param>
    ''' <param name="pApp"></param>
    ''' <param name="bDone"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GzalsaZo_EsriTIN(ByVal pPl As IPolyline, ByVal pTin As ESRI.ArcGIS.Geodatabase.ITin, _
            ByRef dYMin1 As Double, ByRef dYMax1 As Double, ByVal pApp As IApplication, ByRef bDone As Boolean) As profileStruct()

        ' Builds the profile in two passes. First, each polyline vertex gets a height from
        ' ETS_GetTinPointValue (Kind 1). Second, the TIN edges inside a thin polygon built around
        ' the line are intersected with the line, and each crossing adds its own Z (Kind 0).
        ' Entries come out vertices first, then crossings in edge-enumeration order, not sorted by
        ' station, so a caller wanting station order must sort them.
        Dim bRightSide As Boolean
        Dim dRightOffset As Double
        Dim dLeftOffset As Double
        Dim gMod As Double
        Dim dConv As Double
        Dim dHeight As Double
        Dim ii As Integer
        Dim pGeoCollection As IGeometryCollection
        Dim i As Integer
        Dim j As Integer
        Dim g As Integer
        Dim pPolygon As IPolygon
        Dim pProfile() As profileStruct
        Dim pEnumTinEdge As ESRI.ArcGIS.Geodatabase.IEnumTinEdge
        Dim pPoint As IPoint
        Dim pPathLine As ILine
        Dim pPointProfile As IPoint = Nothing
        Dim pPolyline As IPolyline
        Dim pStepProgressor As IStepProgressor
        Dim pStatusBar As IStatusBar
        Dim pTinSel2 As ESRI.ArcGIS.Geodatabase.ITinSelection
        Dim pTopo As ITopologicalOperator2
        Dim pTinEdge As ESRI.ArcGIS.Geodatabase.ITinEdge
        Dim pZAware As IZAware
        Dim pPointCol As IPointCollection
        Dim pSegmentCol As ISegmentCollection

        Try
            ' Set the step progressor... this is in the StatusBar on the bottom of the ArcGIS Desktop application
            pStatusBar = pApp.StatusBar
            pStepProgressor = pStatusBar.ProgressBar
            '
            If pPl.IsEmpty Or pPl.Length = 0 Then
                ' An empty or zero-length path returns a one-element array holding a default entry
                ' (station 0, height 0, Kind 0), the same shape the error path returns.
                ReDim pProfile(0)
                ETS_GzalsaZo_EsriTIN = pProfile
                Exit Function
            End If
            '
            pStepProgressor.MinRange = 1
            ' The progressor gets four fixed steps for the setup phases; before the edge loop it
            ' is reset to a range based on ii.
            pStepProgressor.MaxRange = 4
            pStepProgressor.StepValue = 1
            pStepProgressor.Show()
            pStepProgressor.Message = "Generating Profile"
            pStepProgressor.Position = 1

            pPointCol = pPl
            ' The array is sized exactly for the vertices, and the index i carries on from the
            ' vertex count into the crossing pass.
            ReDim pProfile(pPointCol.PointCount - 1)

            'iterate the points in the polyline
            '   Get the Z Values of each vertex from the Esri TIN
            '
            i = 0
            For j = 0 To pPointCol.PointCount - 1
                pPoint = pPointCol.Point(j)
                dHeight = ETS_GetTinPointValue(pTin, pPoint)
                If CStr(dHeight) = "" Then dHeight = -1000000000
                'Get the distance along the polyline from the beginning of the polyline
                '
                If j = 0 Then
                    ' The end vertices are set directly to 0 and to the full Length instead of
                    ' being projected, so the profile starts and ends exactly. Interior vertices
                    ' are projected with asRatio False, so dLeftOffset receives the distance along
                    ' the line and dRightOffset the distance from it.
                    dLeftOffset = 0
                ElseIf j = pPointCol.PointCount - 1 Then
                    dLeftOffset = pPl.Length
                Else
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pPointProfile, dLeftOffset, dRightOffset, bRightSide)
                End If
                ' Stations are rounded to 2 decimals, so 123.4567 becomes 123.46.
                pProfile(i).station = Math.Round(dLeftOffset, 2)
                pProfile(i).height = dHeight
                pProfile(i).Kind = 1
                '
                If dHeight <> -1000000000 Then
                    'set the centerline min max
                    If dHeight < dYMin1 Then
                        ' Heights of -1000000000 skip this block, so a point the TIN could not
                        ' answer never lowers dYMin1. The bounds are only ever widened from the
                        ' values the caller passed in, which lets several profiles share one
                        ' running range.
                        dYMin1 = dHeight
                    End If
                    If dHeight > dYMax1 Then
                        dYMax1 = dHeight
                    End If
                End If 'dHeight = -1000000000
                i = i + 1
            Next j
            pStepProgressor.Position = 2
            pStepProgressor.Step()

            dConv = 0.001
            ' dConv starts at 0.001. If the helper gives no polygon, it is retried with 0.002,
            ' 0.003 and so on up to 0.010, stopping at the first success; a failure at 0.001 and
            ' 0.002 with success at 0.003 leaves j = 3.
            pPolygon = TinVolumeTools.ETS_Create_3SidedPolygon_withApex(pPl, dConv, 5)

            If pPolygon Is Nothing Then
                For j = 2 To 10
                    pPolygon = TinVolumeTools.ETS_Create_3SidedPolygon_withApex(pPl, dConv * j, 5)
                    If pPolygon IsNot Nothing Then Exit For
                Next j
            End If
            '
            If pPolygon Is Nothing Then
                ' Without a polygon no edges can be selected, and the whole result drops to a
                ' one-element default array even though vertex heights were already computed.
                ReDim pProfile(0)
                ETS_GzalsaZo_EsriTIN = pProfile
                Exit Function
            End If

            pStepProgressor.Position = 3
            pStepProgressor.Step()
            ' The selection is made on pTin itself through ITinSelection. Clearing first makes
            ' GetSelection return only the edges picked by this polygon, and the selection stays
            ' on the TIN after return.
            pTinSel2 = pTin
            pTinSel2.ClearSelection(ESRI.ArcGIS.Geodatabase.esriTinElementType.esriTinEdge)
            pTinSel2.SelectByArea(ESRI.ArcGIS.Geodatabase.esriTinElementType.esriTinEdge, pPolygon, True, True, ESRI.ArcGIS.Geodatabase.esriTinSelectionType.esriTinSelectionNew)

            pStepProgressor.Position = 4
            pStepProgressor.Step()
            pEnumTinEdge = DirectCast(pTinSel2.GetSelection(ESRI.ArcGIS.Geodatabase.esriTinElementType.esriTinEdge), ESRI.ArcGIS.Geodatabase.IEnumTinEdge)

            ' With no selection enumerator, the vertex-only profile is returned as it stands
            ' rather than the one-element fallback.
            If pEnumTinEdge Is Nothing Then
                ETS_GzalsaZo_EsriTIN = pProfile
                Exit Function
            End If
            pTinEdge = New ESRI.ArcGIS.Geodatabase.TinEdgeClass
            ' This first edge is read and discarded; the enumerator is reset below and read again
            ' from its start.
            pEnumTinEdge.QueryNext(pTinEdge)

            pStepProgressor.Position = 5
            pStepProgressor.Step()
            pStepProgressor.Hide()
            '
            ' set the progress interval to one tenth of the range
            '
            ii = j
            gMod = ii / 10
            If gMod < 1 Then
                gMod = 1
            End If
            If ii = 1 Then ii = 2
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = ii
            pStepProgressor.StepValue = gMod
            pStepProgressor.Show()
            '
            'begin looking into the selected edges
            pEnumTinEdge.Reset()

            j = 0
            ' pPathLine and pTinEdge are reused objects that QueryAsLine and QueryNext fill in
            ' place; the loop ends when QueryNext leaves the edge empty.
            pPathLine = New ESRI.ArcGIS.Geometry.LineClass
            pTinEdge = New ESRI.ArcGIS.Geodatabase.TinEdgeClass
            pEnumTinEdge.QueryNext(pTinEdge)

            g = 1
            Do While Not pTinEdge.IsEmpty
                ' for the status bar
                If g < ii Then
                    If g Mod gMod = 0 Then
                        pStepProgressor.Position = g
                        pStepProgressor.Message = "Processing Feature " & Str(g)
                        pStepProgressor.Step()
                    End If
                End If
                pTinEdge.QueryAsLine(pPathLine)
                ' Each edge line is wrapped into a one-path Polyline so that
                ' ITopologicalOperator2.Intersect can be run against pPl with a point result. The
                ' wrapper is made Z-aware so the edge's Z reaches the crossing points, and that Z
                ' becomes the height without another TIN query.
                pSegmentCol = New ESRI.ArcGIS.Geometry.Path
                pSegmentCol.AddSegment(DirectCast(pPathLine, ISegment))
                pGeoCollection = New Polyline
                pGeoCollection.AddGeometry(DirectCast(pSegmentCol, ESRI.ArcGIS.Geometry.IGeometry))
                pPolyline = pGeoCollection
                pZAware = pPolyline
                pZAware.ZAware = True
                pTopo = pPolyline
                pPointCol = pTopo.Intersect(pPl, ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry0Dimension)

                ' The array grows by the crossing count plus one for each edge, so it holds spare
                ' slots until the final trim to i entries. With 10 vertices (upper bound 9) and an
                ' edge with one crossing, the bound becomes 11 while i moves from 10 to 11.
                ReDim Preserve pProfile(UBound(pProfile) + pPointCol.PointCount + 1)

                For j = 0 To pPointCol.PointCount - 1
                    pPoint = pPointCol.Point(j)
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pPointProfile, dLeftOffset, dRightOffset, bRightSide)
                    ' Crossing stations come from projecting onto pPl and are rounded to 2
                    ' decimals; unlike the vertex pass, these heights update the bounds without
                    ' the -1000000000 test.
                    pProfile(i).station = Math.Round(dLeftOffset, 2)
                    dHeight = pPoint.Z
                    If CStr(dHeight) = "" Then dHeight = -1000000000
                    pProfile(i).height = dHeight
                    If dHeight < dYMin1 Then
                        dYMin1 = dHeight
                    End If
                    If dHeight > dYMax1 Then
                        dYMax1 = dHeight
                    End If
                    pProfile(i).Kind = 0
                    i = i + 1
                Next j
                pEnumTinEdge.QueryNext(pTinEdge)
                g = g + 1
            Loop
            '
            ReDim Preserve pProfile(i - 1)
            pStepProgressor.Hide()
            ' The array was trimmed to the i filled entries just above; a crossing that falls on a
            ' vertex gives a second entry at that vertex's station.
            ETS_GzalsaZo_EsriTIN = pProfile

        Catch ex As Exception
            ' Any exception is logged with Err.Description and returns the one-element default
            ' array, so callers cannot tell a failure from an empty path by the result alone.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), "ETS_GzalsaZo_EsriTIN.2694", False)
            ReDim pProfile(0)
            Return pProfile
        End Try

    End Function

    ''' <summary>
    ''' Get Profile from ESRI TIN
    ''' </summary>
    ''' <param name="pPl">Path</param>
    ''' <param name="pTin">ESRI TIN</param>
    ''' <param name="dSampDist">Sampling Distance</param>
    ''' <param name="dYMin1">Min Elevation</param>
    ''' <param name="dYMax1">Max Elevation</param>
    ''' <param name="pApp">Arcmap</param>
    ''' <param name="bDone">Flag for running</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GzalsaZo_EsriTIN_Sample(ByVal pPl As IPolyline, ByVal pTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal dSampDist As Double, _
                ByRef dYMin1 As Double, ByRef dYMax1 As Double, ByVal pApp As IApplication, ByRef bDone As Boolean) As profileStruct()

        ' Samples TIN heights at every polyline vertex (Kind 1) and then every dSampDist along the
        ' line (Kind 0), both through ETS_GetTinPointValue; TIN edges are not consulted here.
        Dim bRightSide As Boolean
        Dim dRO As Double
        Dim pLO As Double
        Dim dSegLength As Double
        Dim dHeight As Double
        Dim j As Integer
        Dim ii As Integer
        Dim lSampPoints As Integer
        Dim pProfile() As profileStruct
        Dim pPointProfile As IPoint = Nothing
        Dim pTinPoint As IPoint
        Dim pStepProgressor As IStepProgressor
        Dim pStatusBar As IStatusBar '4.1.9
        ' Holds the unrounded station of each vertex so that an interval sample landing exactly on
        ' a vertex is not taken twice. Matching uses exact Double equality: with dSampDist 0.1,
        ' ten additions give 0.9999999999999999, which misses a vertex at 1.0, so both entries are
        ' kept.
        Dim aSampPoints As New Dictionary(Of Double, Double)
        Dim dSamp As Double
        Dim pPointCol As IPointCollection

        Try
            pStatusBar = pApp.StatusBar '4.1.9
            pStepProgressor = pStatusBar.ProgressBar '4.1.9
            '
            If pPl.IsEmpty Or pPl.Length = 0 Then
                ReDim pProfile(0)
                ETS_GzalsaZo_EsriTIN_Sample = pProfile
                Exit Function
            End If
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = 3
            pStepProgressor.StepValue = 1
            pStepProgressor.Show()
            pStepProgressor.Message = "Generating Profile"
            pStepProgressor.Position = 1
            '
            pPointCol = pPl
            ReDim pProfile(pPointCol.PointCount - 1)
            ii = 0
            For j = 0 To pPointCol.PointCount - 1
                pTinPoint = pPointCol.Point(j)
                dHeight = ETS_GetTinPointValue(pTin, pTinPoint)
                If j = 0 Then
                    pLO = 0.0#
                ElseIf j = pPointCol.PointCount - 1 Then
                    pLO = pPl.Length
                Else
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pTinPoint, False, pPointProfile, pLO, dRO, bRightSide)
                End If
                ' A repeated vertex station is added to aSampPoints only once.
                If Not aSampPoints.ContainsKey(pLO) Then aSampPoints.Add(pLO, pLO)
                ' Vertex stations are rounded to 2 decimals, while interval stations below are
                ' stored as computed.
                pProfile(ii).station = Math.Round(pLO, 2)
                pProfile(ii).height = dHeight
                pProfile(ii).Kind = 1
                '
                If dHeight <> -1000000000 Then
                    If dHeight < dYMin1 Then dYMin1 = dHeight
                    If dHeight > dYMax1 Then dYMax1 = dHeight
                End If
                ii = ii + 1
            Next j
            pStepProgressor.Position = 2
            pStepProgressor.Step()
            '
            dSegLength = pPl.Length
            ' The array is sized for the vertices plus Length / dSampDist rounded half to even, so
            ' length 105 with dSampDist 10 gives 10 slots for the samples at 10 through 100. A
            ' dSampDist of 0 makes the quotient infinite, CInt throws, and the Catch returns the
            ' one-element default array.
            lSampPoints = CInt(Math.Round((dSegLength / dSampDist), 0))
            ReDim Preserve pProfile(pPointCol.PointCount + lSampPoints - 1)
            ii = pPointCol.PointCount
            ' Sampling starts one step in, since station 0 is already the first vertex, and runs
            ' while dSamp <= Length, so a sample can fall exactly on the end.
            dSamp = dSampDist
            Do While dSamp <= dSegLength
                If aSampPoints.ContainsKey(dSamp) = False Then
                    pTinPoint = New ESRI.ArcGIS.Geometry.Point
                    ' asRatio False makes dSamp a distance along the line, and the new Point
                    ' created for each sample receives the location.
                    pPl.QueryPoint(esriSegmentExtension.esriNoExtension, dSamp, False, pTinPoint)
                    dHeight = ETS_GetTinPointValue(pTin, pTinPoint)
                    pProfile(ii).station = dSamp
                    pProfile(ii).height = dHeight
                    pProfile(ii).Kind = 0
                    If dHeight <> -1000000000 Then
                        If dHeight < dYMin1 Then dYMin1 = dHeight
                        If dHeight > dYMax1 Then dYMax1 = dHeight
                    End If
                    ii = ii + 1
                End If
                dSamp = dSamp + dSampDist
            Loop
            '
            ReDim Preserve pProfile(ii - 1)
            pStepProgressor.Position = 3
            pStepProgressor.Step()
            pStepProgressor.Hide()
            ' The array was trimmed to the ii filled entries: vertices first, then samples in
            ' rising station order.
            ETS_GzalsaZo_EsriTIN_Sample = pProfile

        Catch ex As Exception
            ' A failure is logged and returns the one-element default array, as for an empty path.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), "ETS_GzalsaZo_EsriTIN_Sample.2775", False)
            ReDim pProfile(0)
            Return pProfile

        End Try

    End Function

    ''' <summary>
    ''' Get Profile from an esri raster
    ''' </summary>
    ''' <param name="pPl">Profile Path</param>
    ''' <param name="pRaster">Esri Raster</param>
    ''' <param name="dSampDist">Sampling Distance</param>
    ''' <param name="dYMin1">min elevation</param>
    ''' <param name="dYMax1">max elevation</param>
    ''' <param name="pApp">ArcMap</param>
    ''' <param name="bDone">Running</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GzalsaZo_Raster(ByVal pPl As IPolyline, ByVal pRaster As ESRI.ArcGIS.DataSourcesRaster.IRaster2, ByVal dSampDist As Double, _
        ByRef dYMin1 As Double, ByRef dYMax1 As Double, ByVal pApp As IApplication, ByRef bDone As Boolean) As profileStruct()

        ' Runs the same two passes as ETS_GzalsaZo_EsriTIN_Sample, with heights read from band 0
        ' of the raster through ETS_GetRasterPointValue. Points are used in their own coordinates,
        ' with no projection to the raster's spatial reference.
        Dim bRightSide As Boolean
        Dim dRO As Double
        Dim pLO As Double
        Dim dSegLength As Double
        Dim dHeight As Double
        Dim j As Integer
        Dim ii As Integer
        Dim lSampPoints As Integer
        Dim pProfile() As profileStruct
        Dim pPointProfile As IPoint = Nothing
        Dim pTinPoint As IPoint
        Dim pStepProgressor As IStepProgressor
        Dim pStatusBar As IStatusBar '4.1.9
        Dim aSampPoints As New Dictionary(Of Double, Double)
        Dim dSamp As Double
        Dim pGeoDataset As IGeoDataset
        Dim pSpatRef As ISpatialReference
        Dim pPointCol As IPointCollection
        Dim pPoint As IPoint

        Try

            pStatusBar = pApp.StatusBar '4.1.9
            pStepProgressor = pStatusBar.ProgressBar '4.1.9
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = 3
            pStepProgressor.StepValue = 1
            pStepProgressor.Show()
            pStepProgressor.Message = "Generating Profile"
            pStepProgressor.Position = 1

            pGeoDataset = DirectCast(pRaster, IGeoDataset)
            pSpatRef = pGeoDataset.SpatialReference

            ' Unlike the TIN sampler, this routine shows the progressor before this check, so an
            ' empty or zero-length path returns with the progressor still displayed.
            If pPl.IsEmpty Or pPl.Length = 0 Then
                ReDim pProfile(0)
                ETS_GzalsaZo_Raster = pProfile
                Exit Function
            End If
            ' Vertex samples at each vertex in profile data line
            pPointCol = pPl
            ReDim pProfile(pPointCol.PointCount - 1)
            ii = 0
            For j = 0 To pPointCol.PointCount - 1
                pTinPoint = pPointCol.Point(j)
                ' A pixel read that fails or finds no value yields -1000000000, which the bound
                ' update below skips.
                dHeight = ETS_GetRasterPointValue(pRaster, pTinPoint)
                If j = 0 Then
                    pLO = 0.0#
                ElseIf j = pPointCol.PointCount - 1 Then
                    pLO = pPl.Length
                Else
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pTinPoint, False, pPointProfile, pLO, dRO, bRightSide)
                End If
                ' A repeated vertex station is added to aSampPoints only once.
                If Not aSampPoints.ContainsKey(pLO) Then aSampPoints.Add(pLO, pLO)
                pProfile(ii).station = Math.Round(pLO, 2)
                pProfile(ii).height = dHeight
                pProfile(ii).Kind = 1
                '
                If dHeight <> -1000000000 Then
                    If dHeight < dYMin1 Then dYMin1 = dHeight
                    If dHeight > dYMax1 Then dYMax1 = dHeight
                End If
                ii = ii + 1
            Next j
            pStepProgressor.Position = 2
            pStepProgressor.Step()
            '
            dSegLength = pPl.Length
            ' Sizing and sampling follow the TIN sampler: the vertex count plus Length / dSampDist
            ' rounded half to even, with samples from dSampDist up to and including Length.
            lSampPoints = CInt(Math.Round((dSegLength / dSampDist), 0))
            ReDim Preserve pProfile(pPointCol.PointCount + lSampPoints - 1)
            ii = pPointCol.PointCount
            dSamp = dSampDist
            Do While dSamp <= dSegLength
                If aSampPoints.ContainsKey(dSamp) = False Then
                    pPoint = New ESRI.ArcGIS.Geometry.Point
                    pPl.QueryPoint(esriSegmentExtension.esriNoExtension, dSamp, False, pPoint)
                    dHeight = ETS_GetRasterPointValue(pRaster, pPoint)
                    pProfile(ii).station = dSamp
                    pProfile(ii).height = dHeight
                    pProfile(ii).Kind = 0
                    If dHeight <> -1000000000 Then
                        If dHeight < dYMin1 Then dYMin1 = dHeight
                        If dHeight > dYMax1 Then dYMax1 = dHeight
                    End If
                    ii = ii + 1
                End If
                dSamp = dSamp + dSampDist
            Loop
            '
            pStepProgressor.Position = 3
            pStepProgressor.Step()
            ' The array is trimmed to the ii filled entries, vertices first and then samples in
            ' rising station order.
            ReDim Preserve pProfile(ii - 1)
            pStepProgressor.Hide()
            ETS_GzalsaZo_Raster = pProfile

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), "ETS_GzalsaZo_Raster.2885", False)
            ReDim pProfile(0)
            Return pProfile

        End Try

    End Function

    ''' <summary>
    ''' Get Profile from ET TIN 6
    ''' </summary>
    ''' <param name="pPl"></param>
    ''' <param name="pSurfaceFC"></param>
    ''' <param name="dYMin1"></param>
    ''' <param name="dYMax1"></param>
    ''' <param name="pApp"></param>
    ''' <param name="bDone"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GzalsaZo_ETTIN(ByVal pPl As IPolyline, ByVal pSurfaceFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
        ByRef dYMin1 As Double, ByRef dYMax1 As Double, ByVal pApp As IApplication, ByRef bDone As Boolean) As profileStruct()

        ' Reads heights from a feature class of triangle polygons with Z vertices. The first pass
        ' gives each polyline vertex a height interpolated by ETS_GetZFromTriangle in a triangle
        ' that contains or touches it. The second pass intersects every triangle crossing the line
        ' with the line and appends the crossing points, with their own Z, as Kind 0.
        Dim bRightSide As Boolean
        Dim dRightOffset As Double
        Dim dLeftOffset As Double
        Dim dDiv As Double
        Dim dHeight As Double
        Dim ix As Integer
        Dim ii As Integer
        Dim iy As Integer
        Dim lFeatureCount As Integer
        Dim pProfile() As profileStruct
        Dim pPoint As IPoint
        Dim pTinPoint As IPoint = Nothing
        Dim pPolygon As IPolygon
        Dim pStepProgressor As IStepProgressor
        Dim pRelOp As IRelationalOperator
        Dim pStatusBar As IStatusBar '4.1.9
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim pFeat As IFeature
        Dim pTopo As ITopologicalOperator2
        Dim pPointCol As IPointCollection
        Dim pMPoint As IPointCollection
        Dim pSpatialFilter As ISpatialFilter

        Try
            pStatusBar = pApp.StatusBar '4.1.9
            pStepProgressor = pStatusBar.ProgressBar '4.1.9
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = 5
            pStepProgressor.StepValue = 1
            pStepProgressor.Show()
            pStepProgressor.Message = "Generating Profile"
            pStepProgressor.Position = 1

            If pPl.IsEmpty Or pPl.Length = 0 Then
                ReDim pProfile(0)
                ETS_GzalsaZo_ETTIN = pProfile
                Exit Function
            End If
            pPointCol = pPl
            ' Copying the vertices into a multipoint lets one spatial query fetch every triangle
            ' that meets any vertex.
            pMPoint = New ESRI.ArcGIS.Geometry.Multipoint
            ' Make a MultiPoint feature out of the centerline
            ' Do this so that we are using shared vertexes
            For ix = 0 To pPointCol.PointCount - 1
                pMPoint.AddPoint(pPointCol.Point(ix))
            Next ix
            '
            pStepProgressor.Position = 2
            pStepProgressor.Step()
            '
            ReDim pProfile(pPointCol.PointCount - 1)
            ' The vertex entries start at their defaults, so Kind 0 in the pass below means that
            ' no triangle has given this vertex a height yet.
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            With pSpatialFilter
                .Geometry = pMPoint
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            '
            pFeatCur = pSurfaceFC.Search(pSpatialFilter, False)
            pFeat = pFeatCur.NextFeature

            pStepProgressor.Position = 3
            pStepProgressor.Step()
            'iterate and select intersected triangle
            Do Until pFeat Is Nothing
                pPolygon = pFeat.Shape
                If pPolygon.IsEmpty = True Then GoTo NextFeat
                pRelOp = CType(pPolygon, IRelationalOperator)
                '
                For ix = 0 To pMPoint.PointCount - 1
                    ' Kind doubles as the sampled flag, so a vertex on a shared triangle edge
                    ' takes its height from the first such triangle the cursor returns. A vertex
                    ' that no triangle contains or touches keeps station 0, height 0 and Kind 0 in
                    ' the result.
                    If pProfile(ix).Kind = 0 Then       ' This vertex is not sampled yet
                        pPoint = pMPoint.Point(ix)
                        'add point if it lies on the triangle
                        If pRelOp.Contains(pPoint) = True Or pRelOp.Touches(pPoint) = True Then
                            dHeight = ETS_GetZFromTriangle(pPoint, pPolygon)
                            If ix = 0 Then
                                dLeftOffset = 0
                            ElseIf ix = pMPoint.PointCount - 1 Then
                                dLeftOffset = pPl.Length
                            Else
                                pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pTinPoint, dLeftOffset, dRightOffset, bRightSide)
                            End If
                            ' Vertex stations are stored unrounded here, while crossing stations
                            ' below are rounded to 2 decimals.
                            pProfile(ix).station = dLeftOffset
                            pProfile(ix).height = dHeight
                            pProfile(ix).Kind = 1
                            '
                            If dHeight < dYMin1 Then
                                dYMin1 = dHeight
                            End If
                            If dHeight > dYMax1 Then
                                dYMax1 = dHeight
                            End If
                        End If
                    End If
                Next ix
NextFeat:
                pFeat = pFeatCur.NextFeature
            Loop
            '
            ii = UBound(pProfile) + 1

            pStepProgressor.Position = 4
            pStepProgressor.Step()
            pSpatialFilter.Geometry = pPl
            pSpatialFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            pSpatialFilter.GeometryField = pSurfaceFC.ShapeFieldName
            ' The count over the same filter only sizes the progressor; the first cursor is
            ' released before the filter is reused for a search along the whole line.
            lFeatureCount = pSurfaceFC.FeatureCount(pSpatialFilter)
            ArcGisHelpers.ET_ReleaseObject(pFeatCur)
            pFeatCur = Nothing
            pFeatCur = pSurfaceFC.Search(pSpatialFilter, False)
            pFeat = pFeatCur.NextFeature
            pStepProgressor.Position = 5
            pStepProgressor.Step()
            pStepProgressor.Hide()
            pTopo = pPl
            'iterate and select intersected triangle
            If lFeatureCount = 0 Then
                ' If no triangle crosses the line, the result drops to the one-element default
                ' array and the vertex heights found above are discarded.
                ReDim pProfile(0)
                ETS_GzalsaZo_ETTIN = pProfile
                Exit Function
            End If
            ' dDiv is a tenth of the triangle count, floored at 1, so with 35 triangles it is 3.5
            ' and progress updates at iy 0, 7, 14, 21 and 28. A count of 1 is raised to 2 so the
            ' progressor range is not 1 to 1.
            dDiv = lFeatureCount / 10
            If dDiv <= 1 Then
                dDiv = 1
            End If
            If lFeatureCount = 1 Then
                lFeatureCount = 2
            End If
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = lFeatureCount
            pStepProgressor.StepValue = dDiv
            pStepProgressor.Show()
            iy = 0      ' Counter index
            Do Until pFeat Is Nothing
                'add a step
                If iy < lFeatureCount Then
                    If iy Mod dDiv = 0 Then
                        pStepProgressor.Position = iy
                        pStepProgressor.Message = "Processing Feature " & Str(iy)
                        pStepProgressor.Step()
                    End If
                End If
                'Cast the feature as a polygon, put the intersect section into the distance profile
                pPolygon = pFeat.Shape
                If pPolygon.IsEmpty = True Then GoTo nextFeature
                'Takes only the points where the triangle crosses the profile
                pTopo = pPolygon
                ' The intersection yields the points where the line meets this triangle's
                ' boundary, and the Z each point carries becomes the height with no further
                ' interpolation.
                pPointCol = pTopo.Intersect(pPl, ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry0Dimension)
                ' The array grows by the crossing count plus one for each triangle, leaving spare
                ' slots that the final trim to ii entries removes; ii began at the vertex count.
                ReDim Preserve pProfile(UBound(pProfile) + pPointCol.PointCount + 1)

                For ix = 0 To pPointCol.PointCount - 1
                    pPoint = pPointCol.Point(ix)
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pTinPoint, dLeftOffset, dRightOffset, bRightSide)
                    pProfile(ii).station = Math.Round(dLeftOffset, 2)
                    dHeight = pPoint.Z
                    pProfile(ii).height = dHeight
                    pProfile(ii).Kind = 0

                    If dHeight < dYMin1 Then
                        dYMin1 = dHeight
                    End If

                    If dHeight > dYMax1 Then
                        dYMax1 = dHeight
                    End If
                    ii = ii + 1
                Next ix
nextFeature:
                iy = iy + 1
                pFeat = pFeatCur.NextFeature
            Loop
            '
            ReDim Preserve pProfile(ii - 1)
            ' The array was trimmed just above. Entries are the vertices in line order, then
            ' crossings grouped by triangle in cursor order, and a crossing on an edge shared by
            ' two triangles appears once for each.
            pStepProgressor.Hide()
            ETS_GzalsaZo_ETTIN = pProfile

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), "ETS_GzalsaZo_ETTIN.3065", False)
            ReDim pProfile(0)
            Return pProfile
        Finally
            ' Releases the search cursor on every exit, including the early returns inside the
            ' Try.
            ArcGisHelpers.ET_ReleaseObject(pFeatCur)
        End Try

    End Function

    ''' <summary>
    ''' Get Profile from ET TIN 6 Sample
    ''' </summary>
    ''' <param name="pPl"></param>
    ''' <param name="pSurfaceFC"></param>
    ''' <param name="dSampleDistance"></param>
    ''' <param name="dYMin1"></param>
    ''' <param name="dYMax1"></param>
    ''' <param name="pApp"></param>
    ''' <param name="bDone"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GzalsaZo_ETTIN_Sample(ByVal pPl As IPolyline, ByVal pSurfaceFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
        ByVal dSampleDistance As Double, _
        ByRef dYMin1 As Double, ByRef dYMax1 As Double, ByVal pApp As IApplication, ByRef bDone As Boolean) As profileStruct()

        ' Collects the polyline vertices and the interval samples into one multipoint, asks the
        ' feature class once for every triangle that meets it, and gives each point a height
        ' interpolated in the first triangle that contains or touches it. Points no triangle
        ' covers are appended with -1000000000. Kind marks entries whose rounded station equals a
        ' vertex station.
        Dim bRightSide As Boolean
        Dim dRightOffset As Double
        Dim dLeftOffset As Double
        Dim iPCount As Integer
        Dim dTestExact As Double
        Dim dDescrete As Double
        Dim dDiv As Double
        Dim dSegLength As Double
        Dim dGroundElev As Double
        Dim pProfile() As profileStruct
        Dim iProfileCount As Integer
        Dim i As Integer
        Dim iy As Integer
        Dim ix As Integer
        Dim pSampPoint As IPoint
        Dim pPoint As IPoint
        Dim pPolygon As IPolygon
        Dim pStepProgressor As IStepProgressor
        Dim pRelOp As IRelationalOperator
        Dim pStatusBar As IStatusBar '4.1.9
        Dim pSpatialFilter As ISpatialFilter
        Dim pFeatCur As IFeatureCursor
        Dim pFeat As IFeature
        Dim aProcessedPoints As Dictionary(Of Integer, Integer)
        Dim aSampPoints As New Dictionary(Of Double, IPoint)
        pSampPoint = Nothing
        aProcessedPoints = New Dictionary(Of Integer, Integer)
        Dim pPointCol As IPointCollection
        Dim pGeoCol As IPointCollection

        Try
            pStatusBar = pApp.StatusBar '4.1.9
            pStepProgressor = pStatusBar.ProgressBar '4.1.9
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = 4
            pStepProgressor.StepValue = 1
            pStepProgressor.Show()
            pStepProgressor.Message = "Generating Profile"
            pStepProgressor.Position = 1

            If pPl.IsEmpty Or pPl.Length = 0 Then
                ReDim pProfile(0)
                ETS_GzalsaZo_ETTIN_Sample = pProfile
                Exit Function
            End If
            pPointCol = CType(pPl, IPointCollection)
            ' Every vertex is added to the multipoint before the duplicate test, so multipoint
            ' index i equals vertex index i; only aSampPoints is limited to distinct stations.
            pGeoCol = New Multipoint
            'add polyline to multipoint to side condition the shared vertexes
            For i = 0 To pPointCol.PointCount - 1
                pPoint = pPointCol.Point(i)
                pGeoCol.AddPoint(pPoint)
                If i = 0 Then
                    dLeftOffset = 0.0#
                ElseIf i = pPointCol.PointCount - 1 Then
                    dLeftOffset = pPl.Length
                    ' The last vertex's index and exact station are kept so that in the triangle
                    ' pass this point gets the full Length instead of a projected value.
                    dTestExact = dLeftOffset
                    iPCount = i
                Else
                    pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pSampPoint, dLeftOffset, dRightOffset, bRightSide)
                End If
                ' Stations are rounded to 6 decimals, so 12.3456789 becomes 12.345679, and the
                ' dictionary keys match the rounded stations computed later.
                dLeftOffset = Math.Round(dLeftOffset, 6)
                'take only distinct sample points
                If aSampPoints.ContainsKey(dLeftOffset) = True Then Continue For
                aSampPoints.Add(dLeftOffset, pPoint)
            Next i
            pStepProgressor.Position = 2
            pStepProgressor.Step()
            'sample polyline, add sample points to existing 
            '   first get sample interval based on centerline sample points
            dSegLength = pPl.Length
            ' Rounding each step to 6 decimals keeps repeated addition from drifting: with a
            ' sample distance of 0.1 the tenth step is exactly 1.0 and matches a vertex key of
            ' 1.0, where plain addition would give 0.9999999999999999.
            dDescrete = Math.Round(dSampleDistance, 6)
            'Get sample number above based on interval
            Do While dDescrete <= dSegLength
                'sample according to exact length of polyline, not the vertexes plus the sample increments
                pPoint = New ESRI.ArcGIS.Geometry.Point
                pPl.QueryPoint(esriSegmentExtension.esriNoExtension, dDescrete, False, pPoint)
                'take only distinct sample points
                If aSampPoints.ContainsKey(dDescrete) = True Then
                    dDescrete = Math.Round(dDescrete + dSampleDistance, 6)
                    Continue Do
                End If
                pGeoCol.AddPoint(pPoint)
                dDescrete = Math.Round(dDescrete + dSampleDistance, 6)
            Loop
            'Create the SampleProfile array
            pStepProgressor.Position = 3
            pStepProgressor.Step()
            ' There is one slot per point plus a spare. Because aProcessedPoints lets each point
            ' be written only once, iy can reach at most PointCount, and the array is trimmed to
            ' iy entries at the end.
            ReDim pProfile(pGeoCol.PointCount)
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            With pSpatialFilter
                .Geometry = pGeoCol
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            ' The count only sizes the progressor; a count of zero returns the one-element default
            ' array.
            iProfileCount = pSurfaceFC.FeatureCount(pSpatialFilter)
            pFeatCur = pSurfaceFC.Search(pSpatialFilter, False)
            pFeat = pFeatCur.NextFeature
            pStepProgressor.Position = 4
            pStepProgressor.Step()
            pStepProgressor.Hide()
            ix = 0      'counters for the features and the profile points
            iy = 0
            If iProfileCount = 0 Then
                ReDim pProfile(0)
                ETS_GzalsaZo_ETTIN_Sample = pProfile
                Exit Function
            End If
            dDiv = iProfileCount / 10
            If dDiv < 1 Then
                dDiv = 1
            End If
            If iProfileCount = 1 Then
                iProfileCount = 2
            End If
            pStepProgressor.MinRange = 1
            pStepProgressor.MaxRange = iProfileCount
            pStepProgressor.StepValue = dDiv
            pStepProgressor.Show()

            Do Until pFeat Is Nothing
                'add a step
                If (ix < iProfileCount) Then
                    If ((ix Mod dDiv) = 0) Then
                        pStepProgressor.Position = ix
                        pStepProgressor.Message = "Processing Feature " & Str(ix)
                        pStepProgressor.Step()
                    End If
                End If
                'Cast the feature as a polygon, put the intersect section into the distance profile
                pPolygon = pFeat.Shape
                If pPolygon.IsEmpty = True Then GoTo NextFeature
                pRelOp = DirectCast(pPolygon, IRelationalOperator)
                'iterate the sample points that are not processed yet
                '   and take those that lie in this triangle
                'update the profile
                For i = 0 To pGeoCol.PointCount - 1
                    ' aProcessedPoints is keyed by multipoint index, so each point takes its
                    ' height from the first triangle in cursor order that contains or touches it,
                    ' and later triangles skip it.
                    If aProcessedPoints.ContainsKey(i) = True Then Continue For
                    pPoint = pGeoCol.Point(i)
                    'add point if not aleady added
                    If pRelOp.Contains(pPoint) Or pRelOp.Touches(pPoint) Then
                        dGroundElev = ETS_GetZFromTriangle(pPoint, pPolygon)
                        ' The last vertex gets the stored full Length; every other point is
                        ' projected onto pPl and rounded to 6 decimals.
                        If i = iPCount Then
                            dLeftOffset = dTestExact
                        Else
                            pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pSampPoint, dLeftOffset, dRightOffset, bRightSide)
                        End If
                        dLeftOffset = Math.Round(dLeftOffset, 6)
                        pProfile(iy).station = dLeftOffset
                        pProfile(iy).height = dGroundElev
                        If dGroundElev < dYMin1 Then dYMin1 = dGroundElev
                        If dGroundElev > dYMax1 Then dYMax1 = dGroundElev
                        ' Kind is 1 when the rounded station is a vertex station, which includes
                        ' each copy of a repeated vertex.
                        If aSampPoints.ContainsKey(dLeftOffset) = True Then
                            pProfile(iy).Kind = 1
                        Else
                            pProfile(iy).Kind = 0
                        End If
                        iy = iy + 1
                        aProcessedPoints.Add(i, 0)
                    End If
                Next i
NextFeature:
                ix = ix + 1
                pFeat = pFeatCur.NextFeature
            Loop
            ArcGisHelpers.ET_ReleaseObject(pFeatCur)
            ' Points that no returned triangle contains or touches are added after the others with the
            ' -1000000000 height and leave dYMin1 and dYMax1 untouched. The result is grouped by
            ' triangle, then these leftovers, and is not sorted by station.
            If pGeoCol.PointCount <> aProcessedPoints.Count Then
                For i = 0 To pGeoCol.PointCount - 1
                    If aProcessedPoints.ContainsKey(i) = False Then
                        pPoint = pGeoCol.Point(i)
                        dGroundElev = -1000000000.0#
                        ' Leftover points are all projected onto the line, the last vertex
                        ' included, without the exact-Length shortcut used in the triangle pass.
                        pPl.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pSampPoint, dLeftOffset, dRightOffset, bRightSide)
                        dLeftOffset = Math.Round(dLeftOffset, 6)
                        pProfile(iy).station = dLeftOffset
                        pProfile(iy).height = dGroundElev
                        If aSampPoints.ContainsKey(dLeftOffset) = True Then
                            pProfile(iy).Kind = 1
                        Else
                            pProfile(iy).Kind = 0
                        End If
                        iy = iy + 1
                    End If
                Next i
            End If
            ' The array is trimmed to the iy filled entries; the spare slot and any unused slots
            ' are dropped.
            ReDim Preserve pProfile(iy - 1)

            pStepProgressor.Hide()
            ETS_GzalsaZo_ETTIN_Sample = pProfile

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), "ETS_GzalsaZo_ETTIN_Sample.3217", False)
            ' Unlike the other builders, a failure here returns Nothing rather than a one-element
            ' array, so callers must test for both.
            ETS_GzalsaZo_ETTIN_Sample = Nothing
        End Try

    End Function

    ''' <summary>
    ''' 	Code obtains Z elevation from Esri TIN
    ''' 	X returned is GROUND Z value at point, or -1000000000 if error is generated
    ''' </summary>
    ''' <param name="pTin"></param>
    ''' <param name="pPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GetTinPointValue(ByVal pTin As ESRI.ArcGIS.Geodatabase.ITin, ByVal pPoint As IPoint) As Double

        ' Reads the TIN surface height at the point's X and Y through IFunctionalSurface; the
        ' point's own Z and its spatial reference are not used.
        Dim dCheckValue As Double
        Dim pCheckValue As Double

        Try
            Dim pFuncSuf As IFunctionalSurface
            'Cast interface to Functional surface, to use appropriate functional surface properties and methods
            pFuncSuf = pTin
            'get Z value
            pCheckValue = pFuncSuf.Z(pPoint.X, pPoint.Y)
            'set return CheckValue
            dCheckValue = CDbl(CStr(pCheckValue))
            Return dCheckValue

        Catch ex As Exception
            ' Any exception from the cast, the surface query or the string round trip is returned
            ' as -1000000000.
            Return -1000000000

        End Try
    End Function

    ''' <summary>
    ''' 	Code obtains Z value from raster image
    ''' </summary>
    ''' <param name="pRaster"></param>
    ''' <param name="pPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETS_GetRasterPointValue(ByVal pRaster As ESRI.ArcGIS.DataSourcesRaster.IRaster2, ByVal pPoint As IPoint) As Double

        Dim dCheckValue As Double

        Try
            ' The map X and Y are turned into a pixel column and row by IRaster2, and band 0 is
            ' read; the point must already be in the raster's coordinate system, since no
            ' projection is done.
            Dim lPixelColumn As Integer = pRaster.ToPixelColumn(pPoint.X)
            Dim lPixelRow As Integer = pRaster.ToPixelRow(pPoint.Y)
            Dim sCheckValue As String = CStr(pRaster.GetPixelValue(0, lPixelColumn, lPixelRow))
            ' A Nothing pixel value becomes an empty string through CStr and is mapped to
            ' -1000000000; any other value is parsed back to Double.
            If sCheckValue = "" Then
                dCheckValue = -1000000000
            Else
                dCheckValue = CDbl(sCheckValue)
            End If
            Return dCheckValue

        Catch ex As Exception
            ' An exception, such as a failing pixel read, also yields -1000000000.
            Return -1000000000

        End Try
    End Function

    ''' <summary>
    ''' 	Code obtains Z value from FC for a surface geodatabase feature class
    ''' </summary>
    ''' <param name="pFC">Draped Geodatabase Feature Class</param>
    ''' <param name="pPoint">3D X,Y,Z  MP Point</param>
    ''' <returns>GROUND Z value at point, or -1000000000 if error is generated</returns>
    ''' <remarks></remarks>
    Public Function ETS_GetETTinPointValue(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pPoint As IPoint) As Double

        ' Finds the triangle under a point in a feature class of triangle polygons and
        ' interpolates its height with ETS_GetZFromTriangle.
        Dim dZ As Double
        Dim pFeat As IFeature
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim pPolygon As IPolygon
        Dim pRelOp As IRelationalOperator
        Dim lFeatureCount As Integer
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pSpatRef As ISpatialReference
        Dim pSpatRef2 As ESRI.ArcGIS.Geometry.ISpatialReference2
        Dim pSpatialFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter

        Try
            'project spatial reference of point
            pGeoDataset = DirectCast(pFC, ESRI.ArcGIS.Geodatabase.IGeoDataset)
            pSpatRef = pGeoDataset.SpatialReference
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            pSpatRef2 = pPoint.SpatialReference
            ' Project changes pPoint in place, so the caller's point is left in the feature
            ' class's spatial reference after this call.
            pPoint.Project(pSpatRef)
            With pSpatialFilter
                .Geometry = pPoint
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pFC.ShapeFieldName
            End With
            lFeatureCount = pFC.FeatureCount(pSpatialFilter)
            ' The branch depends on how many features intersect the point. None gives -1000000000.
            ' Exactly one is interpolated without a containment test. With more, the first
            ' non-empty triangle that is not disjoint from the point is used.
            Select Case lFeatureCount
                Case Is = 0
                    'return error
                    Return -1000000000
                Case Is = 1
                    'return value
                    pFeatCur = pFC.Search(pSpatialFilter, False)
                    pFeat = pFeatCur.NextFeature
                    pPolygon = pFeat.Shape
                    ' An empty single triangle also gives -1000000000.
                    If pPolygon.IsEmpty = True Then
                        Return -1000000000
                    Else
                        dZ = ETS_GetZFromTriangle(pPoint, pPolygon)
                        Return dZ
                    End If
                Case Else
                    'iterate and search which features contain this point
                    pFeatCur = pFC.Search(pSpatialFilter, False)
                    pFeat = pFeatCur.NextFeature
                    Do Until pFeat Is Nothing
                        If pFeat.Shape Is Nothing Then GoTo NextFeature
                        pPolygon = pFeat.Shape
                        If pPolygon.IsEmpty = True Then GoTo NextFeature
                        pRelOp = DirectCast(pPolygon, IRelationalOperator)
                        If pRelOp.Disjoint(pPoint) Then GoTo NextFeature
                        dZ = ETS_GetZFromTriangle(pPoint, pPolygon)
                        Return dZ
NextFeature:
                        pFeat = pFeatCur.NextFeature
                    Loop
                    ArcGisHelpers.ET_ReleaseObject(pFeatCur)
                    pFeatCur = Nothing
            End Select

        Catch ex As Exception
            Return -1000000000

        Finally
            ' Releases the cursor on every exit, including the Returns from inside the Select.
            ArcGisHelpers.ET_ReleaseObject(pFeatCur)
        End Try
    End Function

    ''' <summary>
    ''' 	Explodes a multipart polygon or polyline into single part geometries
    ''' </summary>
    ''' <param name="pGeometry">Polygon or polyline</param>
    ''' <returns>Geometry bag with the parts, empty for a polyline without length, or Nothing if an error is generated</returns>
    ''' <remarks></remarks>
    Public Function ETS_ExplodeSingle(ByVal pGeometry As IGeometry) As IGeometryCollection

        Dim Rings As Integer
        Dim pRingArray() As IRing
        Dim pInteriorRingArray() As IRing
        Dim iInteriorRing As Integer
        Dim iPoints As Integer
        Dim iRings As Integer
        Dim pInteriorRingCount As Integer
        Dim pPolygon As IPolygon
        Dim pGeoCollection2 As IGeometryCollection
        Dim pTempCol As IGeometryCollection
        Dim pPath As ESRI.ArcGIS.Geometry.IPath
        Dim pPolygon2 As IPolygon2
        Dim pPolyline As IPolyline
        Dim Ring As IRing
        Dim pGeoCollection As IGeometryCollection

        Try
            ' Every path that does not hit an exception returns this GeometryBag, which may be
            ' empty; only the Catch gives Nothing.
            pGeoCollection = New GeometryBag

            'if polygon
            If TypeOf pGeometry Is ESRI.ArcGIS.Geometry.IPolygon Then
                pPolygon2 = CType(pGeometry, IPolygon2)
                pTempCol = DirectCast(pPolygon2, IGeometryCollection)
                ' A polygon whose collection holds a single ring goes into the bag unchanged.
                If pTempCol.GeometryCount = 1 Then
                    'Multi-part: Only one geometry no need to explode to parts.
                    pGeoCollection.AddGeometry(pPolygon2)
                    Return pGeoCollection
                End If

                ' The arrays get one spare slot, and the query fills them from element 0. Each
                ' exterior ring becomes its own polygon carrying its interior rings, so a polygon
                ' with two outer rings, the first holding one hole, explodes into two polygons
                ' with two rings and one ring.
                iRings = pPolygon2.ExteriorRingCount
                ReDim pRingArray(iRings)
                pPolygon2.QueryExteriorRingsEx(iRings, pRingArray(0))

                'For each Ring in array make new Polygon
                For Rings = 0 To iRings - 1
                    Ring = pRingArray(Rings)
                    pPolygon = New Polygon
                    pGeoCollection2 = DirectCast(pPolygon, IGeometryCollection)
                    pGeoCollection2.AddGeometry(DirectCast(Ring, IGeometry))
                    pInteriorRingCount = pPolygon2.InteriorRingCount(Ring)
                    If pInteriorRingCount > 0 Then
                        ReDim pInteriorRingArray(pInteriorRingCount)
                        pPolygon2.QueryInteriorRingsEx(Ring, pInteriorRingCount, pInteriorRingArray(0))
                        For iInteriorRing = 0 To pInteriorRingCount - 1
                            pGeoCollection2.AddGeometry(DirectCast(pInteriorRingArray(iInteriorRing), IGeometry))
                        Next
                    End If
                    pGeoCollection.AddGeometry(DirectCast(pGeoCollection2, IGeometry))
                Next

            Else
                'if polyline
                pPolyline = DirectCast(pGeometry, ESRI.ArcGIS.Geometry.IPolyline)
                ' Any geometry that is not an IPolygon is cast to IPolyline, and a failed cast
                ' falls into the Catch and gives Nothing; a polyline of zero length gives an empty
                ' bag.
                If pPolyline.Length <= 0 Then
                    Return pGeoCollection 'Return empty geometry but not nothing
                End If
                pTempCol = DirectCast(pPolyline, IGeometryCollection)
                ' A single-path polyline goes into the bag unchanged.
                If pTempCol.GeometryCount = 1 Then
                    'Multi-part: Only one geometry no need to explode to parts.
                    pGeoCollection.AddGeometry(pPolyline)
                    GoTo RETURNRESULT
                End If
                For iPoints = 0 To pTempCol.GeometryCount - 1
                    pPath = DirectCast(pTempCol.Geometry(iPoints), ESRI.ArcGIS.Geometry.IPath)
                    ' Zero-length paths are dropped, so the bag may hold fewer parts than the
                    ' polyline has paths.
                    If pPath.Length > 0 Then
                        pGeoCollection2 = New Polyline
                        pGeoCollection2.AddGeometry(pPath)
                        pGeoCollection.AddGeometry(DirectCast(pGeoCollection2, IGeometry))
                    End If
                Next
            End If
RETURNRESULT:
            Return pGeoCollection

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 	Code obtains Z value from a triangle's plane
    ''' </summary>
    ''' <param name="pPoint">3D Z MP Point</param>
    ''' <param name="pPolygon">3D Z MP Polygon</param>
    ''' <returns>
    ''' GROUND Z value at point, or the Z of the first vertex if the plane cannot be calculated
    ''' </returns>
    ''' <remarks></remarks>
    Public Function ETS_GetZFromTriangle(ByVal pPoint As IPoint, ByVal pPolygon As IPolygon) As Double

        ' Treats the first three vertices of the polygon's point collection as the triangle and
        ' evaluates the plane through them at the point's X and Y; a point outside the triangle
        ' gets the value of the extended plane.
        Dim dZ1 As Double
        Dim a As Double
        Dim b As Double
        Dim c As Double

        Try
            Dim dPx, dX1, dX2, dX21, dX3, dX31, dX32, dPy As Double
            Dim dY1, dY2, dY21, dY3, dY31, dY32 As Double
            Dim dZ2, dZ21, dZ3, dZ31, dZ32 As Double
            Dim dPointZ As Double
            Dim pPointCol As IPointCollection = DirectCast(pPolygon, IPointCollection)
            ' The point to interpolate
            dPx = pPoint.X
            dPy = pPoint.Y
            ' The next 3 points are the three vertices of the triangle
            dX1 = pPointCol.Point(0).X
            dY1 = pPointCol.Point(0).Y
            dZ1 = pPointCol.Point(0).Z
            dX2 = pPointCol.Point(1).X
            dY2 = pPointCol.Point(1).Y
            dZ2 = pPointCol.Point(1).Z
            dX3 = pPointCol.Point(2).X
            dY3 = pPointCol.Point(2).Y
            dZ3 = pPointCol.Point(2).Z
            ' Rotate the vertices so that the first two have different X
            If dX2 = dX1 Then
                dX1 = pPointCol.Point(1).X
                dY1 = pPointCol.Point(1).Y
                dZ1 = pPointCol.Point(1).Z
                dX2 = pPointCol.Point(2).X
                dY2 = pPointCol.Point(2).Y
                dZ2 = pPointCol.Point(2).Z
                dX3 = pPointCol.Point(0).X
                dY3 = pPointCol.Point(0).Y
                dZ3 = pPointCol.Point(0).Z
            End If
            If dX2 = dX1 Then
                dX1 = pPointCol.Point(2).X
                dY1 = pPointCol.Point(2).Y
                dZ1 = pPointCol.Point(2).Z
                dX2 = pPointCol.Point(0).X
                dY2 = pPointCol.Point(0).Y
                dZ2 = pPointCol.Point(0).Z
                dX3 = pPointCol.Point(1).X
                dY3 = pPointCol.Point(1).Y
                dZ3 = pPointCol.Point(1).Z
            End If
            ' Set up the differences between the vertices
            dX21 = dX2 - dX1
            dY21 = dY2 - dY1
            dZ21 = dZ2 - dZ1
            dX31 = dX3 - dX1
            dY31 = dY3 - dY1
            dZ31 = dZ3 - dZ1
            dX32 = dX3 - dX2
            dY32 = dY3 - dY2
            dZ32 = dZ3 - dZ2
            ' a degenerate triangle gives no plane: take the Z of the first vertex
            If dX21 * (dY21 * dX31 - dY31 * dX21) = 0 Or (dY21 * dX31 - dY31 * dX21) = 0 Then
                dPointZ = dZ1
                Return dPointZ
            End If
            'if not, then push forward...
            '   write out the equation for a plane through 3 points
            a = (dZ21 * (dY21 * dX31 - dY31 * dX21) - dY21 * (dZ21 * dX31 - dZ31 * dX21)) / (dX21 * (dY21 * dX31 - dY31 * dX21))
            b = (dZ21 * dX31 - dZ31 * dX21) / (dY21 * dX31 - dY31 * dX21)
            c = dZ1 - a * dX1 - b * dY1
            ' and the plane gives the Z GROUND Value at the point.
            dPointZ = a * dPx + b * dPy + c
            Return dPointZ
        Catch ex As Exception
            ' On an exception, the Z read so far for the first vertex is returned, or 0 when the
            ' failure came before it was read.
            Return dZ1
        End Try

    End Function

#End Region

End Module
End Namespace
