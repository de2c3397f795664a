' Turns surface geometry into new feature classes: it splits multipatch features into one polygon
' per triangle with slope, axis and area values, writes the distinct sides of three-sided polygons
' inside a selection geometry as separate polylines, and intersects an edge class with another
' feature class. ETS_MultipatchToPolygons picks ET_CopyFieldValues or ET_CopyFieldValuesPGDB by
' output type to carry each source row's attributes into one reused insert buffer before every
' triangle is inserted. The field-name dictionary passed to the output-creation routine is the
' same one those copy routines use to turn input column names into output column names. The
' functions share one pattern: optional progress dialog and cancel tracker, cursors released in
' Finally, and failures logged and returned as Nothing.
Imports System.Math
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display

Namespace RasterTools
Partial Module TinConverter

#Region "Types"
    ''' <summary>
    ''' Vertex record with coordinates, a position value, an integer type code and a text
    ''' identifier.
    ''' </summary>
    Public Structure etVertex
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Pos As Double
        Public Typ As Integer
        Public XY As String        ' Name or ID of Point
    End Structure

    ''' <summary>
    ''' A triangle holds no coordinates of its own, only three integer indices into a separate
    ''' vertex list.
    ''' </summary>
    Public Structure dTriangle
        '-Structure uses for triangle
        Public VertexA As Integer 'Index of vertex v0;
        Public VertexB As Integer 'Index of vertex v1;
        Public VertexC As Integer 'Index of vertex v2;
    End Structure

#End Region

