Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module LayerQueries

#Region "ElementInfo stuff"
    ''' <summary>
    ''' Walks the feature layers of the focus map, including those inside group layers, and adds the
    ''' name of each valid layer whose feature class fits the category pTyp. An empty map returns
    ''' Nothing, while a map with layers but no match returns an empty Collection, and so does an
    ''' unknown pTyp, because no Case matches and nothing is added. Names are added without keys, so
    ''' two layers with the same name both appear and cannot be told apart when they are later
    ''' looked up by name.
    ''' </summary>
    Public Function ET_GetFeatureLayers(ByRef pTyp As String, Optional ByVal bVis As Boolean = False) As Collection

        'Returns the names of the feature layers of the given type
        'bVis -false: all valid layers
        'bVis -true: only visible layers
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer

        ' The map queried is whichever data frame has focus at the time of the call, so two calls
        ' can give different results if the user switches data frames in between.
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayer = Nothing
        pFeatureLayers = New Collection
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            ' Checking the layer count first lets an empty map return Nothing before any UID or
            ' enumerator is created; callers therefore have to handle both Nothing and an empty
            ' Collection.
            If pMap.LayerCount = 0 Then
                'No valid data
                ET_GetFeatureLayers = Nothing
                Exit Function
            End If

            'only FeatureLayers
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            ' The True argument makes Map.Layers recurse into group layers, so nested layers are
            ' listed too; Reset places the enumerator before its first layer so the following Next
            ' returns the first one.
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next

            Do While Not pFeatureLayer Is Nothing
                'MapLayer is valid
                If pFeatureLayer.Valid Then
                    ' Each Case tests the shape type of the layer's feature class and, except for
                    ' Meßlinien and Tin, also rejects annotation classes; the bVis test is
                    ' repeated inside every Case, so a layer is added at most once per visit of
                    ' the loop.
                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Break-/Modell-/Kontrolllinien"
                            ' Example: with pTyp Break-/Modell-/Kontrolllinien a polyline layer
                            ' and a polygon layer are both listed, but a point or multipoint layer
                            ' is not; the parentheses make the annotation test apply to both
                            ' accepted shapes.
                            If (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon) And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Linien_Strukturpunkte"
                            ' Example: for Linien_Strukturpunkte a polygon, a polyline and a
                            ' multipoint layer are all listed, while a point layer is not, since
                            ' point and multipoint are separate shape types.
                            If (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint) And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Punkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Strukturpunkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Meßlinien"
                            ' Meßlinien accepts every shape except multipoint and does not test
                            ' the feature type, so point, polygon, polyline and annotation layers
                            ' all pass.
                            If pFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                If bVis Then
                                    If pFeatureLayer.Visible Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    End If
                                Else
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        ' Tin applies no geometry or feature-type test at all: every valid feature
                        ' layer is listed, subject only to the bVis rule.
                        Case "Tin"
                            If bVis Then
                                If pFeatureLayer.Visible Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            Else
                                pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ' A Return inside Try still runs the Finally block before the caller receives the
            ' Collection.
            Return pFeatureLayers
        Catch ex As Exception
            Return Nothing
        Finally
            ' The extra parentheses turn each argument into an expression, so it is passed by
            ' value even to a ByRef parameter, and ET_ReleaseObject cannot reassign the local
            ' variable; the same pattern recurs in every Finally block below.
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

    ''' <summary>
    ''' Lists the names of valid feature layers of the category pTyp whose shape field is M-aware,
    ''' with the same shape and annotation tests as ET_GetFeatureLayers but fewer categories: only
    ''' Modellgrenzen, Strukturlinien, Punkte and Meßlinien can list anything, and any other pTyp
    ''' gives an empty Collection. There is no bVis option, so hidden layers are included, and there
    ''' is no layer-count check before the enumeration. An exception at any step returns Nothing.
    ''' </summary>
    Public Function ET_GetMFeatureLayers(ByVal pTyp As String) As Collection
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer
        Dim pFClass As IFeatureClass
        Dim sShapeName As String
        Dim lShapeIndex As Integer
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef

        'Hole alle Layer mit gesetzem M-Flag
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayer = Nothing
        pGeomDef = Nothing
        pFClass = Nothing
        pFeatureLayers = New Collection
        pFields = Nothing
        pField = Nothing
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                If pFeatureLayer.Valid Then
                    ' The Z and M flags live on the geometry definition of the shape field, not on
                    ' the feature class, so the shape field is found by its name, fetched by index
                    ' and its GeometryDef read; this chain runs for every valid layer before the
                    ' category test, whatever pTyp is.
                    pFClass = pFeatureLayer.FeatureClass
                    sShapeName = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lShapeIndex = pFields.FindField(sShapeName)
                    pField = pFields.Field(lShapeIndex)
                    pGeomDef = pField.GeometryDef

                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Example: a polygon class whose shape field has HasM True and
                                ' HasZ False is listed for Modellgrenzen; HasZ plays no part in
                                ' this function.
                                If pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If

                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Punkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Meßlinien"
                            ' Meßlinien tests HasM first and then excludes only multipoint, with
                            ' no annotation test, so an M-aware point or polygon layer is listed
                            ' as well.
                            If pGeomDef.HasM Then
                                If pFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop

            ' Assigning to the function name sets the return value; the Finally block still runs
            ' before that value reaches the caller.
            ET_GetMFeatureLayers = pFeatureLayers
        Catch ex As Exception
            ET_GetMFeatureLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns the first feature layer in enumeration order, including layers inside group layers,
    ''' whose Name equals etLayName; invalid layers are not excluded. If no layer matches,
    ''' pFeatureReturn is still Nothing and so is the result, and an exception also gives Nothing.
    ''' With duplicate names only the first one is reachable, which matters because the list
    ''' functions here hand out plain names.
    ''' </summary>
    Public Function ET_getLayer(ByRef etLayName As String) As IFeatureLayer
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureReturn As IFeatureLayer = Nothing
        Dim pEnumLayer As IEnumLayer

        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayer = Nothing
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            'only FeatureLayers
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                If pFeatureLayer IsNot Nothing Then
                    If pFeatureLayer.Name = etLayName Then
                        pFeatureReturn = pFeatureLayer
                        ' Exit Function leaves through the Finally block, so the document and map
                        ' are still handed to ET_ReleaseObject on this early return.
                        ET_getLayer = pFeatureReturn
                        Exit Function
                    End If
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ET_getLayer = pFeatureReturn
        Catch ex As Exception
            ET_getLayer = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

    ''' <summary>
    ''' Wraps pFeatureClass in a new FeatureLayer named after the class's alias name, adds it to
    ''' pMap and redraws. Unlike the other methods here it works on the map passed in rather than on
    ''' the focus map, and it neither returns a value nor rethrows: a failure is only written to the
    ''' log through ET_WriteLogEntry, so the caller gets no signal that the layer was not added.
    ''' </summary>
    Public Sub ET_AddLayerToMap(ByVal pFeatureClass As IFeatureClass, ByVal pMap As IMap)
        Try
            ' Map implements IActiveView, so this implicit cast gives the view whose Refresh
            ' redraws the map after the layer has been added.
            Dim pAV As IActiveView = pMap
            'MapLayer
            Dim pFLayer As IFeatureLayer
            pFLayer = New FeatureLayer
            pFLayer.FeatureClass = pFeatureClass
            ' The name is read back through pFLayer.FeatureClass, so FeatureClass must be assigned
            ' first; the alias name becomes the layer name that the name-based lookups in this
            ' module later compare against.
            pFLayer.Name = pFLayer.FeatureClass.AliasName
            pMap.AddLayer(pFLayer)
            pAV.Refresh()
        Catch ex As Exception
            ' Inside a Catch block the VB Err object carries the caught exception, so
            ' Err.Description holds its message; ET_GetVerString is appended before the entry is
            ' logged with bShow False.
            Dim sErr As String = Err.Description & ET_GetVerString()
            Dim sVorgang As String = "Add Layer to Map!" 'Actual process
            Dim bShow As Boolean = False
            ET_WriteLogEntry(sErr, sVorgang, bShow)
        End Try

    End Sub

