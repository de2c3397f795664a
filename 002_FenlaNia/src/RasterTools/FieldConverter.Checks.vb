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

    Private Function DatasetNameOf(ByVal s As String, ByRef sName As String) As String
        Return WorkspaceTypeResolver.ET_WorkspaceOf(WorkspaceTypeResolver.ET_PlainPath(s), sName)
    End Function

    ' bValid: the output's dataset name is valid.
    Private Function NameCheck(ByVal s As String, ByRef bValid As Boolean) As Boolean
        Dim sName As String = ""
        DatasetNameOf(s, sName)
        If sName = "" Then Return False
        bValid = ET_IsValidName(sName)
        Return True
    End Function
    Public Function CheckOutputName(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function CheckFileName(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function ValidateName(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function gc(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function CheckValue(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function CheckFieldName(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function CheckPoFields(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    Public Function ET_Val(ByVal s As String, ByRef b As Boolean) As Boolean
        Return NameCheck(s, b)
    End Function
    ' False (and bIsAdded False) only for an invalid name.
    Public Function Fields_IsAlreadyInDETable(ByVal s As String, ByRef b As Boolean) As Boolean
        b = NameCheck(s, b) AndAlso b
        Return b
    End Function

    ' bValid: the workspace of the output exists.
    Private Function WorkspaceCheck(ByVal s As String, ByRef bValid As Boolean) As Boolean
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(s, sName)
        If sWs = "" Then Return False
        bValid = sWs.Equals("in_memory", StringComparison.OrdinalIgnoreCase) OrElse Directory.Exists(sWs) OrElse File.Exists(sWs)
        Return True
    End Function
    Public Function CheckOutputPath(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function
    Public Function ValidateOutputPath(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function
    Public Function ValidateWorkspace(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function
    Public Function CheckFieldPath(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function
    Public Function DoesFeatureClassExist(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function
    Public Function DoesLayerContainCandidateSnapshots(ByVal s As String, ByRef b As Boolean) As Boolean
        Return WorkspaceCheck(s, b)
    End Function

    ' bExists: the output dataset exists already.
    Public Function ET_FieldNameExists(ByVal s As String, ByRef b As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PlainPath(s) = "" Then Return False
        b = ET_DatasetExists(s)
        Return True
    End Function
    ' bOverWrite: the output can be written without replacing an existing dataset.
    Public Function TestFilenameOverWrite(ByVal s As String, ByRef b As Boolean) As Boolean
        If Not ET_FieldNameExists(s, b) Then Return False
        b = Not b
        Return True
    End Function
    ' bHasPath: the name carries a workspace.
    Public Function ET_CreateFileName(ByVal s As String, ByRef b As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PlainPath(s) = "" Then Return False
        b = WorkspaceTypeResolver.ET_PathKind(s) <> WorkspaceTypeResolver.KindNone
        Return True
    End Function
    ' bInFileGdb: the output lies in a file geodatabase.
    Public Function CheckForDimensionInString(ByVal s As String, ByRef b As Boolean) As Boolean
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(s, sName)
        If sWs = "" Then Return False
        b = Path.GetExtension(sWs).Equals(".gdb", StringComparison.OrdinalIgnoreCase)
        Return True
    End Function
    ' Judged for geodatabase outputs only: bEnterprise tells an .sde connection.
    Public Function TryGetIsEnterpriseGDB(ByVal s As String, ByRef b As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PathKind(WorkspaceTypeResolver.ET_PlainPath(s)) <> WorkspaceTypeResolver.KindGdb Then Return False
        Dim sName As String = ""
        b = Path.GetExtension(DatasetNameOf(s, sName)).Equals(".sde", StringComparison.OrdinalIgnoreCase)
        Return True
    End Function

    ' Judged for an existing output only: bZ tells whether it stores Z values.
    Public Function FCHasZ(ByVal s As String, ByRef b As Boolean) As Boolean
        Dim pFC As IFeatureClass = ET_OpenFeatureClass(s)
        If pFC Is Nothing Then Return False
        b = ArcGisHelpers.ET_FCHasZ(pFC)
        Return True
    End Function
    Public Function Shapefile_TryGetHasZ(ByVal s As String, ByRef b As Boolean) As Boolean
        If WorkspaceTypeResolver.ET_PathKind(WorkspaceTypeResolver.ET_PlainPath(s)) <> WorkspaceTypeResolver.KindFolder Then Return False
        Return FCHasZ(s, b)
    End Function
    ' Judged for an existing output only: bOK tells it has at most 35 fields (the extra-fields list).
    Public Function ET_GetExtraFieldsNumber(ByVal s As String, ByRef b As Boolean) As Boolean
        Dim pFC As IFeatureClass = ET_OpenFeatureClass(s)
        If pFC Is Nothing Then Return False
        b = pFC.Fields.FieldCount <= 35
        Return True
    End Function
    ' Judged for an existing output only: bDisplay is False when the output is locked (a lock file
    ' in its geodatabase, or a shapefile that cannot be opened for writing).
    Public Function ValidateOutputMessage(ByVal s As String, ByRef b As Boolean) As Boolean
        If Not ET_DatasetExists(s) Then Return False
        Dim sName As String = ""
        Dim sWs As String = DatasetNameOf(s, sName)
        b = True
        Try
            If Directory.Exists(sWs) AndAlso Path.GetExtension(sWs).Equals(".gdb", StringComparison.OrdinalIgnoreCase) Then
                b = Directory.GetFiles(sWs, "*.lock").Length = 0
            Else
                Using fs As New FileStream(Path.Combine(sWs, Path.GetFileNameWithoutExtension(sName) & ".shp"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
            End If
        Catch
            b = False
        End Try
        Return True
    End Function

End Module
End Namespace
