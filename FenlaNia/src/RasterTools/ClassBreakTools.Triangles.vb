' Analysis of a TIN stored as triangles (polygon Z): slope (classed by the class breaks), aspect,
' hillshade, Z range and areas per triangle.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module ClassBreakTools

        ' A copy of the triangles of pInFC in sOutFName with the fields asked for: ZMIN/ZMAX
        ' (bZRange), SLOPE in degrees or percent (bPer) plus its class SLOPE_CLS from breakDic
        ' (bSlope), ASPECT (bAspect), HILLSHADE for the sun at dAzimuth/dAltitude (bHillshade) and
        ' AREA/AREA3D (bAreas). Triangles without Z are left out.
        Private Function ET_AnalyzeTriangles(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal bZRange As Boolean,
                                             ByVal bSlope As Boolean, ByVal bAspect As Boolean, ByVal bHillshade As Boolean,
                                             ByVal dAzimuth As Double, ByVal dAltitude As Double, ByVal bAreas As Boolean,
                                             ByVal breakDic As Dictionary(Of Double, String), ByVal bPer As Boolean) As IFeatureClass
            Dim pCursor As IFeatureCursor = Nothing
            Dim pInsert As IFeatureCursor = Nothing
            Try
                Dim fieldDic As New Dictionary(Of String, String)
                Dim pOutFC As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pInFC, sOutFName, "Polygon", "", fieldDic,
                                                  CType(pInFC, IGeoDataset).SpatialReference, True, False)
                If pOutFC Is Nothing Then Return Nothing
                Dim sFields As New List(Of String)
                If bZRange Then sFields.AddRange({"ZMIN", "ZMAX"})
                If bSlope Then sFields.Add("SLOPE")
                If bAspect Then sFields.Add("ASPECT")
                If bHillshade Then sFields.Add("HILLSHADE")
                If bAreas Then sFields.AddRange({"AREA", "AREA3D"})
                For Each sField As String In sFields
                    WorkspaceTypeResolver.ET_AddField(pOutFC, sField, "Double", 16, 5, "", 0)
                Next
                Dim bClasses As Boolean = bSlope AndAlso breakDic IsNot Nothing
                If bClasses Then WorkspaceTypeResolver.ET_AddField(pOutFC, "SLOPE_CLS", "Text", 50, 0, "", 0)

                pInsert = pOutFC.Insert(True)
                Dim pBuffer As IFeatureBuffer = pOutFC.CreateFeatureBuffer
                pCursor = pInFC.Search(Nothing, False)
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    Dim pTri As IPolygon = TryCast(pFeature.ShapeCopy, IPolygon)
                    Dim dSlope, dZMin, dZMax, dArea, dAreaZ, dAspect, dHill As Double
                    Dim dSunAlt As Double = dAltitude, dSunAz As Double = dAzimuth
                    If pTri IsNot Nothing AndAlso TinVolumeTools.ET_GetTriangleChars(pTri, dSlope, dZMin, dZMax, dArea, dAreaZ, dAspect, dHill, dSunAlt, dSunAz) Then
                        Dim dSlopeOut As Double
                        If bPer Then
                            dSlopeOut = Math.Tan(dSlope * Math.PI / 180) * 100
                        Else
                            dSlopeOut = dSlope
                        End If
                        Dim dicValues As New Dictionary(Of String, Object)
                        dicValues.Add("ZMIN", dZMin)
                        dicValues.Add("ZMAX", dZMax)
                        dicValues.Add("ASPECT", dAspect)
                        dicValues.Add("HILLSHADE", dHill)
                        dicValues.Add("AREA", dArea)
                        dicValues.Add("AREA3D", dAreaZ)
                        dicValues.Add("SLOPE", dSlopeOut)
                        For Each sField As String In sFields
                            pBuffer.Value(pOutFC.FindField(sField)) = dicValues(sField)
                        Next
                        If bClasses Then pBuffer.Value(pOutFC.FindField("SLOPE_CLS")) = ET_GetSlopeCode(breakDic, dSlope, bPer)
                        FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pFeature, pTri, -1, fieldDic, "", Nothing)
                    End If
                    pFeature = pCursor.NextFeature
                Loop
                pInsert.Flush()
                Return pOutFC
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_AnalyzeTriangles", False)
                Return Nothing
            Finally
                ArcGisHelpers.ET_ReleaseObject(pCursor)
                ArcGisHelpers.ET_ReleaseObject(pInsert)
            End Try
        End Function

        Public Function ET_EsriTinToLines(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal bZRange As Boolean,
                                          ByVal bSlope As Boolean, ByVal bAspect As Boolean, ByVal bHillshade As Boolean,
                                          ByVal dAzimuth As Double, ByVal dAltitude As Double, ByVal bAreas As Boolean,
                                          ByVal breakDic As Dictionary(Of Double, String), ByVal bPer As Boolean) As IFeatureClass
            Return ET_AnalyzeTriangles(pInFC, sOutFName, bZRange, bSlope, bAspect, bHillshade, dAzimuth, dAltitude, bAreas, breakDic, bPer)
        End Function

        Public Function ET_CreateTINFromPolygonsZ(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal bZRange As Boolean,
                                                  ByVal bSlope As Boolean, ByVal bAspect As Boolean, ByVal bHillshade As Boolean,
                                                  ByVal dAzimuth As Double, ByVal dAltitude As Double, ByVal bAreas As Boolean,
                                                  ByVal breakDic As Dictionary(Of Double, String), ByVal bPer As Boolean) As IFeatureClass
            Return ET_AnalyzeTriangles(pInFC, sOutFName, bZRange, bSlope, bAspect, bHillshade, dAzimuth, dAltitude, bAreas, breakDic, bPer)
        End Function

        Public Function CreateTIN(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal bZRange As Boolean,
                                  ByVal bSlope As Boolean, ByVal bAspect As Boolean, ByVal bHillshade As Boolean,
                                  ByVal dAzimuth As Double, ByVal dAltitude As Double, ByVal bAreas As Boolean,
                                  ByVal breakDic As Dictionary(Of Double, String), ByVal bPer As Boolean) As IFeatureClass
            Return ET_AnalyzeTriangles(pInFC, sOutFName, bZRange, bSlope, bAspect, bHillshade, dAzimuth, dAltitude, bAreas, breakDic, bPer)
        End Function

    End Module

End Namespace