#Region "Surface"
    ''' <summary>
    ''' Lists valid feature layers of category pTyp whose shape field has Z values, M values or
    ''' both. An empty map returns Nothing; otherwise the shape-field geometry definition is read as
    ''' in ET_GetMFeatureLayers and the category test follows. Only Modellgrenzen, Strukturlinien,
    ''' Punkte and Meßlinien list anything, and any other pTyp yields an empty Collection.
    ''' </summary>
    Public Function ET_GetZMFeatureLayers(ByVal pTyp As String) As Collection
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer
        Dim pFClass As IFeatureClass
        Dim sShapeName As String
        Dim lShapeIndex As Integer
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef

        'Hole alle Layer mit gesetzten Z oder M-Flag
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayers = New Collection
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try

            If pMap.LayerCount = 0 Then
                ET_GetZMFeatureLayers = Nothing
                Exit Function
            End If
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                If pFeatureLayer.Valid Then
                    pFClass = pFeatureLayer.FeatureClass
                    sShapeName = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lShapeIndex = pFields.FindField(sShapeName)
                    pField = pFields.Field(lShapeIndex)
                    pGeomDef = pField.GeometryDef

                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Or here is the Boolean Or, which evaluates both flags; example:
                                ' HasZ True with HasM False is listed, HasZ False with HasM True
                                ' is listed, and both False is left out.
                                If pGeomDef.HasZ Or pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasZ Or pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Punkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasZ Or pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Meßlinien"
                            ' Meßlinien here has no shape or annotation test at all, so a Z- or
                            ' M-aware layer of any shape, multipoint included, is listed.
                            If pGeomDef.HasZ Or pGeomDef.HasM Then
                                pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ET_GetZMFeatureLayers = pFeatureLayers
        Catch ex As Exception
            ET_GetZMFeatureLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function


    ''' <summary>
    ''' Works like ET_GetZMFeatureLayers but requires HasZ on the shape field and ignores M.
    ''' Example: a Z-aware polyline layer is listed for Strukturlinien, while an M-only polyline
    ''' layer is not. Meßlinien takes every Z-aware valid layer regardless of shape or feature type.
    ''' An empty map returns Nothing, an exception also returns Nothing.
    ''' </summary>
    Public Function ET_GetZFeatureLayers(ByVal pTyp As String, Optional ByVal bSilent As Boolean = False) As Collection
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer
        Dim pFClass As IFeatureClass
        Dim sShapeName As String
        Dim lShapeIndex As Integer
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef

        'Hole alle Layer mit gesetztem Z-Flag
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayers = New Collection
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            If pMap.LayerCount = 0 Then
                ET_GetZFeatureLayers = Nothing
                Exit Function
            End If
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                If pFeatureLayer.Valid Then
                    pFClass = pFeatureLayer.FeatureClass
                    sShapeName = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lShapeIndex = pFields.FindField(sShapeName)
                    pField = pFields.Field(lShapeIndex)
                    pGeomDef = pField.GeometryDef

                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasZ Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasZ Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Punkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If pGeomDef.HasZ Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Meßlinien"
                            If pGeomDef.HasZ Then
                                pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ET_GetZFeatureLayers = pFeatureLayers
        Catch ex As Exception
            ET_GetZFeatureLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ' The enumerator is handed to ET_ReleaseObject as well; on the empty-map exit it is
            ' still Nothing at this point, because it was only set to Nothing before the Try.
            ET_ReleaseObject((pEnumLayer))
        End Try
    End Function

    ''' <summary>
    ''' Inverse of ET_GetZMFeatureLayers: lists valid feature layers of category pTyp whose shape
    ''' field has neither Z nor M values. Like ET_GetMFeatureLayers it has no layer-count check and,
    ''' for Meßlinien, drops multipoint layers while accepting every other shape without an
    ''' annotation test.
    ''' </summary>
    Public Function ET_GetNoZMFeatureLayers(ByVal pTyp As String) As Collection
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer
        Dim pFClass As IFeatureClass
        Dim sShapeName As String
        Dim lShapeIndex As Integer
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef

        'Hole alle Layer ohne gesetzten Z & M-Flag
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayer = Nothing
        pGeomDef = Nothing
        pFClass = Nothing
        pFeatureLayers = New Collection
        pFields = Nothing
        pField = Nothing
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                If pFeatureLayer.Valid Then
                    pFClass = pFeatureLayer.FeatureClass
                    sShapeName = pFClass.ShapeFieldName
                    pFields = pFClass.Fields
                    lShapeIndex = pFields.FindField(sShapeName)
                    pField = pFields.Field(lShapeIndex)
                    pGeomDef = pField.GeometryDef

                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                ' Not binds tighter than And, so this reads (Not HasZ) And (Not
                                ' HasM); example: HasZ False with HasM True gives True And False,
                                ' so the layer is left out, and only a layer with both flags False
                                ' is listed.
                                If Not pGeomDef.HasZ And Not pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If Not pGeomDef.HasZ And Not pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Punkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                If Not pGeomDef.HasZ And Not pGeomDef.HasM Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                        Case "Meßlinien"
                            If Not pGeomDef.HasZ And Not pGeomDef.HasM Then
                                If pFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                End If
                            End If
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ET_GetNoZMFeatureLayers = pFeatureLayers
        Catch ex As Exception
            ET_GetNoZMFeatureLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ET_ReleaseObject((pEnumLayer))
        End Try
    End Function
