' Helpers the tools, wizards and ETSCore call unqualified: checks, key filters, browse dialogs, small geometry and log helpers.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Friend Module ToolHelpers

#Region "Licence and limits"
        ' Extension checkout of Spatial Analyst / 3D Analyst: no licence exists, so it is refused.
        Public Function ET_AcquireLicense(ByVal sExtension As String) As Boolean
            Return False
        End Function

        ' The wizards' licence gates: they refuse, with the reason in sMessage.
        Public Function ET_GetTmpName(ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.ET_GetTempName(sMessage, pHook)
        End Function
        Public Function ET_StartLogging(ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.CheckFunction(sMessage, pHook)
        End Function
        Public Function ET_CreateLogFile(ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.CheckFunction(sMessage, pHook)
        End Function
        Public Function ET_Progress_Initialise_Form(ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.CheckFunction(sMessage, pHook)
        End Function
        Public Function ETG_CreateProgressMessage(ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.CheckFunction(sMessage, pHook)
        End Function

        ' Size limits of the unregistered product.
        Public Function ET_MaxAllowedNumInEdit(ByVal iLimit As Integer, ByVal iCount As Integer, ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.ET_IsProcessable(iLimit, iCount, sMessage, pHook)
        End Function
        Public Function ET_CalcSampleSize(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            Return LookupTables2.ET_TestingOptionOn(iLimit, iCount)
        End Function
        Public Function ET_TotalGridSize(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            Return LookupTables2.ET_TestingOptionOn(iLimit, iCount)
        End Function
        Public Function ET_Valid_Sample(ByVal sWarning As String) As Boolean
            Return LookupTables2.ET_TestingAccepted(sWarning)
        End Function
        Public Function ET_ApproveExtentSizeRunTime(ByVal sWarning As String) As Boolean
            Return LookupTables2.ET_TestingAccepted(sWarning)
        End Function

        ' A run stopped at a limit is reported as cancelled under the task title.
        Public Function ET_ResetTool(ByVal sTask As String) As Boolean
            Return ArcGisHelpers.ET_ReportCancelled(sTask)
        End Function
        Public Function ET_DisableEditingEvents(ByVal sTask As String) As Boolean
            Return ArcGisHelpers.ET_ReportCancelled(sTask)
        End Function
#End Region

#Region "Input checks"
        ' The PolygonZ input of the TIN wizard must be Z aware; otherwise sMessage says why.
        Public Function ET_GetSchemaName(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Return LookupTables2.ET_CheckforDisplay(pFeatureClass, sMessage, pHook)
        End Function

        ' Every feature must have a shape; otherwise sMessage says why.
        Public Function ET_CheckPointFCforNulls(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal pHook As Object = Nothing) As Boolean
            Dim pCursor As IFeatureCursor = Nothing
            Try
                pCursor = pFeatureClass.Search(Nothing, False)
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    If pFeature.Shape Is Nothing OrElse pFeature.Shape.IsEmpty Then
                        sMessage = "The input feature class has features without a shape."
                        Return False
                    End If
                    pFeature = pCursor.NextFeature
                Loop
                Return True
            Catch ex As Exception
                sMessage = ex.Message
                Return False
            Finally
                ArcGisHelpers.ET_ReleaseObject(pCursor)
            End Try
        End Function

        ' A surface layer must have a projected coordinate system.
        Public Function ETG_IsValidRasterCS(ByVal pLayer As ILayer) As Boolean
            Try
                Dim pGeo As IGeoDataset = TryCast(pLayer, IGeoDataset)
                If pGeo Is Nothing AndAlso TypeOf pLayer Is IFeatureLayer Then pGeo = CType(CType(pLayer, IFeatureLayer).FeatureClass, IGeoDataset)
                Return pGeo IsNot Nothing AndAlso TypeOf pGeo.SpatialReference Is IProjectedCoordinateSystem
            Catch
                Return False
            End Try
        End Function

        Public Function ET_GlobalTinExists(ByVal sName As String) As Boolean
            Return FieldConverter.ET_DatasetExists(sName)
        End Function
        Public Function ET_GlobalFctExists(ByVal sName As String) As Boolean
            Return FieldConverter.ET_DatasetExists(sName)
        End Function
#End Region

#Region "Key filters (True rejects the key)"
        ' Characters that no file name may hold.
        Public Function ET_CheckFilenameChars(ByVal txtBox As TextBox, ByVal cKey As Char, ByVal bMinus As Boolean) As Boolean
            Return Not Char.IsControl(cKey) AndAlso "<>|""*?".IndexOf(cKey) >= 0
        End Function
#End Region

#Region "Output dialogs"
        Public Function ET_GetOutFCname(ByVal sTitle As String, ByRef pFCdetails As ElevationTools.FCdetails, ByVal pForm As Form) As Boolean
            Return ElevationTools.ET_BrowseOutputFC(sTitle, pFCdetails, pForm)
        End Function
        Public Function ET_BrowseSaveShapefile(ByVal sTitle As String, ByRef pFCdetails As ElevationTools.FCdetails, ByVal pForm As Form) As Boolean
            Return ElevationTools.ET_BrowseOutputFC(sTitle, pFCdetails, pForm)
        End Function

        ' Lets the user name the output TIN (a folder); wsResult.wsName gets its path, sName the layer name.
        Public Function ET_BrowseEditTin(ByVal sTitle As String, ByRef wsResult As ElevationTools.FWdetails, ByRef sDesc As String, _
                                         ByRef sName As String, ByVal pForm As Form) As Boolean
            Using pDialog As New SaveFileDialog With {.Title = sTitle, .Filter = "TIN|*", .OverwritePrompt = False}
                If pDialog.ShowDialog(pForm) <> DialogResult.OK Then Return False
                wsResult.wsName = pDialog.FileName
                wsResult.wsCategory = "TIN"
                wsResult.wsValid = IO.Directory.Exists(IO.Path.GetDirectoryName(pDialog.FileName))
                sName = IO.Path.GetFileName(pDialog.FileName)
                sDesc = wsResult.wsCategory
                Return wsResult.wsValid
            End Using
        End Function
#End Region

#Region "Wizard forms"
        ' A wizard whose constructor finds no input closes once it is shown: Close in the constructor would dispose it
        ' before the caller's ShowDialog.
        Public Sub CloseOnLoad(ByVal sender As Object, ByVal e As EventArgs)
            CType(sender, Form).Close()
        End Sub
#End Region

#Region "Geometry and fields"
        ' A polyline made of one segment.
        Public Function ET_LineToPolyline(ByVal pLine As ILine) As IPolyline
            Dim pSegments As ISegmentCollection = New Polyline
            pSegments.AddSegment(pLine)
            Return CType(pSegments, IPolyline)
        End Function

        ' The triangles of a multipatch as Z-aware polygons: one per triangle of a strip, one per ring.
        Public Function ETS_Mp2Pg(ByVal pMP As IMultiPatch2) As IGeometryCollection
            Dim pBag As IGeometryCollection = New GeometryBag
            Dim pParts As IGeometryCollection = CType(pMP, IGeometryCollection)
            For i As Integer = 0 To pParts.GeometryCount - 1
                Dim pPart As IGeometry = pParts.Geometry(i)
                Dim pPts As IPointCollection = CType(pPart, IPointCollection)
                If pPart.GeometryType = esriGeometryType.esriGeometryTriangleStrip Then
                    For k As Integer = 0 To pPts.PointCount - 3
                        pBag.AddGeometry(NewZPolygon(pMP, {pPts.Point(k), pPts.Point(k + 1), pPts.Point(k + 2), pPts.Point(k)}))
                    Next
                ElseIf pPart.GeometryType = esriGeometryType.esriGeometryRing Then
                    Dim pRing(pPts.PointCount - 1) As IPoint
                    For k As Integer = 0 To pPts.PointCount - 1
                        pRing(k) = pPts.Point(k)
                    Next
                    pBag.AddGeometry(NewZPolygon(pMP, pRing))
                End If
            Next
            Return pBag
        End Function

        Private Function NewZPolygon(ByVal pTemplate As IGeometry, ByVal pPoints() As IPoint) As IGeometry
            Dim pPoly As IPointCollection = New Polygon
            CType(pPoly, IZAware).ZAware = True
            For Each pPoint As IPoint In pPoints
                pPoly.AddPoint(pPoint)
            Next
            CType(pPoly, IGeometry).SpatialReference = pTemplate.SpatialReference
            Return CType(pPoly, IGeometry)
        End Function

        ' Z range, mean Z, slope and aspect (degrees; -1 for a flat triangle) and 3D area of a triangle.
        Public Function CalculateSlopeAspect(ByVal pPoints() As PointFileConverter.pointStruct, ByRef dZMin As Double, ByRef dZMax As Double, ByRef dZMean As Double, _
                                             ByRef dSlope As Double, ByRef dAspect As Double, ByRef dArea3D As Double) As Boolean
            Dim dX1 As Double = pPoints(1).CoordX - pPoints(0).CoordX, dY1 As Double = pPoints(1).CoordY - pPoints(0).CoordY, dZ1 As Double = pPoints(1).CoordZ - pPoints(0).CoordZ
            Dim dX2 As Double = pPoints(2).CoordX - pPoints(0).CoordX, dY2 As Double = pPoints(2).CoordY - pPoints(0).CoordY, dZ2 As Double = pPoints(2).CoordZ - pPoints(0).CoordZ
            Dim dNX As Double = dY1 * dZ2 - dZ1 * dY2, dNY As Double = dZ1 * dX2 - dX1 * dZ2, dNZ As Double = dX1 * dY2 - dY1 * dX2
            dZMin = Math.Min(pPoints(0).CoordZ, Math.Min(pPoints(1).CoordZ, pPoints(2).CoordZ))
            dZMax = Math.Max(pPoints(0).CoordZ, Math.Max(pPoints(1).CoordZ, pPoints(2).CoordZ))
            dZMean = (CDbl(pPoints(0).CoordZ) + pPoints(1).CoordZ + pPoints(2).CoordZ) / 3
            dArea3D = Math.Sqrt(dNX * dNX + dNY * dNY + dNZ * dNZ) / 2
            If dNZ = 0 Then Return False
            ' The normal points up; its horizontal part points downhill.
            If dNZ < 0 Then
                dNX = -dNX
                dNY = -dNY
                dNZ = -dNZ
            End If
            dSlope = Math.Atan2(Math.Sqrt(dNX * dNX + dNY * dNY), dNZ) * 180 / Math.PI
            If dNX = 0 AndAlso dNY = 0 Then
                dAspect = -1
            Else
                dAspect = (Math.Atan2(dNX, dNY) * 180 / Math.PI + 360) Mod 360
            End If
            Return True
        End Function

        ' Adds a field (WorkspaceTypeResolver.ET_AddField); the description is not part of the field definition.
        Public Function ET_AddFieldToFC(ByVal pFC As IFeatureClass, ByVal sName As String, ByVal sDescription As String, ByVal lLength As Integer, _
                                        ByVal lPrecision As Integer, ByVal sType As String, ByVal lFlag As Integer) As Boolean
            Return WorkspaceTypeResolver.ET_AddField(pFC, sName, sType, lLength, lPrecision, "0", lFlag)
        End Function
#End Region

#Region "Profile window and surfaces"
        ' Surface height of the named layer at a point; -1000000000 off the surface.
        Public Function ET_GetVerticalPosition(ByVal sLayer As String, ByVal pPoint As IPoint) As Double
            Return ProfileGenerator.PRIVALIN_Query_Point_Z(sLayer, pPoint)
        End Function

        ' Opens (or reuses) the profile window and shows the visibility profile of the line; a new window gets
        ' sDisplayType, a reused one keeps its own display type, which decides whether it accepts the line.
        Public Sub ET_DrawEnvironmenalPolyline(ByVal pPolyline As IPolyline, ByVal sDisplayType As String)
            If AppGlobals.ProfileForm Is Nothing OrElse AppGlobals.ProfileForm.IsDisposed Then AppGlobals.ProfileForm = New FenlaNia.frmETS_Profile(sDisplayType)
            AppGlobals.ProfileForm.Show()
            AppGlobals.ProfileForm.newVisibilityProfile(pPolyline)
        End Sub

        ' The line-of-sight tools keep no settings of their own, so there is nothing to read.
        Public Sub ET_GetRegistryValues()
        End Sub
#End Region

#Region "Logs and names"
        Public Function ET_SetToolErrorMsg(ByVal sMsg As String) As Boolean
            Return ArcGisHelpers.ETErrorMessageEnt(sMsg)
        End Function

        ' Resets the tool state before a scripting function runs.
        Public Sub ETTerminateApp()
            ArcGisHelpers.InitializeFunction()
        End Sub

        Public Function ET_GetTimeStamp() As String
            Return Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        Public Function ET_GetVersionInfo() As String
            Return "FenlaNia " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & ": "
        End Function

        ' The name of the calling function.
        Public Function ET_GetFunctionName() As String
            Return New StackFrame(1).GetMethod().Name
        End Function

        ' Network paths: doubled backslashes collapsed, the leading pair of a UNC path kept.
        Public Function ETShortFileName(ByVal sName As String) As String
            Return WorkspaceTypeResolver.fsReplaceDoubleBackSlashes(sName)
        End Function

        Public Function ETG_GetScratchFolder() As String
            Return TempPathTools.ET_CreateTempFolder()
        End Function
#End Region

    End Module

End Namespace
