' Output checks for the geoprocessing validation: each returns True when it could judge the text
' and sets the ByRef flag to its finding.
Imports System.IO
Imports ESRI.ArcGIS.Geodatabase

Namespace RasterTools
Partial Module FieldConverter

    ' Characters a dataset name may not hold: !@#$`"|/\?<>{}[]+~=:., and space.
    Private Const BadNameChars As String = "!@#$`""|/\?<>{}[]+~=:., '%^&*()-;"

    ' A dataset name (extension dropped) starting with a letter, free of the characters above.
    Friend Function ET_IsValidName(ByVal sName As String) As Boolean
        sName = Path.GetFileNameWithoutExtension(sName)
        If sName = "" OrElse Not Char.IsLetter(sName(0)) Then Return False
        Return sName.IndexOfAny(BadNameChars.ToCharArray()) < 0
    End Function

    Private Function DatasetNameOf(ByVal sPath As String, ByRef sName As String) As String
        Return WorkspaceTypeResolver.ET_WorkspaceOf(WorkspaceTypeResolver.ET_PlainPath(sPath), sName)
    End Function

    ' bValid: the output's dataset name is valid.
    Private Function NameCheck(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Dim sName As String = ""
        DatasetNameOf(sPath, sName)
        If sName = "" Then Return False
        bValid = ET_IsValidName(sName)
        Return True
    End Function
    Public Function CheckOutputName(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function CheckFileName(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function ValidateName(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function CheckValue(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function CheckFieldName(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function CheckPoFields(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    Public Function ET_Val(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return NameCheck(sPath, bValid)
    End Function
    ' False (and bIsAdded False) only for an invalid name.
    Public Function Fields_IsAlreadyInDETable(ByVal sPath As String, ByRef bIsAdded As Boolean) As Boolean
        bIsAdded = NameCheck(sPath, bIsAdded) AndAlso bIsAdded
        Return bIsAdded
    End Function

    ' bValid: the workspace of the output exists.
    Private Function WorkspaceCheck(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(sPath, sName)
        If sWs = "" Then Return False
        bValid = sWs.Equals("in_memory", StringComparison.OrdinalIgnoreCase) OrElse Directory.Exists(sWs) OrElse File.Exists(sWs)
        Return True
    End Function
    Public Function CheckOutputPath(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function
    Public Function ValidateOutputPath(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function
    Public Function ValidateWorkspace(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function
    Public Function CheckFieldPath(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function
    Public Function DoesFeatureClassExist(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function
    Public Function DoesLayerContainCandidateSnapshots(ByVal sPath As String, ByRef bValid As Boolean) As Boolean
        Return WorkspaceCheck(sPath, bValid)
    End Function

    ' bExists: the output dataset exists already.
    Public Function ET_FieldNameExists(ByVal sPath As String, ByRef bExists As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PlainPath(sPath) = "" Then Return False
        bExists = ET_DatasetExists(sPath)
        Return True
    End Function
    ' bOverWrite: the output can be written without replacing an existing dataset.
    Public Function TestFilenameOverWrite(ByVal sPath As String, ByRef bOverWrite As Boolean) As Boolean
        If Not ET_FieldNameExists(sPath, bOverWrite) Then Return False
        bOverWrite = Not bOverWrite
        Return True
    End Function
    ' bHasPath: the name carries a workspace.
    Public Function ET_CreateFileName(ByVal sPath As String, ByRef bHasPath As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PlainPath(sPath) = "" Then Return False
        bHasPath = WorkspaceTypeResolver.ET_PathKind(sPath) <> WorkspaceTypeResolver.KindNone
        Return True
    End Function
    ' bInFileGdb: the output lies in a file geodatabase.
    Public Function CheckForDimensionInString(ByVal sPath As String, ByRef bInFileGdb As Boolean) As Boolean
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(sPath, sName)
        If sWs = "" Then Return False
        bInFileGdb = Path.GetExtension(sWs).Equals(".gdb", StringComparison.OrdinalIgnoreCase)
        Return True
    End Function
    ' Judged for geodatabase outputs only: bEnterprise tells an .sde connection.
    Public Function TryGetIsEnterpriseGDB(ByVal sPath As String, ByRef bEnterprise As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PathKind(WorkspaceTypeResolver.ET_PlainPath(sPath)) <> WorkspaceTypeResolver.KindGdb Then Return False
        Dim sName As String = ""
        bEnterprise = Path.GetExtension(DatasetNameOf(sPath, sName)).Equals(".sde", StringComparison.OrdinalIgnoreCase)
        Return True
    End Function

    ' Judged for an existing output only: bZ tells whether it stores Z values.
    Public Function FCHasZ(ByVal sPath As String, ByRef bZ As Boolean) As Boolean
        Dim pFC As IFeatureClass = ET_OpenFeatureClass(sPath)
        If pFC Is Nothing Then Return False
        bZ = ArcGisHelpers.ET_FCHasZ(pFC)
        Return True
    End Function
    Public Function Shapefile_TryGetHasZ(ByVal sPath As String, ByRef bZ As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PathKind(WorkspaceTypeResolver.ET_PlainPath(sPath)) <> WorkspaceTypeResolver.KindFolder Then Return False
        Return FCHasZ(sPath, bZ)
    End Function
    ' Judged for an existing output only: bOK tells it has at most 35 fields (the extra-fields list).
    Public Function ET_GetExtraFieldsNumber(ByVal sPath As String, ByRef bOK As Boolean) As Boolean
        Dim pFC As IFeatureClass = ET_OpenFeatureClass(sPath)
        If pFC Is Nothing Then Return False
        bOK = pFC.Fields.FieldCount <= 35
        Return True
    End Function
    ' Judged for an existing output only: bDisplay is False when the output is locked (a lock file
    ' in its geodatabase, or a shapefile that cannot be opened for writing).
    Public Function ValidateOutputMessage(ByVal sPath As String, ByRef bDisplay As Boolean) As Boolean
        If Not ET_DatasetExists(sPath) Then Return False
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(sPath, sName)
        bDisplay = True
        Try
            If Directory.Exists(sWs) AndAlso Path.GetExtension(sWs).Equals(".gdb", StringComparison.OrdinalIgnoreCase) Then
                bDisplay = Directory.GetFiles(sWs, "*.lock").Length = 0
            Else
                Using pStream As New FileStream(Path.Combine(sWs, Path.GetFileNameWithoutExtension(sName) & ".shp"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
            End If
        Catch
            bDisplay = False
        End Try
        Return True
    End Function

End Module
End Namespace