#End Region

#Region "Layertyp"
    ''' <summary>
    ''' Builds the list of surface layer names for the category pTyp in two stages: raster and TIN
    ''' layers from the focus map that pass the visibility, coordinate-system, pixel-type and band
    ''' checks, and then, for BuildVectorfield, Tin and Surface_Tin only, the names from
    ''' ETS_GetETTINLayers. Each name is used as its own Collection key and tested with Contains, so
    ''' a name appears at most once even when several layers share it. lInvalidCount returns how
    ''' many examined layers failed a check; hidden layers skipped under bVis are not counted.
    ''' </summary>
    Public Function ET_GfenlaNiaLayers(ByVal pTyp As String, Optional ByVal bVis As Boolean = False, Optional ByRef lInvalidCount As Integer = 0) As Collection

        Dim pApp As IApplication = MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim pDEMLayers As Collection = New Collection
        Dim pETTins As Collection = New Collection

        Dim pEnumLayer As IEnumLayer
        pEnumLayer = Nothing
        Dim pMapLayer As ILayer
        Dim bValid As Boolean, bPrj As Boolean
        Dim pRasLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pRaster As ESRI.ArcGIS.Geodatabase.IRaster
        Dim sPixelType As String
        Dim pRBColl As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection
        Dim lBand As Short
        Dim lIndex As Integer
        Dim pUID As UID = Nothing
        Try
            ' An empty map, and an enumerator that Map.Layers returns as Nothing, both give
            ' Nothing rather than an empty Collection; lInvalidCount is reset only further down,
            ' so on these exits the caller's value is left as passed.
            If pMap.LayerCount = 0 Then
                'No layers
                ET_GfenlaNiaLayers = Nothing
                Exit Function
            End If
            'only RasterLayers - "valid" 3D SA

            'get list of DEMs
            pUID = New UIDClass
            pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
            If pMap.Layers(pUID, True) Is Nothing Then
                'No valid data
                ET_GfenlaNiaLayers = Nothing
                Exit Function
            End If
            ' Layers is called a second time to obtain the enumerator actually used, after the
            ' Nothing test above.
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pMapLayer = pEnumLayer.Next()
            lInvalidCount = 0
            Do While Not pMapLayer Is Nothing
                ' bPrj here only records whether the layer is examined at all: with bVis False
                ' every layer is, with bVis True only the visible ones, and an unexamined layer
                ' ends with bValid False without touching the count.
                If bVis Then
                    'only visible layers
                    If pMapLayer.Visible Then
                        bPrj = True
                    Else
                        bPrj = False
                    End If
                Else
                    bPrj = True
                End If
                If bPrj Then
                    'only layers in same PCS and other checks
                    If ETG_IsValidRasterCS(pMapLayer) Then

                        If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                            pRasLayer = pMapLayer
                            ' The raster is opened from the layer so its pixel type can be read;
                            ' an UNKNOWN result from ETG_GetPixelType rejects the layer and raises
                            ' the invalid count.
                            pRaster = ETG_OpenRasterFromLayer(pRasLayer)
                            sPixelType = ETG_GetPixelType(pRaster, lBand)
                            Select Case sPixelType
                                Case "UNKNOWN"
                                    lInvalidCount = lInvalidCount + 1
                                    bValid = False
                                Case Else
                                    ' Casting the raster to IRasterBandCollection gives its band
                                    ' count, and only single-band rasters are accepted. Example: a
                                    ' three-band image with a known pixel type raises
                                    ' lInvalidCount by 1 and is not listed.
                                    pRBColl = pRaster
                                    If pRBColl.Count <> 1 Then
                                        lInvalidCount = lInvalidCount + 1
                                        bValid = False
                                    Else
                                        bValid = True
                                    End If
                            End Select
                        Else
                            bValid = True
                        End If
                    Else
                        'no SpatRef or wrong SpatRef
                        lInvalidCount = lInvalidCount + 1
                        bValid = False
                    End If
                Else
                    'invisible layers
                    bValid = False
                End If
                If bValid Then
                    ' Tin and Surface_Tin collect exactly the same layers in this loop;
                    ' Einzelsurface takes only raster layers, while IntegrateSurface and any other
                    ' value take both rasters and TINs.
                    Select Case pTyp
                        Case "Einzelsurface"
                            If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                                'Einzelne Surface
                                If Not pDEMLayers.Contains((pMapLayer.Name.ToString)) Then
                                    pDEMLayers.Add(pMapLayer.Name.ToString, pMapLayer.Name.ToString)
                                End If
                            End If
                        Case "Tin"
                            If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                                'Einzelne Tin
                                If Not pDEMLayers.Contains((pMapLayer.Name.ToString)) Then
                                    pDEMLayers.Add(pMapLayer.Name.ToString, pMapLayer.Name.ToString)
                                End If
                            End If
                        Case "Surface_Tin"
                            If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                                'Einzelne Tin
                                If Not pDEMLayers.Contains((pMapLayer.Name.ToString)) Then
                                    pDEMLayers.Add(pMapLayer.Name.ToString, pMapLayer.Name.ToString)
                                End If
                            End If
                        Case "IntegrateSurface"
                            If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.IRasterLayer Or TypeOf pMapLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                                'Einzelne Tin/Surface
                                If Not pDEMLayers.Contains((pMapLayer.Name.ToString)) Then
                                    pDEMLayers.Add(pMapLayer.Name.ToString, pMapLayer.Name.ToString)
                                End If
                            End If

                        Case Else ' BuildVectorfield and any other type: every surface
                            If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.IRasterLayer Or TypeOf pMapLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                                'Einzelne Tin/Surface
                                If Not pDEMLayers.Contains((pMapLayer.Name.ToString)) Then
                                    pDEMLayers.Add(pMapLayer.Name.ToString, pMapLayer.Name.ToString)
                                End If
                            End If
                    End Select
                End If
                pMapLayer = pEnumLayer.Next()

            Loop
            ' The names from ETS_GetETTINLayers are merged only for these three types. They are
            ' polygon feature layer names, not TIN layers, so entries in the result can be either
            ' kind. Resolve a name with FenlaNiaLayerType before opening it as a TIN.
            If pTyp = "BuildVectorfield" Or pTyp = "Tin" Or pTyp = "Surface_Tin" Then
                'Add tinLayers (same spatref)
                pETTins = ETS_GetETTINLayers(bVis)
                ' Nothing from ETS_GetETTINLayers, for an empty map or an error there, leaves the
                ' raster and TIN list as it is.
                If pETTins Is Nothing Then
                Else
                    If pETTins.Count > 0 Then
                        For lIndex = 1 To pETTins.Count
                            ' Example: if a TIN layer named Gelaende is already listed and
                            ' ETS_GetETTINLayers also returns Gelaende, the key test keeps the
                            ' single existing entry; names not yet present are added with
                            ' themselves as key.
                            If pDEMLayers.Contains(pETTins.Item(lIndex).ToString) Then
                            Else
                                pDEMLayers.Add(pETTins.Item(lIndex).ToString, pETTins.Item(lIndex).ToString)
                            End If
                        Next
                    End If
                End If
            End If

            Return pDEMLayers

        Catch ex As Exception
            ET_GfenlaNiaLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ET_ReleaseObject((pEnumLayer))
        End Try

    End Function

    ''' <summary>
    ''' Resolves a layer name to a category in two passes over the focus map. The first pass looks
    ''' at the layers enumerated for the first UID and answers Einzelsurface for a raster layer or
    ''' Tin for a TIN layer with that name, without checking Valid. Only if neither is found does
    ''' the second pass look for a valid, Z-aware, non-annotation polygon feature layer of that name
    ''' that has COORD_Z plus ORG_ID or SUR_ID. An exception gives Nothing, so callers must handle
    ''' that as well as the four strings.
    ''' </summary>
    Public Function FenlaNiaLayerType(ByVal sName As String) As String
        '"Einzelsurface","Tin","Surface_Feature","NoSurfaceFeature"
        'Can be used to determine, if a Layer is a DEM layer, a TIN or a Featurelayer

        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pEnumLayer As IEnumLayer
        Dim pApLayer As ILayer

        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pApLayer = Nothing
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            pUID = New UIDClass
            pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pApLayer = pEnumLayer.Next
            Do While Not pApLayer Is Nothing
                ' Select Case on the layer name with Case sName is an equality test; a matching
                ' layer that is neither raster nor TIN falls through, and the loop goes on, so a
                ' later raster or TIN of the same name can still match.
                Select Case pApLayer.Name
                    Case sName
                        If TypeOf pApLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                            'Einzelne Surface
                            FenlaNiaLayerType = ("Einzelsurface")
                            Exit Function
                        End If
                        If TypeOf pApLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                            'Einzelne Tin
                            FenlaNiaLayerType = ("Tin")
                            Exit Function
                        End If
                End Select
                pApLayer = pEnumLayer.Next
            Loop

            'Nicht gefunden, dann check, ob SurfaceFeature
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            ' pEnumLayer is replaced by a fresh enumerator for the feature layers, and the second
            ' loop starts from its first layer.
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                'MapLayer is valid
                If pFeatureLayer.Valid Then
                    If pFeatureLayer IsNot Nothing Then
                        Dim pFClass As IFeatureClass
                        pFClass = pFeatureLayer.FeatureClass

                        'Only polygonLayer
                        If pFClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                            ' The name is compared only after the shape and feature-type tests, so
                            ' a non-polygon or annotation layer with the requested name is passed
                            ' over and the search continues.
                            If pFeatureLayer.Name = sName Then
                                Dim sShapeName As String
                                Dim lShapeIndex As Integer
                                Dim pFields As IFields
                                Dim pField As IField
                                Dim pGeomDef As IGeometryDef
                                sShapeName = pFClass.ShapeFieldName
                                pFields = pFClass.Fields
                                lShapeIndex = pFields.FindField(sShapeName)
                                pField = pFields.Field(lShapeIndex)
                                pGeomDef = pField.GeometryDef
                                ' The GoTo jumps to the label just before the next Next call,
                                ' leaving this layer without further checks; a later layer with
                                ' the same name is still examined.
                                If pGeomDef.HasZ Then
                                Else
                                    ' No Z value, hence not valid SurfaceFeature, skip
                                    GoTo next_pFeatureLayer
                                End If
                                Dim lOrg_ID As Integer = pFClass.FindField("ORG_ID") 'Hole ObjID des Originalpolygons, welches verschnitten wurde
                                Dim lObjID As Integer = pFClass.FindField("SUR_ID") 'Hole ObjID,...
                                Dim lIsoValue As Integer = pFClass.FindField("COORD_Z")
                                ' Example: ORG_ID found, SUR_ID missing (-1) and COORD_Z found
                                ' gives Surface_Feature; with COORD_Z missing this layer gives no
                                ' result even when both ID fields exist, and the loop moves on.
                                If lOrg_ID > -1 Or lObjID > -1 Then
                                    If lIsoValue > -1 Then
                                        'Only valid SurfaceFeature if feature class contains org_ID or objID
                                        FenlaNiaLayerType = ("Surface_Feature")
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
next_pFeatureLayer:
                pFeatureLayer = pEnumLayer.Next
            Loop

            ' Reached when no raster, TIN or qualifying polygon layer carries this name, including
            ' when the name does not occur in the map at all.
            FenlaNiaLayerType = "NoSurfaceFeature"

        Catch ex As Exception
            FenlaNiaLayerType = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ET_ReleaseObject((pEnumLayer))
        End Try

    End Function

    ''' <summary>
    ''' Uses the same categories and shape tests as ET_GetFeatureLayers, without the bVis option,
    ''' and adds a data-source test: a layer is listed only if its DataSourceType string equals
    ''' Feature Class exactly. An empty map gives Nothing, no match gives an empty Collection, an
    ''' exception gives Nothing.
    ''' </summary>
    Public Function ET_GetEventLayers(ByVal pTyp As String) As Collection
        '---------------------------------------------------------------------
        ' Descr: Add Names of all valid file-based layers of the given type in current activeview to collection
        'In: activeview
        'Out: collection
        '----------------------------------------------------------------------
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureLayers As Collection
        Dim pEnumLayer As IEnumLayer

        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        pFeatureLayer = Nothing
        pFeatureLayers = New Collection
        pEnumLayer = Nothing
        Dim pUID As UID = Nothing
        Try
            If pMap.LayerCount = 0 Then
                'No valid data
                ET_GetEventLayers = Nothing
                Exit Function
            End If

            'only FeatureLayers
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            Do While Not pFeatureLayer Is Nothing
                'MapLayer is valid
                If pFeatureLayer.Valid Then
                    ' Every Case ends with the same DataSourceType comparison, so changing the
                    ' accepted source means editing each Case; Meßlinien and Tin again skip the
                    ' annotation test, and Tin skips the geometry test as well.
                    Select Case pTyp
                        Case "Modellgrenzen"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Strukturlinien"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Break-/Modell-/Kontrolllinien"
                            If (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon) And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Linien_Strukturpunkte"
                            If (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint) And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Punkte"
                            If (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint) And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Strukturpunkte"
                            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Meßlinien"
                            If pFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryMultipoint Then
                                'file based
                                If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                            End If
                        Case "Tin"
                            'file based
                            If pFeatureLayer.DataSourceType = "Feature Class" Then pFeatureLayers.Add(pFeatureLayer.Name)
                    End Select
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            Return pFeatureLayers
        Catch ex As Exception
            Return Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

    ''' <summary>
    ''' Returns the first TIN layer, in enumeration order and including group members, whose Name
    ''' equals sTLName, or Nothing when none matches or an exception occurs. The Valid flag is not
    ''' checked, so a TIN layer whose data source is broken can still be returned.
    ''' </summary>
    Public Function ET_GetTinLayer(ByVal sTLName As String) As ITinLayer
        Dim pTinLayer As ITinLayer = Nothing
        Dim pEnumLayer As IEnumLayer
        Dim pMapLayer As ILayer
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pApp As IApplication
        Dim pUID As UID = Nothing
        Try
            'get List of TINs
            pApp = MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap

            pUID = New UIDClass
            pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pMapLayer = pEnumLayer.Next()
            Do While Not pMapLayer Is Nothing
                ' TryCast gives Nothing for a layer that is not a TIN, so a raster layer with the
                ' same name is skipped instead of failing the cast at the assignment below.
                Dim pTestLayer As ITinLayer = TryCast(pMapLayer, ITinLayer)
                If pTestLayer IsNot Nothing Then
                    If pMapLayer.Name = sTLName Then
                        pTinLayer = pMapLayer
                        ET_GetTinLayer = pTinLayer
                        Exit Function
                    End If
                End If
                pMapLayer = pEnumLayer.Next()
            Loop
            'not found
            ET_GetTinLayer = Nothing
        Catch ex As Exception
            ET_GetTinLayer = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))

        End Try
    End Function

    ''' <summary>
    ''' Lists valid feature layers of category pTyp that pass ETG_IsValidRasterCS, and sets bInvalid
    ''' when at least one layer passed the category's geometry test but failed the coordinate-system
    ''' test; layers outside the category never affect bInvalid. The empty-map and no-enumerator
    ''' exits return Nothing before bInvalid is set to False, so on those paths the caller's
    ''' variable keeps its earlier value.
    ''' </summary>
    Public Function ET_GetProjectedFL(ByVal pTyp As String, ByRef bInvalid As Boolean) As Collection
        'Returns the names of the feature layers of the given type with a valid coordinate system
        'bInvalid - true, if at least one layer of the type has no valid coordinate system
        Dim pFeatureLayers As Collection = New Collection
        Dim pApp As IApplication
        Dim pEnumLayer As IEnumLayer = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument
        Dim pUID As UID = Nothing
        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        Try
            If pMap.LayerCount = 0 Then
                'No layers
                ET_GetProjectedFL = Nothing
                Exit Function
            End If

            'only FeatureLayers
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            If pMap.Layers(pUID, True) Is Nothing Then
                'No valid data
                ET_GetProjectedFL = Nothing
                Exit Function
            End If
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pFeatureLayer = pEnumLayer.Next
            bInvalid = False
            Do While Not pFeatureLayer Is Nothing
                'MapLayer is valid
                If pFeatureLayer.Valid Then
                    If TypeOf pFeatureLayer Is IFeatureLayer Then
                        Select Case pTyp
                            Case "Modellgrenzen"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "Strukturlinien"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "Punkte"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "Punkte_Linien"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "Strukturpunkte"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            ' Multipatch is a category that none of the other list functions in
                            ' this module handle; here it requires a multipatch, non-annotation
                            ' feature class.
                            Case "Multipatch"
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultiPatch And pFeatureLayer.FeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            Case "Meßlinien"
                                ' The empty Then branch drops multipoint and multipatch layers;
                                ' every other shape, annotation included, goes on to the
                                ' coordinate-system check. Example: a polyline layer with a
                                ' failing coordinate system sets bInvalid, while a multipoint
                                ' layer with one does not.
                                If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint Or pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryMultiPatch Then
                                Else
                                    If ETG_IsValidRasterCS(pFeatureLayer) Then
                                        pFeatureLayers.Add(pFeatureLayer.Name)
                                    Else
                                        bInvalid = True
                                    End If
                                End If
                            ' Tin, like any other type, applies only the coordinate system test,
                            ' with no geometry filter.
                            Case Else
                                If ETG_IsValidRasterCS(pFeatureLayer) Then
                                    pFeatureLayers.Add(pFeatureLayer.Name)
                                Else
                                    bInvalid = True
                                End If
                        End Select
                    End If
                End If
                pFeatureLayer = pEnumLayer.Next
            Loop
            ET_GetProjectedFL = pFeatureLayers
        Catch ex As Exception
            ET_GetProjectedFL = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

    ''' <summary>
    ''' Lists polygon, non-annotation feature layers that have Z values, a COORD_Z field, and an
    ''' ORG_ID or SUR_ID field, in a valid coordinate system. ET_GfenlaNiaLayers merges these names
    ''' into its TIN lists. The collection has no keys, so a repeated layer name appears twice.
    ''' Returns Nothing for an empty map or on an exception.
    ''' </summary>
    Public Function ETS_GetETTINLayers(Optional ByVal bVis As Boolean = False, Optional ByRef lInvalidCount As Integer = 0) As Collection
        ' Starts from the running application's focus map, the same map the other functions here
        ' query, so its names can be merged with theirs.
        Dim pApp As IApplication = MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim pOutCollection As Collection = New Collection
        Dim pUnionLayers As Collection = New Collection
        Dim pEnumLayer As IEnumLayer
        pEnumLayer = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim bValid As Boolean, bPrj As Boolean
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pUID As UID = Nothing
        Try
            ' An empty map, and a Nothing enumerator below, return Nothing rather than an empty
            ' Collection; ET_GfenlaNiaLayers tests for that before merging.
            If pMap.LayerCount = 0 Then
                'No layers
                ETS_GetETTINLayers = Nothing
                Exit Function
            End If

            'get list of feature layers
            pUID = New UIDClass
            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            If pMap.Layers(pUID, True) Is Nothing Then
                'No valid data
                ETS_GetETTINLayers = Nothing
                Exit Function
            End If
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pFeatureLayer = pEnumLayer.Next()
            ' The counter is reset only after the two early exits, so on those exits the caller's
            ' value is left untouched.
            lInvalidCount = 0
            Do While Not pFeatureLayer Is Nothing
                'MapLayer is valid
                If pFeatureLayer.Valid Then
                    If pFeatureLayer IsNot Nothing Then
                        ' Visibility is tested before the coordinate system, so with bVis True a
                        ' hidden layer is neither counted invalid nor listed; every examined layer
                        ' that fails ETG_IsValidRasterCS is counted, whatever its geometry.
                        ' Example: a visible point layer with a failing coordinate system adds 1
                        ' to lInvalidCount even though a point layer could never qualify.
                        If bVis Then
                            If pFeatureLayer.Visible Then
                                'only layers in same PCS or unknown and other checks
                                bPrj = ETG_IsValidRasterCS(pFeatureLayer)
                                If bPrj Then
                                    bValid = True
                                Else
                                    'no SpatRef
                                    lInvalidCount = lInvalidCount + 1
                                    bValid = False
                                End If
                            Else
                                'invisible layers
                                bValid = False
                            End If
                        Else
                            'all layers
                            bPrj = ETG_IsValidRasterCS(pFeatureLayer)
                            If bPrj Then
                                bValid = True
                            Else
                                'no SpatRef
                                lInvalidCount = lInvalidCount + 1
                                bValid = False
                            End If
                        End If
                        If bValid Then
                            ' Geometry and field tests run only for layers that passed the
                            ' visibility and coordinate-system stage; a failure here does not
                            ' change lInvalidCount.
                            pFeatureClass = pFeatureLayer.FeatureClass
                            If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon And pFeatureClass.FeatureType <> esriFeatureType.esriFTAnnotation Then
                                Dim sShapeName As String
                                Dim lShapeIndex As Integer
                                Dim pFields As IFields
                                Dim pField As IField
                                Dim pGeomDef As IGeometryDef
                                ' As elsewhere in this module, Z-awareness is read from the
                                ' GeometryDef of the shape field, found by name and then fetched
                                ' by index.
                                sShapeName = pFeatureClass.ShapeFieldName
                                pFields = pFeatureClass.Fields
                                lShapeIndex = pFields.FindField(sShapeName)
                                pField = pFields.Field(lShapeIndex)
                                pGeomDef = pField.GeometryDef
                                If pGeomDef.HasZ Then
                                Else
                                    ' No Z value, hence not valid FeatureClass, skip
                                    GoTo next_pFeatureLayer
                                End If
                                Dim lOrgID As Integer = pFeatureClass.FindField("ORG_ID")
                                Dim lObjID As Integer = pFeatureClass.FindField("SUR_ID")
                                Dim lZValue As Integer = pFeatureClass.FindField("COORD_Z")
                                ' Worked case: a class with SUR_ID and COORD_Z but no ORG_ID
                                ' qualifies, while one with ORG_ID and SUR_ID but no COORD_Z does
                                ' not. FindField returns -1 for a missing field.
                                ' FenlaNiaLayerType applies the same rule, so change both
                                ' together.
                                If (lOrgID > -1 Or lObjID > -1) And lZValue > -1 Then
                                    'Only valid FeatureClass if feature class contains org_ID or objID
                                    pOutCollection.Add(pFeatureLayer.Name)
                                End If
                            End If
                        End If
                    End If
                End If