#Region "Triangle Structure Utilities"

    ''' <summary>
    ''' Module-level array, so it is shared by every caller of the module and keeps its contents
    ''' between calls.
    ''' </summary>
    Public Triangles() As dTriangle

    ''' <summary>
    ''' Returns the new polygon class, or Nothing when the input has no features, the output cannot
    ''' be created, the operator cancels, or an exception occurs. Input features with no shape or an
    ''' empty multipatch add no rows.
    ''' </summary>
    Public Function ETS_MultipatchToPolygons(ByRef pInFeatureClass As IFeatureClass, ByVal sOutFName As String, _
                              ByVal sMessage As String) As IFeatureClass
        'input variables: 
        '   pInFeaturecClass: multipatch-featureclass
        '   sOutFName: output-filename, dbasename and path to new featureclass path
        'return: returns polygon featureclass
        '
        'Function reads all triangles and writes it into a new shapefile.
        'The output file includes the triangle characteristics and
        'the original user table with its values
        '
        'pseudo coding:
        'create output file with fields user fileds (n) + triangle characteristics +
        'check for non-patched shapes and produce a warning
        'foreach feature in fc
        '   get multipatch shape from feature
        '   get patch count
        '   foreach patch with n-geometryCollection in multipatch
        '       read triangles, get area, orientation-angle aspect and slope-angle
        '       copy all user fields from attribute-table of original fc
        '       save orientation angle / slope angle
        '   next patch
        'end foreach feature in fc
        'return outputfile

        Dim pInFCursor As IFeatureCursor = Nothing
        ' Declared outside the Try so that Finally can release the cursors and buffer and close
        ' the dialog on every exit path.
        Dim pInsertFeatureBuffer As IFeatureBuffer = Nothing
        Dim pOutFCursor As IFeatureCursor = Nothing
        Dim pd As IProgressDialog2 = Nothing
        Dim stepprog As IStepProgressor = Nothing
        Dim tc As ITrackCancel = Nothing
        Dim bResultsOK As Boolean

        Try

            ' Stays True in this routine; the row limit at the inner loop only applies when it is
            ' False.
            Dim bQuery As Boolean = True
            ' Declared once outside the loops and reused for every triangle written below.
            Dim dSlope As Double
            Dim dSlopeProz As Double
            Dim dSlopeA_X As Double
            Dim dSlopeA_Y As Double
            Dim dSlopeA_Z As Double
            Dim dArea As Double
            Dim dAspect As Double

            'create output file
            Dim sOutPutType As String = WorkspaceTypeResolver.GetOutputType(sOutFName)
            ' The input's spatial reference is handed to the output class, so triangles keep the
            ' input's coordinate system.
            Dim pInGeoDS As IGeoDataset = pInFeatureClass
            Dim pInptSpatRef As ISpatialReference = pInGeoDS.SpatialReference

            ' A Nothing filter counts every feature; with zero features the routine stops before
            ' any output class is created.
            Dim lIN_FC_Cnt As Integer = pInFeatureClass.FeatureCount(Nothing)
            If lIN_FC_Cnt = 0 Then
                ET_WriteLogEntry("Input Surface does not contain any areas - no triangles were generated at all." & vbCrLf & _
                                  "Please run the MultiPatch to Surface Tool", "MultiPatch to Surface - Polygon", False)
                Return Nothing
            End If

            ' The progressor range is the input feature count; its position is advanced once per
            ' input feature, not once per triangle.
            bResultsOK = ET_SetProgressorLabelPos(pd, stepprog, tc, lIN_FC_Cnt, 1, _
                                                  modETConstants.PROGDIAL_GENERAL_LABEL01, "Processing triangles", True)

            Dim myFldMap As New Dictionary(Of String, String)
            ' myFldMap goes in empty here and is then passed to both copy routines as the name map
            ' from input to output columns.
            Dim pOutFeatureClass As IFeatureClass = FieldConverter.CreateTempPolygonFeatureClass(pInFeatureClass, _
                   sOutFName, "Polygon", "TINSurface_mp", myFldMap, pInptSpatRef, True, False)

            ' Return inside Try still runs Finally, so the progress dialog is closed on this path
            ' too.
            If pOutFeatureClass Is Nothing Then
                Return Nothing
            End If

            ' All seven fields are Double, 16 wide with 5 decimals, including Slope_String; they
            ' are added after creation, so their positions are looked up by name afterwards.
            ET_AddFieldToFC(pOutFeatureClass, "SlopeProz", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "SlopeA_X", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "Slope", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "Slope_String", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "Area", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "SlopeA_Y", ETC_MultiPatchTriangle, 16, 5, "Double", 0)
            ET_AddFieldToFC(pOutFeatureClass, "SlopeA_Z", ETC_MultiPatchTriangle, 16, 5, "Double", 0)

            'get field index of triangle characteristics
            Dim intSlopeProz As Integer = pOutFeatureClass.FindField("SlopeProz")
            Dim intSlopeA_X As Integer = pOutFeatureClass.FindField("SlopeA_X")
            Dim intSlope As Integer = pOutFeatureClass.FindField("Slope")
            Dim intSlopeString As Integer = pOutFeatureClass.FindField("Slope_String")
            Dim intArea As Integer = pOutFeatureClass.FindField("Area")
            Dim intSlopeA_Z As Integer = pOutFeatureClass.FindField("SlopeA_Z")
            Dim intSlopeA_Y As Integer = pOutFeatureClass.FindField("SlopeA_Y")

            'original input feature and output feature
            Dim pInFields As IFields = pInFeatureClass.Fields
            Dim pOutFields As IFields = pOutFeatureClass.Fields

            ' With recycling False each NextFeature returns a separate object, so pInFeature stays
            ' valid while the insert cursor writes rows.
            pInFCursor = pInFeatureClass.Search(Nothing, False)
            Dim pInFeature As IFeature = pInFCursor.NextFeature

            ' A buffered insert cursor and a single feature buffer reused for every triangle; any
            ' field not set again for a triangle keeps the previous triangle's value.
            pOutFCursor = pOutFeatureClass.Insert(True)
            pInsertFeatureBuffer = pOutFeatureClass.CreateFeatureBuffer
            Dim intIDCnt As Integer = 0
            Dim intCnt As Integer = 0
            ' Always False here, so both copy routines take their non-temporary branch: the source
            ' OID goes to the ObjectID and OrigFIDSurface fields, other columns go through the
            ' name map.
            Dim bTempFclass As Boolean = False

            'if temp featureclass the pdb does not accept
            Dim intFieldNoMP As Integer = pOutFeatureClass.FindField(ETC_OrigFIDSurface)
            Dim pPolygon As IPolygon
            Do While Not pInFeature Is Nothing
                'we only want output and original feature background features
                Dim pMP As IMultiPatch2
                ' Features without a shape are skipped, but intCnt and the position counter below
                ' still advance past them, so the progress matches the input count.
                If Not pInFeature.Shape Is Nothing Then
                    pMP = pInFeature.Shape

                    'set progressor step value and create it
                    With stepprog
                        .Message = intIDCnt & " of " & lIN_FC_Cnt & " features"
                        .Position = intIDCnt
                    End With
                    ' Cancelling leaves the loop; the partly filled output is then not returned,
                    ' because the cancel check after the loop returns Nothing.
                    bResultsOK = tc.Continue()
                    If Not bResultsOK Then Exit Do

                    If pMP.IsEmpty = False Then

                        'get triangle part of multipatch (only inner and outerring)
                        Dim pGeometryMP As IGeometryCollection = ETS_Mp2Pg(pMP)
                        'call function to get triangles and orientation angle
                        For i As Integer = 0 To pGeometryMP.GeometryCount - 1
                            ' When bQuery is False, intCnt counts triangles over all features;
                            ' inserts stop once it passes 101, so at most 102 triangles are
                            ' written, and the class is returned without the cancel check.
                            If bQuery = False Then
                                If intCnt > 101 Then
                                    'If errormessagebox is deactivated, just write log entry once
                                    ET_WriteLogEntry("MultiPatch to Surface", "", False)
                                    Return pOutFeatureClass
                                End If
                            End If

                            ' Each geometry of the collection from ETS_Mp2Pg is taken as one
                            ' polygon and becomes one output row.
                            pPolygon = pGeometryMP.Geometry(i)
                            'get triangle surface characteristics
                            Dim bGeomChkOK1 As Boolean = ET_GetTriangleChars(pPolygon, _
                                                                                dSlope, _
                                                                                dSlopeProz, _
                                                                                dSlopeA_X, _
                                                                                dSlopeA_Y, _
                                                                                dSlopeA_Z, _
                                                                                dArea, _
                                                                                dAspect, _
                                                                                45, _
                                                                                315)
                            'write values
                            'copy all attribute values out of original table
                            pInsertFeatureBuffer.Shape = pPolygon
                            ' Shapefile output uses ET_CopyFieldValues, which replaces nulls
                            ' through ET_FixNullValues; any other output type uses the PGDB
                            ' variant, which writes only editable fields and copies values as they
                            ' are.
                            Select Case sOutPutType
                                Case ETC_ShapeFileExtension
                                    ET_CopyFieldValues(pInFields, pOutFields, _
                                                            pInsertFeatureBuffer, pInFeature, bTempFclass, _
                                                            myFldMap)
                                Case Else
                                    'input file type is pgdb
                                    'use incoming pol-fc which is assumed to be not a temporary fc
                                    ET_CopyFieldValuesPGDB(pInFields, pOutFields, _
                                                            pInsertFeatureBuffer, pInFeature, bTempFclass, _
                                                            myFldMap)
                            End Select


                            ' Written after the attribute copy, so if the name map sent an input
                            ' column to one of these fields, the triangle value replaces it.
                            pInsertFeatureBuffer.Value(intSlopeProz) = dSlopeProz
                            pInsertFeatureBuffer.Value(intSlopeA_X) = dSlopeA_X
                            pInsertFeatureBuffer.Value(intSlope) = dSlope
                            ' Percent grade from the slope angle in degrees: tan(dSlope·π/180)·100
                            ' rounded to two places; 45° gives 100, 30° gives 57.74.
                            pInsertFeatureBuffer.Value(intSlopeString) = Round(Tan(dSlope * PI / 180) * 100, 2)
                            pInsertFeatureBuffer.Value(intArea) = dArea
                            pInsertFeatureBuffer.Value(intSlopeA_Z) = dSlopeA_Z
                            pInsertFeatureBuffer.Value(intSlopeA_Y) = dSlopeA_Y
                            ' The buffer's current contents become a new row; the same buffer is
                            ' then refilled for the next triangle.
                            pOutFCursor.InsertFeature(pInsertFeatureBuffer)
                            intCnt = intCnt + 1
                        Next i
                    End If
                End If
                intIDCnt = intIDCnt + 1
                pInFeature = pInFCursor.NextFeature
            Loop
            ' Released here and set to Nothing so that the release in Finally does not act on the
            ' same cursor a second time.
            ET_ReleaseObject(pInFCursor)
            pInFCursor = Nothing


            ' Holds the last tc.Continue result, or the value from ET_SetProgressorLabelPos if no
            ' feature with a shape was reached, so a False from that call also returns Nothing.
            If bResultsOK = False Then
                ET_WriteLogEntry("Canceled by operator", "MultiPatch to Surface - Polygon", False)
                Return Nothing
            End If

            'close progressbar
            bResultsOK = ET_EndProgressDialog(pd, stepprog, tc)
            Return pOutFeatureClass

        Catch ex As Exception
            ' Err.Description carries the message of the exception just caught; the caller only
            ' receives Nothing.
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "MultiPatch to Surface - Polygon", False)
            Return Nothing
        Finally
            ET_ReleaseObject(pInFCursor)
            ET_ReleaseObject(pInsertFeatureBuffer)
            ET_ReleaseObject(pOutFCursor)
            bResultsOK = ET_EndProgressDialog(pd, stepprog, tc)
        End Try
    End Function

    ''' <summary>
    ''' Copies one source row's attributes into the insert buffer. fieldDic is late-bound and
    ''' indexed by input column name to get the output name; with the Dictionary(Of String, String)
    ''' passed by the caller, a missing key throws, the Catch logs it, and the remaining columns of
    ''' that row are skipped.
    ''' </summary>
    Public Sub ET_CopyFieldValues(ByVal pFields As IFields, ByVal pOutFields As IFields, _
                            ByVal pInsertFeatureBuffer As IFeatureBuffer, _
                            ByVal pFeature As IFeature, ByVal bTempFclass As Boolean, fieldDic As Object)

        Dim lFieldPos As Long
        Dim lOutFieldPos As Long
        Dim lOutFieldMPPos As Long
        Dim pInField As IField

        Try
            For lFieldPos = 0 To pFields.FieldCount - 1
                pInField = pFields.Field(lFieldPos)
                'test if buffer has fields to write, too
                If bTempFclass = True Then
                    'except for shape fields and object ids
                    If pInField.Type <> esriFieldType.esriFieldTypeGeometry And pInField.Type <> esriFieldType.esriFieldTypeOID Then
                        lOutFieldPos = pOutFields.FindField(fieldDic(pInField.Name))
                        If lOutFieldPos <> -1 Then
                            ' Nulls are not written as DBNull; ET_FixNullValues supplies the value
                            ' for the output field instead.
                            If IsDBNull(pFeature.Value(lFieldPos)) = False Then
                                pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.Value(lFieldPos)
                            Else
                                pInsertFeatureBuffer.Value(lOutFieldPos) = ET_FixNullValues(pFeature, lFieldPos)
                            End If
                            'orig fid is different meaning!
                            If pInField.Name = ETC_OBJECTID Then
                                lOutFieldMPPos = pOutFields.FindField(ETC_OrigFIDSurface)
                                If lOutFieldMPPos <> -1 Then
                                    If IsDBNull(pFeature.Value(lFieldPos)) = False Then
                                        pInsertFeatureBuffer.Value(lOutFieldMPPos) = pFeature.Value(lFieldPos)
                                    Else
                                        pInsertFeatureBuffer.Value(lOutFieldMPPos) = ET_FixNullValues(pFeature, lFieldPos)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Non-temporary branch: the geometry column is left alone because the caller
                    ' sets the shape itself.
                    Select Case pInField.Type
                        Case esriFieldType.esriFieldTypeGeometry
                            'nothing
                        Case esriFieldType.esriFieldTypeOID
                            ' The source OID goes to the output ObjectID column and to
                            ' OrigFIDSurface; with source OID 17, every triangle cut from that
                            ' feature carries 17, linking it back to its source.
                            lOutFieldPos = pOutFields.FindField(ETC_OBJECTID)
                            pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.OID
                            lOutFieldMPPos = pOutFields.FindField(ETC_OrigFIDSurface)
                            If lOutFieldMPPos <> -1 Then
                                If IsDBNull(pFeature.Value(lFieldPos)) Then
                                    pInsertFeatureBuffer.Value(lOutFieldMPPos) = ET_FixNullValues(pFeature, lFieldPos)
                                Else
                                    pInsertFeatureBuffer.Value(lOutFieldMPPos) = pFeature.Value(lFieldPos)
                                End If
                            End If
                        Case Else
                            ' Ordinary columns use the name map; an output name that FindField
                            ' cannot locate (-1) is skipped.
                            lOutFieldPos = pOutFields.FindField(fieldDic(pInField.Name))
                            If lOutFieldPos <> -1 Then
                                If IsDBNull(pFeature.Value(lFieldPos)) = False Then
                                    pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.Value(lFieldPos)
                                Else
                                    pInsertFeatureBuffer.Value(lOutFieldPos) = ET_FixNullValues(pFeature, lFieldPos)
                                End If
                            End If
                    End Select
                End If
            Next lFieldPos
        Catch ex As Exception
            ' The error is only logged; the caller goes on and inserts the row with whatever the
            ' buffer already holds.
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), "ET_CopyFieldValues", False)
        End Try
    End Sub

    ''' <summary>
    ''' Same traversal as ET_CopyFieldValues, but values, nulls included, are copied unchanged, and
    ''' only into output fields that report Editable as True.
    ''' </summary>
    Public Sub ET_CopyFieldValuesPGDB(ByVal pFields As IFields, ByVal pOutFields As IFields, _
                            ByVal pInsertFeatureBuffer As IFeatureBuffer, _
                            ByVal pFeature As IFeature, ByVal bTempFclass As Boolean, fieldDic As Object)

        Dim lFieldPos As Long
        Dim lOutFieldPos As Long
        Dim lOutFieldMPPos As Long
        Dim pInField As IField

        Try

            For lFieldPos = 0 To pFields.FieldCount - 1
                pInField = pFields.Field(lFieldPos)
                'test if buffer has fields to write, too
                If bTempFclass = True Then
                    'except for shape fields and object ids
                    If pInField.Type <> esriFieldType.esriFieldTypeGeometry And pInField.Type <> esriFieldType.esriFieldTypeOID Then
                        lOutFieldPos = pOutFields.FindField(fieldDic(pInField.Name))
                        If lOutFieldPos <> -1 Then
                            ' Not (Editable = False) is the same test as Editable being True.
                            If Not pInsertFeatureBuffer.Fields.Field(lOutFieldPos).Editable = False Then
                                pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.Value(lFieldPos)
                            End If
                            'orig fid is different meaning!
                            If pInField.Name = ETC_OBJECTID Then
                                lOutFieldMPPos = pOutFields.FindField(ETC_OrigFIDSurface)
                                If lOutFieldMPPos <> -1 Then
                                    If Not pInsertFeatureBuffer.Fields.Field(lOutFieldMPPos).Editable = False Then
                                        pInsertFeatureBuffer.Value(lOutFieldMPPos) = pFeature.Value(lFieldPos)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    Select Case pInField.Type
                        Case esriFieldType.esriFieldTypeGeometry
                            'nothing
                        Case esriFieldType.esriFieldTypeOID
                            lOutFieldPos = pOutFields.FindField(ETC_OBJECTID)
                            If lOutFieldPos <> -1 Then
                                ' A geodatabase's own OID field is normally not editable, so the
                                ' output keeps its generated ID while OrigFIDSurface receives the
                                ' source OID.
                                If pInsertFeatureBuffer.Fields.Field(lOutFieldPos).Editable Then
                                    pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.OID
                                End If
                            End If
                            lOutFieldMPPos = pOutFields.FindField(ETC_OrigFIDSurface)
                            If lOutFieldMPPos <> -1 Then
                                If pInsertFeatureBuffer.Fields.Field(lOutFieldMPPos).Editable Then
                                    pInsertFeatureBuffer.Value(lOutFieldMPPos) = pFeature.Value(lFieldPos)
                                End If
                            End If
                        Case Else
                            lOutFieldPos = pOutFields.FindField(fieldDic(pInField.Name))
                            If lOutFieldPos <> -1 Then
                                If pInsertFeatureBuffer.Fields.Field(lOutFieldPos).Editable Then
                                    pInsertFeatureBuffer.Value(lOutFieldPos) = pFeature.Value(lFieldPos)
                                End If
                            End If
                    End Select
                End If
            Next lFieldPos
        Catch ex As Exception
            ' Logged under the name ET_CopyFieldValues, so entries from both copy routines share
            ' one label.
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), "ET_CopyFieldValues", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the new polyline class, or Nothing if it cannot be created, the operator cancels, or
    ''' an exception occurs. Only polygons intersecting pSelGeom and having exactly three segments
    ''' contribute edges, and a side shared by two triangles is written once.
    ''' </summary>
    Public Function ET_SelectExporEdgesETTIN(ByVal pSurfaceFC As IFeatureClass, _
                                             ByVal sOutFName As String, _
                                             ByVal pSelGeom As IGeometry, _
                                             ByVal sStatus As String, _
                                             ByVal bZ As Boolean, _
                                             Optional bSilent As Boolean = False) As IFeatureClass
        'input variables: 
        '   pInFeaturecClass: polyline-FC
        '   sOutFName: output-filename, dbasename and path to new featureclass path
        '   pSelGeom:  set of Polygon geometry to be selected within fc
        'return: returns polygon layer from selected polygons
        '
        'Function creates a new shapefile and copies a set of edges defined by a selection polygon to it.

        Dim pOutputFClass As IFeatureClass
        Dim pOutFCursor As IFeatureCursor = Nothing
        Dim pOutFBuf As IFeatureBuffer = Nothing
        Dim pFeature As IFeature
        Dim pInFCursor As IFeatureCursor = Nothing
        Dim bResultsOK As Boolean
        Dim pd As IProgressDialog2
        Dim pfDialog As IProgressDialogFactory
        Dim stepprog As IStepProgressor = Nothing
        Dim tc As ITrackCancel = Nothing

        Try
            Dim pSpatialFilter As ISpatialFilter
            ' The same filter drives the count for the progress range and the search cursor, so
            ' both cover the same set of features.
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .Geometry = pSelGeom
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With

            Dim pGeoDS As IGeoDataset = pSurfaceFC
            Dim pptSpatRef As ISpatialReference = pGeoDS.SpatialReference
            Dim lIN_FC_Cnt As Integer
            Dim sStateName As String = ""
            'number of steps
            lIN_FC_Cnt = pSurfaceFC.FeatureCount(pSpatialFilter)
            ' Progress is refreshed every lStepValue features rather than on each feature.
            Dim lStepValue As Long = ET_GetStep(lIN_FC_Cnt)

            'only if silent=false we display a progress bar
            If bSilent = False Then
                'create tracker and progressor
                tc = New CancelTracker
                tc.CheckTime = 10
                pfDialog = New ProgressDialogFactory
                pd = pfDialog.Create(tc, 0)
                With pd
                    .CancelEnabled = True
                    .Title = "Multipatch to Surface"
                    .Description = "Searching for " & lIN_FC_Cnt & " multipatches!"
                    .Animation = esriProgressAnimationTypes.esriProgressSpiral
                End With
                bResultsOK = True

                'set progressor step value and create it
                stepprog = pd
                With stepprog
                    .MinRange = 0
                    .MaxRange = lIN_FC_Cnt
                    .StepValue = lStepValue
                End With
            End If    'end of bSilent=false 

            'container of the edges already written
            Dim oApp As Object = CreateObject("Scripting.Dictionary")

            ' CREATE THE OUTPUT FEATURE CLASS
            pOutputFClass = FieldConverter.CreateEdgeFeatureClass(sOutFName, ETC_ETTIN_sEdgeFN, _
                                            "Polyline", pptSpatRef, sStatus, bZ, False, Nothing)
            If pOutputFClass Is Nothing Then
                Return Nothing
            End If

            'get index for FID-field
            Dim intFieldIndex As Integer = pOutputFClass.FindField(ETC_OBJECTID)

            'insert features by selection envelope
            pInFCursor = pSurfaceFC.Search(pSpatialFilter, False)
            pFeature = pInFCursor.NextFeature
            pOutFCursor = pOutputFClass.Insert(True)
            pOutFBuf = pOutputFClass.CreateFeatureBuffer()

            Dim i As Integer = 0
            Dim pPolygon As IPolygon
            Dim pSeg As ISegment
            Dim pSegCol As ISegmentCollection
            Dim pOutSegCol As ISegmentCollection
            Dim strTriangleChars1 As String
            Dim strTriangleChars2 As String

            Do While Not pFeature Is Nothing
                If bSilent = False Then
                    ' i counts every fetched feature, including those without a shape; with a step
                    ' of 10 the dialog updates at i = 0, 10, 20 and so on.
                    If i Mod lStepValue = 0 Then
                        'show progress
                        With stepprog
                            .Message = i & " of " & lIN_FC_Cnt & " features"
                            ' Cancellation is only checked on these update steps, so up to one
                            ' step of features can still be processed after the operator cancels.
                            bResultsOK = tc.Continue()
                            .Step()

                        End With
                        If Not bResultsOK Then Exit Do
                    End If
                End If

                'some shapes have unfortunately no shape
                If Not pFeature.Shape Is Nothing Then
                    pPolygon = pFeature.Shape
                    'remove to take also broken GDB shapes
                    If Not pPolygon.IsEmpty Then
                        pSegCol = pPolygon
                        'get only the triangles, and dont run into any error due to GDB
                        ' consequential errors - to go on with processing 
                        If pSegCol.SegmentCount = 3 Then
                            'read all segments as objects and insert into container
                            'create new feature in output
                            Dim j As Integer
                            For j = 0 To pSegCol.SegmentCount - 1
                                'cycle through segments
                                pSeg = pSegCol.Segment(j)
                                'add each segment (elementary polyline or arc)
                                pOutSegCol = New Polyline
                                pOutSegCol.AddSegment(pSeg)
                                Dim pOutPoly As IPolyline = pOutSegCol
                                'set the Z-property of the feature by the 
                                'z-property of the geoemtry
                                Dim pZAware As IZAware = pOutPoly
                                pZAware.ZAware = bZ
                                ' Key from endpoints rounded to three decimals with FormatNumber,
                                ' which uses the current culture: a side from (10,20) to (15,20)
                                ' gives "10.000/20.000|15.000/20.000". Z values are not part of
                                ' the key.
                                strTriangleChars1 = FormatNumber(pOutPoly.FromPoint.X, 3) & "/" & _
                                   FormatNumber(pOutPoly.FromPoint.Y, 3) & "|" & _
                                   FormatNumber(pOutPoly.ToPoint.X, 3) & "/" & _
                                   FormatNumber(pOutPoly.ToPoint.Y, 3)
                                ' The same side traversed the other way,
                                ' "15.000/20.000|10.000/20.000"; the neighbouring triangle walks a
                                ' shared side in the opposite direction, so it matches this form.
                                strTriangleChars2 = FormatNumber(pOutPoly.ToPoint.X, 3) & "/" & _
                                   FormatNumber(pOutPoly.ToPoint.Y, 3) & "|" & _
                                   FormatNumber(pOutPoly.FromPoint.X, 3) & "/" & _
                                   FormatNumber(pOutPoly.FromPoint.Y, 3)
                                'if we have a shared edge then we check if this
                                'shared edge is exactly the same (reversed is also true 
                                'for a shared edge)
                                If Not (oApp.Exists(strTriangleChars1) Or oApp.Exists(strTriangleChars2)) Then
                                    ' Only the shape is set; the reused buffer gets no attribute
                                    ' values.
                                    pOutFBuf.Shape = pOutPoly
                                    pOutFCursor.InsertFeature(pOutFBuf)
                                    ' Only the forward key is stored; the lookup tests both
                                    ' directions, so one entry covers the edge.
                                    oApp.Add(strTriangleChars1, 1)
                                End If
                            Next j
                        End If
                    End If
                End If
                pFeature = pInFCursor.NextFeature
                i = i + 1
            Loop
            ET_ReleaseObject(pInFCursor)
            pInFCursor = Nothing
            ' A cancelled run returns Nothing even though edges already written remain in the
            ' output class.
            If bSilent = False Then
                If bResultsOK = False Then
                    ET_WriteLogEntry("Canceled by operator @ ET_SelectOriginalPoints", _
                                  "Export Selected Polygons to File", False)
                    Return Nothing
                End If
            End If
            Return pOutputFClass

        Catch ex As Exception
            'write log entry
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "Export Selected Polygons to File", False)
            Return Nothing
        Finally
            'clean releasing of temp variables
            ET_ReleaseObject(pInFCursor)
            ET_ReleaseObject(pOutFBuf)
            ET_ReleaseObject(pOutFCursor)
            bResultsOK = ET_EndProgressDialog(pd, stepprog, tc)
        End Try
    End Function


    ''' <summary>
    ''' Intersects pEdgesFC with pInFC through ET_IntersectFeatureClasses, with a tolerance derived
    ''' from the edge class, and returns the result or Nothing on an exception. The optional dialog
    ''' only shows a status message and does no per-feature work or cancel checks.
    ''' </summary>
    Public Function ET_GetPolylineTINPoints(ByVal pInFC As IFeatureClass, ByVal pEdgesFC As IFeatureClass, _
    ByVal sOutFName As String, ByVal sStatus As String, Optional bSilent As Boolean = False) As IFeatureClass

        Dim bResultsOK As Boolean
        Dim pd As IProgressDialog2 = Nothing
        Dim pfDialog As IProgressDialogFactory
        Dim stepprog As IStepProgressor = Nothing
        Dim tc As ITrackCancel = Nothing

        Try
            Dim pGeoDS As IGeoDataset = pEdgesFC
            Dim pptSpatRef As ISpatialReference = pGeoDS.SpatialReference

            Dim pInGeoDS As IGeoDataset = pInFC
            Dim pptInSpatRef As ISpatialReference2 = pInGeoDS.SpatialReference

            Dim lIN_FC_Cnt As Integer = pEdgesFC.FeatureCount(Nothing)      'number of steps
            ' The tolerance is computed from the edge class alone and passed to the intersect
            ' below.
            Dim dFuzzyTolerance As Double = ET_CalcFuzzyToleranceFC2(pEdgesFC)
            Dim sStateName As String = "Add Point ET values to points"

            If bSilent = False Then
                'create tracker and progressor
                tc = New CancelTracker
                tc.CheckTime = 10
                pfDialog = New ProgressDialogFactory
                pd = pfDialog.Create(tc, 0)
                With pd
                    .CancelEnabled = True
                    .Title = "Problems found"
                    .Description = "Searching for " & lIN_FC_Cnt & " multipatches!"
                    .Animation = esriProgressAnimationTypes.esriProgressSpiral
                End With

                bResultsOK = True

                'set progressor step value and create it
                stepprog = pd
                ' A range of 0 to 2 with step 1: the bar advances once before the intersect and
                ' serves as a status indicator, not per-feature progress.
                With stepprog
                    .MinRange = 0
                    .MaxRange = 2
                    .StepValue = 1
                End With
            End If

            If bSilent = False Then
                'update progressdialog
                stepprog.Step()

                ' CREATE THE OUTPUT FEATURE CLASS
                If lIN_FC_Cnt > 1000 And lIN_FC_Cnt <= 10000 Then
                    stepprog.Message = "Writing Features - it's going to take a while"
                ElseIf lIN_FC_Cnt > 10000 Then
                    stepprog.Message = "Writing Features - Mean a lot of Errors!"
                Else
                    stepprog.Message = "Writing Features - should not take long"
                End If
            End If

            'add values of intersected feature to intersection point
            'input fc is layer, output is layer
            Dim pOutFC As IFeatureClass
            Dim sOutPutTable As String
            ' When sStatus equals ETC_Temp, the name comes from GetTempOutputName with the
            ' shapefile extension; otherwise sOutFName is used as given.
            Select Case sStatus
                Case ETC_Temp
                    sOutPutTable = FieldConverter.GetTempOutputName(ETC_ShapeFileExtension, sOutFName)
                Case Else
                    sOutPutTable = sOutFName
            End Select
            ' Argument order matters: the edge class goes first, then pInFC, with the "INTERSECT"
            ' mode, the tolerance and the output layer label.
            pOutFC = CatalogModule.ET_IntersectFeatureClasses(pEdgesFC, pInFC, sOutPutTable, "INTERSECT", dFuzzyTolerance, ETC_OUTPUT_LAYER_Label)

            Return pOutFC

        Catch ex As Exception
            'write log entry
            ET_WriteLogEntry(Err.Description & ET_GetVerString(), "Add point ET values to ET Points", False)
            Return Nothing
        Finally
            ' Runs on success and on failure; in silent mode the dialog, progressor and tracker
            ' are all still Nothing here.
            bResultsOK = ET_EndProgressDialog(pd, stepprog, tc)
        End Try
    End Function

#End Region

End Module
End Namespace
