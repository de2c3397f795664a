' Creating, opening and naming output feature classes (shapefile folders and geodatabases).
Imports System.IO
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module FieldConverter

#Region "Workspaces"
    ' in_memory output is kept as shapefiles in a temporary folder.
    Private Function PhysicalWorkspace(ByVal sWs As String) As String
        If sWs.Equals("in_memory", StringComparison.OrdinalIgnoreCase) Then Return IO.Path.Combine(IO.Path.GetTempPath(), "in_memory")
        Return sWs
    End Function

    Private Function IsGdbPath(ByVal sWs As String) As Boolean
        Dim sExt As String = IO.Path.GetExtension(sWs).ToLowerInvariant()
        Return sExt = ".gdb" OrElse sExt = ".mdb" OrElse sExt = ".sde"
    End Function

    Private Function FactoryFor(ByVal sWs As String) As IWorkspaceFactory
        Select Case IO.Path.GetExtension(sWs).ToLowerInvariant()
            Case ".gdb"
                Return New FileGDBWorkspaceFactory
            Case ".mdb"
                Return New AccessWorkspaceFactory
            Case Else
                Return New ShapefileWorkspaceFactory
        End Select
    End Function

    ' Opens the workspace of a dataset path; with bCreate a missing folder or geodatabase is made.
    Friend Function ET_OpenWorkspace(ByVal sWs As String, ByVal bCreate As Boolean) As IFeatureWorkspace
        sWs = PhysicalWorkspace(sWs)
        If sWs = "" Then Return Nothing
        Dim pFact As IWorkspaceFactory = FactoryFor(sWs)
        Dim bExists As Boolean = Directory.Exists(sWs) OrElse File.Exists(sWs)
        If Not bExists Then
            If Not bCreate Then Return Nothing
            If IsGdbPath(sWs) Then
                pFact.Create(WorkspaceTypeResolver.ET_DirPart(sWs), WorkspaceTypeResolver.ET_NamePart(sWs), Nothing, 0)
            Else
                Directory.CreateDirectory(sWs)
            End If
        End If
        Return CType(pFact.OpenFromFile(sWs, 0), IFeatureWorkspace)
    End Function

    ' Workspace and class name of a dataset path; shapefile names lose their ".shp".
    Private Function SplitTarget(ByVal sPath As String, ByRef sName As String) As String
        Dim sWs As String = WorkspaceTypeResolver.ET_WorkspaceOf(WorkspaceTypeResolver.ET_PlainPath(sPath), sName)
        If Not IsGdbPath(sWs) Then sName = IO.Path.GetFileNameWithoutExtension(sName)
        Return sWs
    End Function

    Public Function ET_OpenFeatureClass(ByVal sPath As String) As IFeatureClass
        Try
            Dim sName As String = ""
            Dim pFWS As IFeatureWorkspace = ET_OpenWorkspace(SplitTarget(sPath, sName), False)
            If pFWS Is Nothing OrElse sName = "" Then Return Nothing
            If Not CType(pFWS, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, sName) Then Return Nothing
            Return pFWS.OpenFeatureClass(sName)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ET_GetFeatureClass(ByVal sPath As String) As IFeatureClass
        Return ET_OpenFeatureClass(sPath)
    End Function

    ' True when the output already exists: a file or folder (TIN, grid), a shapefile, or a feature
    ' class, table or raster in a geodatabase.
    Friend Function ET_DatasetExists(ByVal sPath As String) As Boolean
        Try
            Dim sPlain As String = WorkspaceTypeResolver.ET_PlainPath(sPath)
            If sPlain = "" Then Return False
            If File.Exists(sPlain) OrElse Directory.Exists(sPlain) Then Return True
            Dim sName As String = ""
            Dim sWs As String = SplitTarget(sPlain, sName)
            If sName = "" Then Return False
            If Not IsGdbPath(sWs) Then Return File.Exists(IO.Path.Combine(PhysicalWorkspace(sWs), sName & ".shp"))
            Dim pWS As IWorkspace2 = CType(ET_OpenWorkspace(sWs, False), IWorkspace2)
            If pWS Is Nothing Then Return False
            Return pWS.NameExists(esriDatasetType.esriDTFeatureClass, sName) OrElse pWS.NameExists(esriDatasetType.esriDTTable, sName) _
                OrElse pWS.NameExists(esriDatasetType.esriDTRasterDataset, sName)
        Catch
            Return False
        End Try
    End Function
    Public Function ET_FileExist(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ET_FileExists(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ET_FileOrDirExists(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ET_TinOrDirExists(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ET_FindOutputFile(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ET_OutFileExists(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function ETG_IsValidShp(ByVal sPath As String) As Boolean
        Return ET_DatasetExists(sPath)
    End Function
    Public Function IsInAPackage(ByVal sPath As String) As Boolean
        Return WorkspaceTypeResolver.ET_IsInPackage(sPath)
    End Function
#End Region

#Region "Temporary names"
    Private Function Guid8() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' A new dataset name sBase (plus ".shp" for folders) in the workspace of sOutFName, or in the
    ' temp folder when sOutFName has none.
    Private Function NameBeside(ByVal sOutFName As String, ByVal sBase As String) As String
        Dim sName As String = ""
        Dim sWs As String = WorkspaceTypeResolver.ET_WorkspaceOf(WorkspaceTypeResolver.ET_PlainPath(sOutFName), sName)
        If sWs = "" Then sWs = IO.Path.GetTempPath()
        If IsGdbPath(sWs) Then
            Return IO.Path.Combine(sWs, sBase)
        Else
            Return IO.Path.Combine(sWs, sBase & ".shp")
        End If
    End Function

    Public Function ET_CreateGUIDName(ByVal sPrefix As String, ByVal sOutFName As String) As String
        Return NameBeside(sOutFName, "t" & sPrefix & Guid8())
    End Function
    Public Function ET_GetTempLayerFilename(ByVal sTag As String, ByVal sOutFName As String) As String
        Return NameBeside(sOutFName, sTag & "_" & Guid8())
    End Function
    Public Function GetTempOutputName(ByVal sExt As String, ByVal sOutFName As String) As String
        Return IO.Path.ChangeExtension(NameBeside(sOutFName, "tmp" & Guid8()), sExt)
    End Function
    ' A new name for sOutFName in the temporary workspace sTempWS (relative names are in the temp folder).
    Public Function ET_GetTempFC(ByVal sTempWS As String, ByVal sOutFName As String) As String
        If Not IO.Path.IsPathRooted(sTempWS) Then sTempWS = IO.Path.Combine(IO.Path.GetTempPath(), sTempWS)
        If IsGdbPath(sTempWS) Then
            Return IO.Path.Combine(sTempWS, WorkspaceTypeResolver.ET_NameNoExt(sOutFName) & "_" & Guid8())
        Else
            Return IO.Path.Combine(sTempWS, WorkspaceTypeResolver.ET_NameNoExt(sOutFName) & "_" & Guid8() & ".shp")
        End If
    End Function
#End Region

#Region "Creating feature classes"
    Friend Function ET_GeometryTypeOf(ByVal sShapeType As String, ByVal pTemplate As IFeatureClass) As esriGeometryType
        Dim sType As String = UCase(sShapeType)
        If sType.Contains("MULTIPATCH") Then Return esriGeometryType.esriGeometryMultiPatch
        If sType.Contains("MULTIPOINT") Then Return esriGeometryType.esriGeometryMultipoint
        If sType.Contains("POLYGON") Then Return esriGeometryType.esriGeometryPolygon
        If sType.Contains("LINE") Then Return esriGeometryType.esriGeometryPolyline
        If sType.Contains("POINT") Then Return esriGeometryType.esriGeometryPoint
        If pTemplate IsNot Nothing Then Return pTemplate.ShapeType
        Return esriGeometryType.esriGeometryNull
    End Function

    ' Object ID, shape and the template fields fitted to the workspace; fieldDic gets every template
    ' field name mapped to its output name ("" for a field that is left out).
    Private Function NewFields(ByVal pTemplate As IFields, ByVal gType As esriGeometryType, ByVal pSRef As ISpatialReference, _
                               ByVal bZ As Boolean, ByVal bM As Boolean, ByVal bFolder As Boolean, ByVal fieldDic As Dictionary(Of String, String)) As IFields
        Dim pOut As IFieldsEdit = New Fields
        Dim pOID As IFieldEdit = New Field
        If bFolder Then
            pOID.Name_2 = "FID"
        Else
            pOID.Name_2 = "OBJECTID"
        End If
        pOID.Type_2 = esriFieldType.esriFieldTypeOID
        pOut.AddField(CType(pOID, IField))
        Dim pDef As IGeometryDefEdit = New GeometryDef
        pDef.GeometryType_2 = gType
        pDef.SpatialReference_2 = pSRef
        pDef.HasZ_2 = bZ
        pDef.HasM_2 = bM
        Dim pShape As IFieldEdit = New Field
        pShape.Name_2 = "Shape"
        pShape.Type_2 = esriFieldType.esriFieldTypeGeometry
        pShape.GeometryDef_2 = CType(pDef, IGeometryDef)
        pOut.AddField(CType(pShape, IField))
        If pTemplate Is Nothing Then Return CType(pOut, IFields)
        If fieldDic Is Nothing Then fieldDic = New Dictionary(Of String, String)
        Dim pConv As IFields
        If bFolder Then
            pConv = ET_ConvertToDbfFields(pTemplate, fieldDic, "")
        Else
            pConv = ET_ConvertToPGDBFields(pTemplate, fieldDic, "")
        End If
        If pConv Is Nothing Then Return Nothing
        For i As Integer = 0 To pConv.FieldCount - 1
            Dim pF As IField = pConv.Field(i)
            If pF.Type <> esriFieldType.esriFieldTypeOID AndAlso pF.Type <> esriFieldType.esriFieldTypeGeometry Then pOut.AddField(pF)
        Next
        For i As Integer = 0 To pTemplate.FieldCount - 1
            Dim pF As IField = pTemplate.Field(i)
            If pF.Type = esriFieldType.esriFieldTypeOID Then
                fieldDic(pF.Name) = pOID.Name
            ElseIf pF.Type = esriFieldType.esriFieldTypeGeometry Then
                fieldDic(pF.Name) = "Shape"
            ElseIf Not fieldDic.ContainsKey(pF.Name) Then
                fieldDic(pF.Name) = ""
            End If
        Next
        Return CType(pOut, IFields)
    End Function

    ' Creates sOutFName (replacing an existing class, or returning it when bKeepExisting). The shape
    ' type and spatial reference default to the template's.
    Friend Function ET_NewFeatureClass(ByVal sOutFName As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                       ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pTemplate As IFeatureClass, ByVal pExtraFields As IFields, _
                                       ByVal fieldDic As Dictionary(Of String, String), Optional ByVal bKeepExisting As Boolean = False) As IFeatureClass
        Try
            Dim sName As String = ""
            Dim sWs As String = SplitTarget(sOutFName, sName)
            If sName = "" Then
                LogFile.ET_WriteLogEntry("No output name in " & sOutFName, "ET_NewFeatureClass", False)
                Return Nothing
            End If
            Dim gType As esriGeometryType = ET_GeometryTypeOf(sShapeType, pTemplate)
            If gType = esriGeometryType.esriGeometryNull Then
                LogFile.ET_WriteLogEntry("Unknown shape type '" & sShapeType & "' for " & sOutFName, "ET_NewFeatureClass", False)
                Return Nothing
            End If
            If pSRef Is Nothing AndAlso pTemplate IsNot Nothing Then pSRef = CType(pTemplate, IGeoDataset).SpatialReference
            Dim pFWS As IFeatureWorkspace = ET_OpenWorkspace(sWs, True)
            If CType(pFWS, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, sName) Then
                Dim pOld As IFeatureClass = pFWS.OpenFeatureClass(sName)
                If bKeepExisting Then Return pOld
                CType(pOld, IDataset).Delete()
            End If
            Dim bFolder As Boolean = Not IsGdbPath(PhysicalWorkspace(sWs))
            Dim pSourceFields As IFields
            If pTemplate Is Nothing Then
                pSourceFields = pExtraFields
            Else
                pSourceFields = pTemplate.Fields
            End If
            Dim pFields As IFields = NewFields(pSourceFields, gType, pSRef, bZ, bM, bFolder, fieldDic)
            If pFields Is Nothing Then Return Nothing
            Return pFWS.CreateFeatureClass(sName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_NewFeatureClass " & sOutFName, False)
            Return Nothing
        End Try
    End Function

    ' sKey names the class kind and sStatus the caller's processing state; neither changes the class
    ' made at sOutFName. pFields are extra fields for the new class.
    Public Function CreateFeatureClass(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                       ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, Optional ByVal pFields As IFields = Nothing) As IFeatureClass
        Return ET_NewFeatureClass(sOutFName, sShapeType, pSRef, bZ, bM, Nothing, pFields, Nothing)
    End Function
    Public Function CreateEdgeFeatureClass(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                           ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return CreateFeatureClass(sOutFName, sKey, sShapeType, pSRef, sStatus, bZ, bM, pFields)
    End Function
    Public Function ET_CreateFeatureClassShp(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                             ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return CreateFeatureClass(sOutFName, sKey, sShapeType, pSRef, sStatus, bZ, bM, pFields)
    End Function
    Public Function ET_CreateFeatureClassGdb(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                             ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return CreateFeatureClass(sOutFName, sKey, sShapeType, pSRef, sStatus, bZ, bM, pFields)
    End Function
    Public Function ETM_CreateShapeFClass(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                          ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return CreateFeatureClass(sOutFName, sKey, sShapeType, pSRef, sStatus, bZ, bM, pFields)
    End Function
    Public Function ETM_CreateFeatureClass(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                           ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return CreateFeatureClass(sOutFName, sKey, sShapeType, pSRef, sStatus, bZ, bM, pFields)
    End Function

    ' sName "FC" (or "FC.shp") is the output itself; any other name is an intermediate class made
    ' beside it, e.g. "proj_Polys.shp".
    Private Function TargetName(ByVal sOutFName As String, ByVal sName As String) As String
        If sName = "" OrElse sName = "FC" OrElse sName = "FC.shp" Then Return sOutFName
        Return ET_GetTempLayerFilename(IO.Path.GetFileNameWithoutExtension(sName), sOutFName)
    End Function
    ' A shape type other than a multipatch (":ET3Dchars") makes the polygon class that carries the
    ' same figures.
    Public Function ET_CreateMultipatchFC(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                          ByVal sName As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        If ET_GeometryTypeOf(sShapeType, Nothing) <> esriGeometryType.esriGeometryMultiPatch Then sShapeType = "Polygon"
        Return ET_NewFeatureClass(TargetName(sOutFName, sName), sShapeType, pSRef, bZ, bM, Nothing, pFields, Nothing)
    End Function
    Public Function ET_CreateNewMultipatchFC(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                             ByVal sName As String, ByVal bZ As Boolean, ByVal bM As Boolean, ByVal pFields As IFields) As IFeatureClass
        Return ET_CreateMultipatchFC(sOutFName, sKey, sShapeType, pSRef, sName, bZ, bM, pFields)
    End Function

    ' With the append status the class goes to (or is reopened in) the temporary geodatabase, named
    ' after sKey; otherwise sOutFName is created. The second form makes any other status an
    ' intermediate class beside sOutFName (see TargetName).
    Public Function ET_FCExists(ByVal sOutFName As String, ByVal sKey As String, ByVal sShapeType As String, ByVal pSRef As ISpatialReference, _
                                ByVal sStatus As String, ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        If sStatus = ETClasses.ModDeclarations.c_sP_AppendToLayer Then
            Return ET_NewFeatureClass(ET_GetTempFC(ETClasses.ModDeclarations.c_sP_TempGDB, sKey), sShapeType, pSRef, bZ, bM, Nothing, Nothing, Nothing)
        End If
        Return ET_NewFeatureClass(sOutFName, sShapeType, pSRef, bZ, bM, Nothing, Nothing, Nothing)
    End Function
    Public Function ET_FCExists(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sShapeType As String, ByVal sStatus As String, _
                                ByVal fieldDic As Dictionary(Of String, String), ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        If sStatus = ETClasses.ModDeclarations.c_sP_AppendToLayer Then sOutFName = ET_GetTempFC(ETClasses.ModDeclarations.c_sP_TempGDB, sOutFName) Else sOutFName = TargetName(sOutFName, sStatus)
        Return ET_NewFeatureClass(sOutFName, sShapeType, pSRef, bZ, bM, pInFC, Nothing, fieldDic)
    End Function

    ' New class with the fields of the template class; fieldDic gets input to output field names.
    Public Function ET_CreateFeatureClassByTemplate(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sShapeType As String, ByVal sStatus As String, _
                                                    ByVal fieldDic As Dictionary(Of String, String), ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        Return ET_NewFeatureClass(sOutFName, sShapeType, pSRef, bZ, bM, pInFC, Nothing, fieldDic)
    End Function
    Public Function CreateTempPolygonFeatureClass(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sShapeType As String, ByVal sKey As String, _
                                                  ByVal fieldDic As Dictionary(Of String, String), ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        Return ET_NewFeatureClass(sOutFName, sShapeType, pSRef, bZ, bM, pInFC, Nothing, fieldDic)
    End Function

    ' Copies pInFC into a new class in pSRef (see TargetName for sName); shapes are projected.
    Public Function ET_ReprojectFC(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, ByVal sName As String, ByVal pSRef As ISpatialReference, _
                                   ByVal fieldDic As Dictionary(Of String, String), ByVal bZ As Boolean, ByVal bM As Boolean) As IFeatureClass
        Dim pCur As IFeatureCursor = Nothing
        Dim pIns As IFeatureCursor = Nothing
        Try
            Dim pOut As IFeatureClass = ET_NewFeatureClass(TargetName(sOutFName, sName), "", pSRef, bZ, bM, pInFC, Nothing, fieldDic)
            If pOut Is Nothing Then Return Nothing
            pIns = pOut.Insert(True)
            Dim pBuf As IFeatureBuffer = pOut.CreateFeatureBuffer
            pCur = pInFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                Dim pGeo As IGeometry = pF.ShapeCopy
                If pGeo IsNot Nothing Then pGeo.Project(pSRef)
                ET_InsertAsNewFeature(pIns, pBuf, pF, pGeo, -1, fieldDic, "", Nothing)
                pF = pCur.NextFeature
            Loop
            pIns.Flush()
            Return pOut
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_ReprojectFC", False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
            ArcGisHelpers.ET_ReleaseObject(pIns)
        End Try
    End Function

    ' Inserts pGeo with the attributes of pFeature mapped through fieldDic. nStatusField, sStatus
    ' and pExtra are not used.
    Public Sub ET_InsertAsNewFeature(ByVal pCursor As IFeatureCursor, ByVal pBuffer As IFeatureBuffer, ByVal pFeature As IFeature, ByVal pGeo As IGeometry, _
                                     ByVal nStatusField As Integer, ByVal fieldDic As Dictionary(Of String, String), ByVal sStatus As String, ByVal pExtra As Object)
        pBuffer.Shape = pGeo
        Dim pInFields As IFields = pFeature.Fields
        Dim pOutFields As IFields = pBuffer.Fields
        For i As Integer = 0 To pInFields.FieldCount - 1
            Dim pF As IField = pInFields.Field(i)
            If pF.Type = esriFieldType.esriFieldTypeOID OrElse pF.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
            If fieldDic Is Nothing OrElse Not fieldDic.ContainsKey(pF.Name) Then Continue For
            Dim iOut As Integer = pOutFields.FindField(fieldDic(pF.Name))
            If iOut >= 0 AndAlso pOutFields.Field(iOut).Editable Then pBuffer.Value(iOut) = pFeature.Value(i)
        Next
        pCursor.InsertFeature(pBuffer)
    End Sub

    ' Field names of an existing dBASE table of sOutFName, keyed by the index of the matching
    ' attribute field in pFields; bOverwrite tells whether such names were found.
    Friend Function ExistingDbfFieldNames(ByVal sOutFName As String, ByVal pFields As IFields, ByRef bOverwrite As Boolean) As Dictionary(Of Integer, String)
        Dim dicNames As New Dictionary(Of Integer, String)
        bOverwrite = False
        Try
            Dim sPath As String = WorkspaceTypeResolver.ET_PlainPath(sOutFName)
            If sPath = "" OrElse Not File.Exists(IO.Path.ChangeExtension(sPath, ".dbf")) Then Return dicNames
            Dim lstNames As New List(Of String)
            Using binReader As New BinaryReader(File.OpenRead(IO.Path.ChangeExtension(sPath, ".dbf")))
                binReader.BaseStream.Seek(32, SeekOrigin.Begin)
                Do
                    Dim arrRecord As Byte() = binReader.ReadBytes(32)
                    If arrRecord.Length < 32 OrElse arrRecord(0) = &HD Then Exit Do
                    lstNames.Add(Text.Encoding.ASCII.GetString(arrRecord, 0, 11).TrimEnd(ChrW(0), " "c))
                Loop
            End Using
            Dim iName As Integer = 0
            For i As Integer = 0 To pFields.FieldCount - 1
                Dim eType As esriFieldType = pFields.Field(i).Type
                If eType = esriFieldType.esriFieldTypeOID OrElse eType = esriFieldType.esriFieldTypeGeometry Then Continue For
                If iName >= lstNames.Count Then Exit For
                dicNames(i) = lstNames(iName)
                iName += 1
            Next
            bOverwrite = dicNames.Count > 0
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message, "gn", False)
        End Try
        Return dicNames
    End Function
#End Region

End Module
End Namespace