next_pFeatureLayer:
                pFeatureLayer = pEnumLayer.Next()

            Loop

            ETS_GetETTINLayers = pOutCollection

        Catch ex As Exception
            ETS_GetETTINLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ET_ReleaseObject((pEnumLayer))
        End Try

    End Function

#Region "Raster"
    ''' <summary>
    ''' Lists raster layers of the focus map that are valid, pass ETG_IsValidRasterCS, have a pixel
    ''' type other than UNKNOWN and a bit value of at least 4 from ETG_GetPixelType; bSingle adds a
    ''' one-band requirement and sType narrows the accepted bit range. lInvalidCount counts only
    ''' coordinate-system failures and UNKNOWN pixel types, not layers dropped by the bit, band or
    ''' sType tests. Names are added without keys, so duplicate names remain.
    ''' </summary>
    Public Function ETG_GetRasterLayers(Optional ByVal bSingle As Boolean = False, Optional ByRef lInvalidCount As Integer = 0, Optional ByVal sType As String = "All") As Collection
        Dim pApp As IApplication = MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim pRasterLayers As Collection = New Collection
        Dim pDEMLayers As Collection = New Collection

        Dim pEnumLayer As IEnumLayer
        pEnumLayer = Nothing
        Dim pMapLayer As ILayer
        Dim pRasLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pRaster As ESRI.ArcGIS.Geodatabase.IRaster
        Dim sPixelType As String
        Dim bit As Short
        Dim lCount As Long
        Dim pRBColl As ESRI.ArcGIS.DataSourcesRaster.IRasterBandCollection
        Dim pUID As UID = Nothing
        Try
            If pMap.LayerCount = 0 Then
                'No layers
                ETG_GetRasterLayers = Nothing
                Exit Function
            End If
            'only RasterLayers - "valid"

            'get list of DEMs
            pUID = New UIDClass
            pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
            If pMap.Layers(pUID, True) Is Nothing Then
                'No valid data
                ETG_GetRasterLayers = Nothing
                Exit Function
            End If
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pMapLayer = pEnumLayer.Next()
            lInvalidCount = 0
            Do While Not pMapLayer Is Nothing

                'MapLayer is valid
                If pMapLayer.Valid Then

                    ' Only raster layers are examined; TIN and other layers from this enumeration
                    ' are passed over without affecting lInvalidCount.
                    If TypeOf pMapLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                        If ETG_IsValidRasterCS(pMapLayer) Then
                            pRasLayer = pMapLayer
                            pRaster = ETG_OpenRasterFromLayer(pRasLayer)
                            sPixelType = ETG_GetPixelType(pRaster, bit)
                            Select Case sPixelType
                                Case "UNKNOWN"   ' Maybe multiple bands of unknown file format
                                    lInvalidCount = lInvalidCount + 1
                                Case Else
                                    ' A bit value below 4 drops the layer silently, before the
                                    ' band and sType tests are reached.
                                    If bit >= 4 Then
                                        If bSingle Then
                                            pRBColl = pRaster
                                            ' With bSingle, a multi-band raster is dropped here
                                            ' without being counted as invalid.
                                            If pRBColl.Count = 1 Then
                                                ' Raster and EnhancedSingleBand filter by pixel type;
                                                ' any other value adds every layer.
                                                Select Case sType
                                                    Case "Meßlinien"
                                                        pRasterLayers.Add(pMapLayer.Name)
                                                    Case "Raster"
                                                        ' Example with bSingle True: bit 9 is listed for
                                                        ' Raster, bit 10 or 11 for EnhancedSingleBand, bit
                                                        ' 12 for neither, and Meßlinien or any other sType
                                                        ' lists all three.
                                                        If bit <= 9 Then
                                                            pRasterLayers.Add(pMapLayer.Name)
                                                        End If
                                                    Case "EnhancedSingleBand"
                                                        If bit > 9 And bit <= 11 Then
                                                            pRasterLayers.Add(pMapLayer.Name)
                                                        End If
                                                    Case Else
                                                        pRasterLayers.Add(pMapLayer.Name)
                                                End Select
                                            End If
                                        Else
                                            Select Case sType
                                                Case "Meßlinien"
                                                    pRasterLayers.Add(pMapLayer.Name)
                                                Case "Raster"
                                                    ' Without bSingle the boundary differs: bit 9 is
                                                    ' listed for EnhancedSingleBand rather than Raster.
                                                    ' Example: bit 8 is listed for Raster, bits 9 to 11
                                                    ' for EnhancedSingleBand, bit 12 only for Meßlinien
                                                    ' or another sType.
                                                    If bit < 9 Then
                                                        pRasterLayers.Add(pMapLayer.Name)
                                                    End If
                                                Case "EnhancedSingleBand"
                                                    If bit >= 9 And bit <= 11 Then
                                                        pRasterLayers.Add(pMapLayer.Name)
                                                    End If
                                                Case Else
                                                    pRasterLayers.Add(pMapLayer.Name)
                                            End Select

                                        End If
                                    End If
                            End Select
                        Else
                            'no SpatRef or wrong SpatRef
                            lInvalidCount = lInvalidCount + 1
                        End If
                    End If
                End If
                pMapLayer = pEnumLayer.Next()

            Loop

            ' lCount is appended to the log text in the Catch below; it becomes 5 only after the
            ' loop has finished, so an error raised while reading the layers logs 0.
            lCount = 5

            Return pRasterLayers

        Catch
            Dim sErr As String = Err.Description & ET_GetVerString()
            Dim sVorgang As String = "Get valid RasterLayers: " & CStr(lCount) 'Actual process
            Dim bShow As Boolean = False
            ' bShow False writes the log entry without showing it; the caller only sees Nothing.
            ET_WriteLogEntry(sErr, sVorgang, bShow)

            ETG_GetRasterLayers = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
            ET_ReleaseObject((pEnumLayer))

        End Try


    End Function
    ''' <summary>
    ''' Returns the first raster layer, in enumeration order and including group members, whose Name
    ''' equals sRLName, or Nothing when none matches; Valid is not checked. Errors are logged
    ''' through ET_WriteLogEntry without being shown, and Nothing is then returned.
    ''' </summary>
    Public Function ET_GetRasterLayer(ByVal sRLName As String) As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pApp As IApplication = MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim pEnumLayer As IEnumLayer
        Dim pMapLayer As ILayer
        Dim pRasLayer As ESRI.ArcGIS.Carto.IRasterLayer = Nothing
        Try
            Dim pUID As UID = New UIDClass
            pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pMapLayer = pEnumLayer.Next()
            Do While Not pMapLayer Is Nothing
                ' TryCast gives Nothing for non-raster layers, so a TIN with the same name is
                ' skipped rather than breaking the assignment below.
                Dim pTestLayer As ESRI.ArcGIS.Carto.IRasterLayer = TryCast(pMapLayer, ESRI.ArcGIS.Carto.IRasterLayer)
                If pTestLayer IsNot Nothing Then
                    If pMapLayer.Name = sRLName Then
                        pRasLayer = pMapLayer
                        ET_GetRasterLayer = pRasLayer
                        Exit Function
                    End If
                End If
                pMapLayer = pEnumLayer.Next()
            Loop
            ET_GetRasterLayer = pRasLayer
        Catch
            Dim sErr As String = Err.Description & ET_GetVerString()
            Dim sVorgang As String = "Get RasterLayer" 'Actual process
            Dim bShow As Boolean = False
            Dim bProtocoll As Boolean = ET_WriteLogEntry(sErr, sVorgang, bShow)
            ET_GetRasterLayer = Nothing
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

