' Path, name and workspace-kind helpers for the geoprocessing validation and the output writers.
Imports System.IO
Imports System.Text
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia

Namespace RasterTools
Partial Module WorkspaceTypeResolver

#Region "Path parts"
    ' Workspace kinds returned by ET_PathKind.
    Friend Const KindNone As Integer = 0, KindFolder As Integer = 1, KindGdb As Integer = 2, KindMemory As Integer = 3
    Private ReadOnly GdbExtensions As String() = {".gdb", ".mdb", ".sde"}
    Private ReadOnly PackageExtensions As String() = {".lpk", ".lpkx", ".mpk", ".mpkx", ".gpk", ".gpkx", ".ppkx", ".zip"}

    Private Function SepIndex(ByVal s As String) As Integer
        Return Math.Max(s.LastIndexOf("\"c), s.LastIndexOf("/"c))
    End Function

    ' Text before the last separator; "C:\x.shp" gives "C:\".
    Friend Function ET_DirPart(ByVal s As String) As String
        s = ET_Unquote(s)
        Dim i As Integer = SepIndex(s)
        If i < 0 Then Return ""
        If i = 0 OrElse s(i - 1) = ":"c Then Return s.Substring(0, i + 1)
        Return s.Substring(0, i)
    End Function

    Friend Function ET_NamePart(ByVal s As String) As String
        s = ET_Unquote(s)
        Return s.Substring(SepIndex(s) + 1)
    End Function

    Friend Function ET_NameNoExt(ByVal s As String) As String
        Return Path.GetFileNameWithoutExtension(ET_NamePart(s))
    End Function

    Private Function IsGdbSegment(ByVal seg As String) As Boolean
        Return GdbExtensions.Contains(Path.GetExtension(seg).ToLowerInvariant())
    End Function

    ' Splits a dataset path into its workspace and dataset name:
    ' C:\d\w.gdb\fd\roads -> C:\d\w.gdb + roads; C:\d\roads.shp -> C:\d + roads.shp; in_memory\x -> in_memory + x.
    Friend Function ET_WorkspaceOf(ByVal sPath As String, ByRef sName As String) As String
        Dim s As String = ET_Unquote(sPath)
        sName = ""
        If s = "" Then Return ""
        Dim parts As String() = s.Split("\"c, "/"c)
        If parts(0).Equals("in_memory", StringComparison.OrdinalIgnoreCase) Then
            If parts.Length > 1 Then sName = parts(parts.Length - 1)
            Return parts(0)
        End If
        For i As Integer = 0 To parts.Length - 1
            If IsGdbSegment(parts(i)) Then
                If i < parts.Length - 1 Then sName = parts(parts.Length - 1)
                Return s.Substring(0, String.Join("\", parts, 0, i + 1).Length)
            End If
        Next
        sName = ET_NamePart(s)
        Return ET_DirPart(s)
    End Function

    ' KindFolder for a shapefile or folder dataset, KindGdb inside a geodatabase, KindMemory for
    ' in_memory, KindNone when the text has no workspace part or no dataset name.
    Friend Function ET_PathKind(ByVal sPath As String) As Integer
        Dim sName As String = ""
        Dim ws As String = ET_WorkspaceOf(sPath, sName)
        If ws = "" OrElse sName = "" Then Return KindNone
        If ws.Equals("in_memory", StringComparison.OrdinalIgnoreCase) Then Return KindMemory
        Return If(IsGdbSegment(ET_NamePart(ws)), KindGdb, KindFolder)
    End Function

    ' The resource tokens the validation code compares with: 2614 for folder (shapefile) output,
    ' 2724 for geodatabase output.
    Friend Function ET_KindToken(ByVal sPath As String) As String
        Select Case ET_PathKind(sPath)
            Case KindFolder : Return EmbeddedResources.GetString(2614)
            Case KindGdb, KindMemory : Return EmbeddedResources.GetString(2724)
            Case Else : Return ""
        End Select
    End Function
#End Region

#Region "Text cleaning"
    ' Trims and drops double quotes and enclosing single quotes.
    Friend Function ET_Unquote(ByVal s As String) As String
        If s Is Nothing Then Return ""
        s = s.Replace("""", "").Trim()
        If s.Length > 1 AndAlso s.StartsWith("'") AndAlso s.EndsWith("'") Then s = s.Substring(1, s.Length - 2).Trim()
        Return s
    End Function

    ' A layer list such as <layers><Layer name="roads" ...> gives the name of its first layer.
    Private Function LayerFromXml(ByVal s As String) As String
        Dim i As Integer = s.IndexOf("name=", StringComparison.OrdinalIgnoreCase)
        If Not s.StartsWith("<") OrElse i < 0 Then Return s
        Dim rest As String = s.Substring(i + 5)
        If rest.StartsWith("""") OrElse rest.StartsWith("'") Then
            Dim j As Integer = rest.IndexOf(rest(0), 1)
            Return If(j < 0, rest.Substring(1), rest.Substring(1, j - 1))
        End If
        Dim k As Integer = rest.IndexOfAny({" "c, "/"c, ">"c})
        Return If(k < 0, rest, rest.Substring(0, k))
    End Function

    ' Data source of the focus-map layer with this name, or "" when there is none.
    Friend Function ET_MapLayerPath(ByVal sLayer As String) As String
        Try
            Dim pRL As IRasterLayer = LayerQueries.ET_GetRasterLayer(sLayer)
            If pRL IsNot Nothing Then Return pRL.FilePath
            Dim pDS As IDataset = Nothing
            Dim pTL As ITinLayer = LayerQueries.ET_GetTinLayer(sLayer)
            If pTL IsNot Nothing Then
                pDS = CType(pTL.Dataset, IDataset)
            Else
                Dim pFL As IFeatureLayer = LayerQueries.ET_getLayer(sLayer)
                If pFL IsNot Nothing AndAlso pFL.FeatureClass IsNot Nothing Then pDS = CType(pFL.FeatureClass, IDataset)
            End If
            If pDS Is Nothing Then Return ""
            Return Path.Combine(pDS.Workspace.PathName, pDS.Name)
        Catch
            Return ""
        End Try
    End Function

    ' The plain dataset text behind a validation value: unquoted, first layer of a layer list, and a
    ' bare map-layer name replaced by that layer's data source.
    Friend Function ET_PlainPath(ByVal s As String) As String
        s = ET_Unquote(LayerFromXml(If(s, "").Trim()))
        If s <> "" AndAlso SepIndex(s) < 0 AndAlso ElevationTools.MxApplication IsNot Nothing Then
            Dim p As String = ET_MapLayerPath(s)
            If p <> "" Then Return p
        End If
        Return s
    End Function

    Private Function FirstValue(ByVal s As String, ByVal sSep As String) As String
        If String.IsNullOrEmpty(sSep) Then Return ET_PlainPath(s)
        For Each v As String In s.Split({sSep}, StringSplitOptions.RemoveEmptyEntries)
            If v.Trim() <> "" Then Return ET_PlainPath(v)
        Next
        Return ""
    End Function

    Private Function Without(ByVal s As String, ByVal sMarker As String) As String
        If Not String.IsNullOrEmpty(sMarker) Then s = s.Replace(sMarker, "")
        Return ET_PlainPath(s)
    End Function

    ' Collapses doubled backslashes, keeping the leading pair of a UNC path.
    Private Function SingleBackslashes(ByVal s As String) As String
        Dim lead As String = If(s.StartsWith("\\"), "\\", "")
        s = s.Substring(lead.Length)
        While s.Contains("\\")
            s = s.Replace("\\", "\")
        End While
        Return ET_PlainPath(lead & s)
    End Function

    ' Folds accented and other non-ASCII letters to ASCII.
    Private Function ToAscii(ByVal s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In ET_PlainPath(s).Normalize(NormalizationForm.FormD)
            If Globalization.CharUnicodeInfo.GetUnicodeCategory(c) = Globalization.UnicodeCategory.NonSpacingMark Then Continue For
            sb.Append(If(AscW(c) < 128, c, "_"c))
        Next
        Return sb.ToString()
    End Function

    Public Function AddQuotesToString(ByVal s As String) As String
        s = ET_Unquote(s)
        Return """" & s & """"
    End Function
    Public Function ETI_AddDoubleQuotes(ByVal s As String) As String
        Return AddQuotesToString(s)
    End Function

    Public Function RemoveQuotes(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function RemoveQuotesSB(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function RemoveQuoteCharacters(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function unQoute(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ETG_TrimStringValue(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ReplaceBadPathChars(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ReplaceApostrophes(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("'", ""))
    End Function
    Public Function ETS_CleanString(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("'", ""))
    End Function

    Private Function SepOf(ByVal s As String) As Char
        Return If(s.Contains("\"), "\"c, "/"c)
    End Function

    ' Trims the blanks around every part of the path.
    Public Function ETS_RemoveSpaces(ByVal s As String) As String
        s = ET_Unquote(s)
        Return ET_PlainPath(String.Join(SepOf(s), s.Split(SepOf(s)).Select(Function(p) p.Trim()).ToArray()))
    End Function

    ' Resolves "." and ".." parts of the path.
    Public Function ET_RemoveDots(ByVal s As String) As String
        s = ET_PlainPath(s)
        Dim parts As New List(Of String)
        For Each p As String In s.Split(SepOf(s))
            If p = "." Then Continue For
            If p = ".." AndAlso parts.Count > 1 Then parts.RemoveAt(parts.Count - 1) : Continue For
            parts.Add(p)
        Next
        Return String.Join(SepOf(s), parts)
    End Function

    Public Function fsReplaceDoubleBackSlashes(ByVal s As String) As String
        Return SingleBackslashes(s)
    End Function
    Public Function StringReplace(ByVal s As String) As String
        Return SingleBackslashes(s)
    End Function

    Public Function ET_TranslateSepCharToSystemSepChar(ByVal s As String) As String
        Return ET_PlainPath(s).Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar)
    End Function

    ' Multi-value texts keep their first value.
    Public Function ETT_ReplaceSeparators(ByVal s As String) As String
        Return FirstValue(s, ";")
    End Function
    Public Function CleanIncomingVariableName(ByVal s As String) As String
        Return FirstValue(s, ";")
    End Function
    Public Function FixMultiLayerInput(ByVal s As String) As String
        Return FirstValue(s, ETS_Constants.MultiValueSeparator)
    End Function
    ' "path|layer" keeps the path.
    Public Function sDropGPLayerName(ByVal s As String) As String
        Dim i As Integer = s.IndexOf("|"c)
        Return ET_PlainPath(If(i < 0, s, s.Substring(0, i)))
    End Function

    ' Drops the angle brackets around a name such as <roads>.
    Public Function ETG_RemoveVariableBrackets(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("<", "").Replace(">", ""))
    End Function
    Public Function GetPathFromFullName(ByVal s As String) As String
        Return ETG_RemoveVariableBrackets(s)
    End Function

    Public Function ET_DecodeHTML(ByVal s As String) As String
        s = ET_Unquote(s)
        Dim u As Uri = Nothing
        If s.StartsWith("file:", StringComparison.OrdinalIgnoreCase) AndAlso Uri.TryCreate(s, UriKind.Absolute, u) Then Return u.LocalPath
        Return ET_PlainPath(Uri.UnescapeDataString(s))
    End Function

    Public Function ET_cString_Scrub(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("$", ""))
    End Function

    ' $(Workspace) is the current directory of the process.
    Public Function GPT_ReplaceWorkspace(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("$(Workspace)", Environment.CurrentDirectory))
    End Function

    Public Function ET_ReplaceEnvSettings(ByVal s As String) As String
        Return ET_PlainPath(Environment.ExpandEnvironmentVariables(s))
    End Function

    Public Function RemoveTempWorkspaceFolder(ByVal s As String) As String
        Return ET_PlainPath(s.Replace("\d_ArcIGDBWoTM\", "\"))
    End Function

    Public Function ET_GP_RemoveStateMarkerFromString(ByVal s As String) As String
        Return Without(s, basET_Const.ET_GP_AppStateMarker)
    End Function
    Public Function pv_removeUseThisString(ByVal s As String) As String
        Return Without(s, ET.ResourceManager.GetString("GPFunction_String_usethisstring"))
    End Function
    Public Function StripETColumnNames(ByVal s As String) As String
        Return Without(s, ETS_Res_Strings.ResString_AssemblyName)
    End Function
    Public Function ReplaceFunctionName(ByVal s As String) As String
        Return Without(s, My.Resources.ETS_ReplaceStringWithFunctionName)
    End Function
    Public Function Get_A_Valid_Filename(ByVal s As String) As String
        Return Without(s, ET_GPUtilities.Get_A_Path_For_Validation_Process)
    End Function
    Public Function getCleanGPLayerName(ByVal s As String) As String
        Return Without(s, MyConst.ETG_RIGHT_TICK)
    End Function

    Public Function GetLongFileName(ByVal s As String) As String
        s = ET_PlainPath(s)
        Try
            If File.Exists(s) Then Return New FileInfo(s).FullName
            If Directory.Exists(s) Then Return New DirectoryInfo(s).FullName
        Catch
        End Try
        Return s
    End Function

    ' Path without the extension of its last part.
    Public Function ET_RemovePathExtension(ByVal s As String) As String
        s = ET_PlainPath(s)
        Dim sExt As String = Path.GetExtension(ET_NamePart(s))
        Return If(sExt = "", s, s.Substring(0, s.Length - sExt.Length))
    End Function
    Public Function ET_ReplaceDotShp(ByVal s As String) As String
        Return ET_PlainPath(Replace(s, ".shp", "", , , CompareMethod.Text))
    End Function

    ' Drops a driver prefix such as "OGR:" (a drive letter is kept).
    Public Function StripDriverPrefix(ByVal s As String) As String
        s = ET_Unquote(s)
        Dim i As Integer = s.IndexOf(":"c)
        If i > 1 AndAlso SepIndex(s.Substring(0, i)) < 0 Then s = s.Substring(i + 1)
        Return ET_PlainPath(s)
    End Function
    Public Function StripLayerPrefix(ByVal s As String) As String
        Return StripDriverPrefix(s)
    End Function

    Public Function SubstituteUnicodeCharacters(ByVal s As String) As String
        Return ToAscii(s)
    End Function
    Public Function ConvertUnicodeToAscii(ByVal s As String) As String
        Return ToAscii(s)
    End Function

    Public Function ETG_DeleteInMemoryPath(ByVal s As String) As String
        s = ET_PlainPath(s)
        If s.StartsWith("in_memory\", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(10)
        Return s
    End Function

    ' A bare layer name becomes the full path of the map layer's data.
    Public Function MakeFileNameComplete(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function

    ' The name part the folder-free text stands for.
    Public Function ETG_CutPath(ByVal s As String) As String
        Return ET_NamePart(ET_PlainPath(s))
    End Function
    Public Function ExtractLayerNameFromDataSource(ByVal s As String) As String
        Return ET_NamePart(ET_PlainPath(s))
    End Function
    Public Function StripToLayerName(ByVal s As String) As String
        Return ET_NamePart(ET_PlainPath(s))
    End Function

    ' The remaining cleaners reduce a validation value to its plain dataset path.
    Public Function CleanPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function CleanString(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function CleanUpNameString(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function CleanFileName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function CleanDirectoryName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function DecodePath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function DESQLPathName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ProcessPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function RepairPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ResolvePath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ResolveLayerPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ResolveInMemoryPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function GetLayerSource(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function prFCFromLayer(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function GetValuePathFromLayername(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function SplitFileName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_CheckDelimitedPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_CheckforNameAddFullPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_Left(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_RemoveAllSolidusSettings(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_RemoveAllowableH(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ETS_CleanName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ETS_ConvertInputString(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_CleanName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_ReplaceValueTableChars(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function GetFileNameFromGPPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function GetFNfromPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ap_ParseDataset(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function Utils_StripGDB(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ShapeFileName(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function sv(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_GetWsString(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_GetPathFromESRISerialized(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ET_TrimScratchInfo(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function ETG_RemoveMemTagFromPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function FS_CheckGPUnits(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
    Public Function GPGetDBPath(ByVal s As String) As String
        Return ET_PlainPath(s)
    End Function
#End Region

#Region "Names and workspace kinds"
    ' Directory or workspace parts; "" when the text has none.
    Public Function ET_GetPathNameOnly(ByVal s As String) As String
        Return ET_DirPart(ET_PlainPath(s))
    End Function
    Public Function GetDirectoryFromFileName(ByVal s As String) As String
        Return ET_DirPart(ET_PlainPath(s))
    End Function
    Public Function GetPathNameFromString(ByVal s As String) As String
        Return ET_DirPart(ET_PlainPath(s))
    End Function
    Public Function GetWorkspacePath(ByVal s As String) As String
        Dim sName As String = ""
        Dim ws As String = ET_WorkspaceOf(s, sName)
        Return If(sName = "", "", ws)
    End Function
    Public Function ET_GetWorkspacePath(ByVal s As String) As String
        Return GetWorkspacePath(s)
    End Function

    ' Dataset names (without folder); "" when the text has no workspace part.
    Private Function DatasetName(ByVal s As String) As String
        Dim sName As String = ""
        ET_WorkspaceOf(ET_PlainPath(s), sName)
        Return sName
    End Function
    Public Function ET_GetLayerName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ET_ExtractFeatClassFromPath(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ET_ExtractLayer(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ET_SplitPath(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ET_StripName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ETT_GetName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function ETG_StripPath(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function FullFileName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function GetObjectFromInput(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function GetOutputName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function GetShapefileName(ByVal s As String) As String
        Return DatasetName(s)
    End Function
    Public Function GetClassNameOnly(ByVal s As String) As String
        Return Path.GetFileNameWithoutExtension(DatasetName(s))
    End Function

    ' The field mode of a CutFill output by its workspace: ETMeanField (shapefile fields) for a
    ' folder, ETField (geodatabase fields) for a geodatabase.
    Public Function ET_ParseFieldNameFromString(ByVal s As String) As String
        Select Case ET_PathKind(ET_PlainPath(s))
            Case KindFolder
                Return ETMeanField
            Case KindGdb, KindMemory
                Return ETField
        End Select
        Return ""
    End Function

    ' The output-field mode of the output's workspace: OutputFields2 for a folder, OutputFields3 for a geodatabase.
    Public Function ReplaceForValidCharMultiCultureString8(ByVal s As String) As String
        Select Case ET_PathKind(ET_PlainPath(s))
            Case KindFolder : Return FenlaNia.ETS_Res_Strings.ResString_OF_OutputFields2
            Case KindGdb, KindMemory : Return FenlaNia.ETS_Res_Strings.ResString_OF_OutputFields3
            Case Else : Return ""
        End Select
    End Function

    ' Workspace-kind tokens (see ET_KindToken).
    Public Function GetWorkspaceType(ByVal s As String) As String
        Return ET_KindToken(ET_PlainPath(s))
    End Function
    Public Function GetOutputTypeName(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function ET_TestOutputWorkspaceType(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function getWorkspaceName(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function GetNameString(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function Utils_GetNameOfFieldName(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function StripDatasetName(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function GetFeatureNameFromPath(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function sGetFileNameNoExtension(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function GetOutFieldPath(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function GetFieldLayerType(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function GetFieldType(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function CheckForFullPathSource(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function CheckFilename(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function st(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function ET_TurnSeparator(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function ET_SplitGDBFCName(ByVal s As String) As String
        Return If(ET_PathKind(s) = KindMemory, "in_memory", GetWorkspaceType(s))
    End Function
    Public Function ETG_GetShortName(ByVal s As String) As String
        Select Case ET_PathKind(ET_PlainPath(s))
            Case KindFolder : Return "*.shp"
            Case KindGdb : Return "*.GDB"
            Case Else : Return ""
        End Select
    End Function
    Public Function ETG_GetWorkspace(ByVal s As String) As String
        Select Case ET_PathKind(ET_PlainPath(s))
            Case KindFolder : Return "Shapefile"
            Case KindGdb, KindMemory : Return "Feature Class"
            Case Else : Return ""
        End Select
    End Function
    ' Tokens of GetOutputType and ET_GetDataSourceType for shapefile output.
    Friend Const ETC_ShapeFileExtension As String = ".shp"
    Friend Const cETShapeFile As String = "ShapeFile"
    ' ETC_ShapeFileExtension for folder output, the workspace token otherwise.
    Public Function GetOutputType(ByVal s As String) As String
        Return If(ET_PathKind(s) = KindFolder, ETC_ShapeFileExtension, GetWorkspaceType(s))
    End Function
    ' The workspace-kind token of an output path (see ET_KindToken).
    Public Function ET_GetWorkspaceType(ByVal s As String) As String
        Return GetWorkspaceType(s)
    End Function
    Public Function ET_GetDataSourceType(ByVal s As String) As String
        Return If(ET_PathKind(s) = KindFolder, cETShapeFile, "Geodatabase")
    End Function
    Public Function ET_GetDataSourceType(ByVal pFC As IFeatureClass) As String
        Dim pDS As IDataset = CType(pFC, IDataset)
        Return If(pDS.Workspace.Type = esriWorkspaceType.esriFileSystemWorkspace, cETShapeFile, "Geodatabase")
    End Function

    ' FC_FULLNAME for a name with a workspace part, FC_SHORTNAME for a bare name.
    Public Function FixOneFileName(ByVal s As String) As String
        s = ET_PlainPath(s)
        If s = "" Then Return ""
        Return If(ET_PathKind(s) = KindNone, ET_File.FC_SHORTNAME, ET_File.FC_FULLNAME)
    End Function

    ' IntinExtraOutputFields when the output already exists with more than 20 fields,
    ' IntinOutputFields for any other output with a workspace.
    Public Function ET_GetFCString(ByVal s As String) As String
        s = ET_PlainPath(s)
        If ET_PathKind(s) = KindNone Then Return ""
        Dim pFC As IFeatureClass = FieldConverter.ET_OpenFeatureClass(s)
        If pFC IsNot Nothing AndAlso pFC.Fields.FieldCount > 20 Then Return ETSfenlaNiaExtension.ETConstants.IntinExtraOutputFields
        Return ETSfenlaNiaExtension.ETConstants.IntinOutputFields
    End Function

    ' Output name with a valid dataset name for its workspace; folders get ".shp".
    Public Function ET_ValidateOutputFilename(ByVal s As String) As String
        s = ET_PlainPath(s)
        Dim sName As String = ""
        Dim ws As String = ET_WorkspaceOf(s, sName)
        If sName = "" Then Return s
        Dim sBase As String = New String(Path.GetFileNameWithoutExtension(sName).Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c, c, "_"c)).ToArray())
        If ET_PathKind(s) = KindFolder Then sBase &= ".shp"
        Return Path.Combine(ws, sBase)
    End Function

    ' True when a part of the path is a package file or its extraction folder.
    Friend Function ET_IsInPackage(ByVal s As String) As Boolean
        Return ET_Unquote(s).Split("\"c, "/"c).Any(Function(p) PackageExtensions.Contains(Path.GetExtension(p).ToLowerInvariant()))
    End Function
#End Region

End Module
End Namespace
