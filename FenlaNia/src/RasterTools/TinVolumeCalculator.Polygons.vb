' TinVolumeCalculator: volumes and cut and fill of a surface's triangles inside polygons, against a level.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module TinVolumeCalculator

    ' For each polygon of pFC, the volumes and areas above and below its level (the value of sLevelField, else dLevel)
    ' of the triangles of the PolygonZ TIN pTinFC whose centres lie inside it (as ET_PolygonToMultipatchETTIN takes
    ' them), in LEVEL, VOL_ABOVE, VOL_BELOW, AREA_ABOVE and AREA_BELOW of a copy of the polygon; with bPerTriangle each
    ' such triangle is written with its own figures and the polygon's fields instead (cut and fill).
    Private Function ET_LoadTriangles(ByVal pTinFC As IFeatureClass, ByVal pFC As IFeatureClass, ByVal sOutFName As String, ByVal sLevelField As String, _
                                      ByVal dLevel As Double, ByVal bPerTriangle As Boolean) As IFeatureClass
        Try
            Dim sFields() As String = {"LEVEL", "VOL_ABOVE", "VOL_BELOW", "AREA_ABOVE", "AREA_BELOW"}
            Dim fieldDic As New Dictionary(Of String, String)
            Dim pOut As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pFC, sOutFName, "Polygon", String.Empty, fieldDic, _
                                                                                         CType(pFC, IGeoDataset).SpatialReference, bPerTriangle, False)
            If pOut Is Nothing Then Return Nothing
            For Each sField As String In sFields
                WorkspaceTypeResolver.ET_AddField(pOut, sField, "Double", 16, 5, String.Empty, 0)
            Next
            Dim pTris As New List(Of IPolygon)
            Dim pCursor As IFeatureCursor = pTinFC.Search(Nothing, False), pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                If TypeOf pFeature.Shape Is IPolygon Then pTris.Add(CType(pFeature.ShapeCopy, IPolygon))
                pFeature = pCursor.NextFeature
            Loop
            Dim iLevel As Integer = -1
            If Not String.IsNullOrEmpty(sLevelField) Then iLevel = pFC.FindField(sLevelField)
            Dim pInsert As IFeatureCursor = pOut.Insert(True), pBuffer As IFeatureBuffer = pOut.CreateFeatureBuffer
            pCursor = pFC.Search(Nothing, False)
            pFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim dFeatureLevel As Double
                If iLevel >= 0 Then
                    dFeatureLevel = CDbl(pFeature.Value(iLevel))
                Else
                    dFeatureLevel = dLevel
                End If
                Dim pPolygon As IRelationalOperator = CType(pFeature.ShapeCopy, IRelationalOperator)
                Dim dTotals(3) As Double
                For Each pTri As IPolygon In pTris
                    If Not pPolygon.Contains(TinVolumeTools.ET_GetTriangleCenter(pTri)) Then Continue For
                    Dim dValues(3) As Double
                    If Not TinVolumeTools.ET_GetVolume(CType(pTri, IPointCollection), CType(pTri, IArea).Area, dFeatureLevel, dValues(1), dValues(0), dValues(3), dValues(2)) Then Continue For
                    If bPerTriangle Then
                        For i As Integer = 0 To 3
                            pBuffer.Value(pOut.FindField(sFields(i + 1))) = dValues(i)
                        Next
                        pBuffer.Value(pOut.FindField("LEVEL")) = dFeatureLevel
                        FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pFeature, pTri, -1, fieldDic, String.Empty, Nothing)
                    End If
                    For i As Integer = 0 To 3
                        dTotals(i) += dValues(i)
                    Next
                Next
                If Not bPerTriangle Then
                    For i As Integer = 0 To 3
                        pBuffer.Value(pOut.FindField(sFields(i + 1))) = dTotals(i)
                    Next
                    pBuffer.Value(pOut.FindField("LEVEL")) = dFeatureLevel
                    FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pFeature, pFeature.ShapeCopy, -1, fieldDic, String.Empty, Nothing)
                End If
                pFeature = pCursor.NextFeature
            Loop
            pInsert.Flush()
            Return pOut
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), ".ET_LoadTriangles", False)
            Return Nothing
        End Try
    End Function

    ' The cut (VOL_ABOVE) and fill (VOL_BELOW) of each triangle of a PolygonZ TIN inside the polygons, against each
    ' polygon's level (sLevelField, else dLevel).
    Public Function ET_CutFillPolygonZTin(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOutFName As String, ByVal dLevel As Double, _
                                          ByVal sLevelField As String, ByRef sError As String) As IFeatureClass
        Dim pOut As IFeatureClass = ET_LoadTriangles(pZTin, pFC, sOutFName, sLevelField, dLevel, True)
        If pOut Is Nothing Then sError = "Function failed!"
        Return pOut
    End Function

    ' As ET_CutFillPolygonZTin, on the triangles of a TIN (written to a temporary PolygonZ TIN first).
    Public Function ET_CutFillEsriTin(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOutFName As String, ByVal dLevel As Double, _
                                      ByVal sLevelField As String, ByRef sError As String) As IFeatureClass
        Dim pTinFC As IFeatureClass = Nothing
        Try
            pTinFC = ConversionFlags.TinTriangleClass(pTin, FieldConverter.ET_GetTempLayerFilename("tmpFC", sOutFName))
            Return ET_CutFillPolygonZTin(pFC, pTinFC, sOutFName, dLevel, sLevelField, sError)
        Catch ex As Exception
            sError = ex.Message
            Return Nothing
        Finally
            If pTinFC IsNot Nothing Then WorkspaceTypeResolver.ET_DeleteShapeFile(pTinFC)
        End Try
    End Function

    ' The tools' cut and fill: the level comes from sLevelField (0 without it); the XY tolerance is not used.
    Public Function ET_GP_CutFillEsriTin(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOutFName As String, ByVal dTolerance As Double, _
                                         ByVal sLevelField As String, ByRef sMessage As String) As IFeatureClass
        Return ET_CutFillEsriTin(pFC, pTin, sOutFName, 0, sLevelField, sMessage)
    End Function

    Public Function ET_GCF_ZTIN(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOutFName As String, ByVal dTolerance As Double, _
                                ByVal sLevelField As String, ByRef sMessage As String) As IFeatureClass
        Return ET_CutFillPolygonZTin(pFC, pZTin, sOutFName, 0, sLevelField, sMessage)
    End Function

End Module
End Namespace