#End Region 'Raster

    ''' <summary>
    ''' Returns "Einzelsurface" or "Tin" for a valid raster or TIN layer named sName. Otherwise the
    ''' second pass returns "EventInput" on the first valid feature layer it meets, and returns
    ''' "NoSurfaceFeature" only when there is none. Errors also give "NoSurfaceFeature" and never
    ''' Nothing, unlike FenlaNiaLayerType.
    ''' </summary>
    Public Function ET_GetLayerType(ByVal sName As String) As String
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatureLayer As IFeatureLayer
        Dim pEnumLayer As IEnumLayer
        Dim pApLayer As ILayer

        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        ' The outer Try has no Catch: it only guarantees that its Finally hands the document and
        ' map to ET_ReleaseObject on every path, while the inner Try turns errors into a result.
        Try
            Dim pUID As UID
            Try
                pUID = New UIDClass
                pUID.Value = "{40A9E886-5533-11d0-98BE-00805F7CED21}"
                pEnumLayer = pMap.Layers(pUID, True)
                pEnumLayer.Reset()
                pApLayer = pEnumLayer.Next
                Do While Not pApLayer Is Nothing
                    ' Unlike FenlaNiaLayerType, this pass tests Valid before comparing names, so
                    ' an invalid raster or TIN with the right name is skipped and the search falls
                    ' through to the feature-layer pass.
                    If pApLayer.Valid Then       'MapLayer is valid
                        If pApLayer.Name = sName Then
                            If TypeOf pApLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                                'Einzelne Surface
                                ET_GetLayerType = ("Einzelsurface")
                                Exit Function
                            End If
                            If TypeOf pApLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
                                'Einzelne Tin
                                ET_GetLayerType = ("Tin")
                                Exit Function
                            End If
                        End If
                    End If
                    pApLayer = pEnumLayer.Next
                Loop
                pUID = New UIDClass
                pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
                pEnumLayer = pMap.Layers(pUID, True)
                pEnumLayer.Reset()

                pFeatureLayer = pEnumLayer.Next
                Do While Not pFeatureLayer Is Nothing
                    If pFeatureLayer.Valid Then
                        If TypeOf pFeatureLayer Is IFeatureLayer Then
                            'FeatureLayer type string
                            ET_GetLayerType = ("EventInput")
                            Exit Function
                        End If
                    End If
                    pFeatureLayer = pEnumLayer.Next
                Loop

                ' Reached only when the map has no valid raster or TIN of this name and no valid
                ' feature layer at all.
                ET_GetLayerType = ("NoSurfaceFeature")
                Exit Function
            Catch
                'No valid data
                pMap = Nothing
                pApLayer = Nothing
                pEnumLayer = Nothing
                pUID = Nothing
                ET_GetLayerType = ("NoSurfaceFeature")
            End Try
        Finally
            ET_ReleaseObject((pMxDoc))
            ET_ReleaseObject((pMap))
        End Try
    End Function

#End Region

End Module
End Namespace
