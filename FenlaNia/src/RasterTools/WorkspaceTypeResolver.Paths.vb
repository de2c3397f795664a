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

    Private Function SepIndex(ByVal sPath As String) As Integer
        Return Math.Max(sPath.LastIndexOf("\"c), sPath.LastIndexOf("/"c))
    End Function

    ' Text before the last separator; "C:\x.shp" gives "C:\".
    Friend Function ET_DirPart(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Dim iSep As Integer = SepIndex(sPath)
        If iSep < 0 Then Return ""
        If iSep = 0 OrElse sPath(iSep - 1) = ":"c Then Return sPath.Substring(0, iSep + 1)
        Return sPath.Substring(0, iSep)
    End Function

    Friend Function ET_NamePart(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Return sPath.Substring(SepIndex(sPath) + 1)
    End Function

    Friend Function ET_NameNoExt(ByVal sPath As String) As String
        Return Path.GetFileNameWithoutExtension(ET_NamePart(sPath))
    End Function

    Private Function IsGdbSegment(ByVal sSegment As String) As Boolean
        Return Array.IndexOf(GdbExtensions, Path.GetExtension(sSegment).ToLowerInvariant()) >= 0
    End Function

    ' Splits a dataset path into its workspace and dataset name:
    ' C:\d\w.gdb\fd\roads -> C:\d\w.gdb + roads; C:\d\roads.shp -> C:\d + roads.shp; in_memory\x -> in_memory + x.
    Friend Function ET_WorkspaceOf(ByVal sPath As String, ByRef sName As String) As String
        Dim sText As String = ET_Unquote(sPath)
        sName = ""
        If sText = "" Then Return ""
        Dim sParts As String() = sText.Split("\"c, "/"c)
        If sParts(0).Equals("in_memory", StringComparison.OrdinalIgnoreCase) Then
            If sParts.Length > 1 Then sName = sParts(sParts.Length - 1)
            Return sParts(0)
        End If
        For i As Integer = 0 To sParts.Length - 1
            If IsGdbSegment(sParts(i)) Then
                If i < sParts.Length - 1 Then sName = sParts(sParts.Length - 1)
                Return sText.Substring(0, String.Join("\", sParts, 0, i + 1).Length)
            End If
        Next
        sName = ET_NamePart(sText)
        Return ET_DirPart(sText)
    End Function

    ' KindFolder for a shapefile or folder dataset, KindGdb inside a geodatabase, KindMemory for
    ' in_memory, KindNone when the text has no workspace part or no dataset name.
    Friend Function ET_PathKind(ByVal sPath As String) As Integer
        Dim sName As String = ""
        Dim sWs As String = ET_WorkspaceOf(sPath, sName)
        If sWs = "" OrElse sName = "" Then Return KindNone
        If sWs.Equals("in_memory", StringComparison.OrdinalIgnoreCase) Then Return KindMemory
        If IsGdbSegment(ET_NamePart(sWs)) Then
            Return KindGdb
        Else
            Return KindFolder
        End If
    End Function

    ' The resource tokens the validation code compares with: 2614 for folder (shapefile) output,
    ' 2724 for geodatabase output.
    Friend Function ET_KindToken(ByVal sPath As String) As String
        Select Case ET_PathKind(sPath)
            Case KindFolder
                Return EmbeddedResources.GetString(2614)
            Case KindGdb, KindMemory
                Return EmbeddedResources.GetString(2724)
            Case Else
                Return ""
        End Select
    End Function
#End Region

#Region "Text cleaning"
    ' Trims and drops double quotes and enclosing single quotes.
    Friend Function ET_Unquote(ByVal sPath As String) As String
        If sPath Is Nothing Then Return ""
        sPath = sPath.Replace("""", "").Trim()
        If sPath.Length > 1 AndAlso sPath.StartsWith("'") AndAlso sPath.EndsWith("'") Then sPath = sPath.Substring(1, sPath.Length - 2).Trim()
        Return sPath
    End Function

    ' A layer list such as <layers><Layer name="roads" ...> gives the name of its first layer.
    Private Function LayerFromXml(ByVal sPath As String) As String
        Dim iName As Integer = sPath.IndexOf("name=", StringComparison.OrdinalIgnoreCase)
        If Not sPath.StartsWith("<") OrElse iName < 0 Then Return sPath
        Dim sRest As String = sPath.Substring(iName + 5)
        If sRest.StartsWith("""") OrElse sRest.StartsWith("'") Then
            Dim iQuote As Integer = sRest.IndexOf(sRest(0), 1)
            If iQuote < 0 Then
                Return sRest.Substring(1)
            Else
                Return sRest.Substring(1, iQuote - 1)
            End If
        End If
        Dim iEnd As Integer = sRest.IndexOfAny({" "c, "/"c, ">"c})
        If iEnd < 0 Then
            Return sRest
        Else
            Return sRest.Substring(0, iEnd)
        End If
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
    Friend Function ET_PlainPath(ByVal sPath As String) As String
        If sPath Is Nothing Then
            sPath = ""
        End If
        sPath = ET_Unquote(LayerFromXml(sPath.Trim()))
        If sPath <> "" AndAlso SepIndex(sPath) < 0 AndAlso ElevationTools.MxApplication IsNot Nothing Then
            Dim sLayerPath As String = ET_MapLayerPath(sPath)
            If sLayerPath <> "" Then Return sLayerPath
        End If
        Return sPath
    End Function

    Private Function FirstValue(ByVal sPath As String, ByVal sSep As String) As String
        If String.IsNullOrEmpty(sSep) Then Return ET_PlainPath(sPath)
        For Each sValue As String In sPath.Split({sSep}, StringSplitOptions.RemoveEmptyEntries)
            If sValue.Trim() <> "" Then Return ET_PlainPath(sValue)
        Next
        Return ""
    End Function

    Private Function Without(ByVal sPath As String, ByVal sMarker As String) As String
        If Not String.IsNullOrEmpty(sMarker) Then sPath = sPath.Replace(sMarker, "")
        Return ET_PlainPath(sPath)
    End Function

    ' Collapses doubled backslashes, keeping the leading pair of a UNC path.
    Private Function SingleBackslashes(ByVal sPath As String) As String
        Dim sLead As String
        If sPath.StartsWith("\\") Then
            sLead = "\\"
        Else
            sLead = ""
        End If
        sPath = sPath.Substring(sLead.Length)
        While sPath.Contains("\\")
            sPath = sPath.Replace("\\", "\")
        End While
        Return ET_PlainPath(sLead & sPath)
    End Function

    ' Folds accented and other non-ASCII letters to ASCII.
    Private Function ToAscii(ByVal sPath As String) As String
        Dim pBuilder As New StringBuilder
        For Each ch As Char In ET_PlainPath(sPath).Normalize(NormalizationForm.FormD)
            If Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) = Globalization.UnicodeCategory.NonSpacingMark Then Continue For
            If AscW(ch) < 128 Then
                pBuilder.Append(ch)
            Else
                pBuilder.Append("_"c)
            End If
        Next
        Return pBuilder.ToString()
    End Function

    Public Function AddQuotesToString(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Return """" & sPath & """"
    End Function
    Public Function ETI_AddDoubleQuotes(ByVal sPath As String) As String
        Return AddQuotesToString(sPath)
    End Function

    Public Function RemoveQuotes(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function RemoveQuotesSB(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function RemoveQuoteCharacters(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function unQoute(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ETG_TrimStringValue(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ReplaceBadPathChars(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ReplaceApostrophes(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("'", ""))
    End Function
    Public Function ETS_CleanString(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("'", ""))
    End Function

    Private Function SepOf(ByVal sPath As String) As Char
        If sPath.Contains("\") Then
            Return "\"c
        Else
            Return "/"c
        End If
    End Function

    ' Trims the blanks around every part of the path.
    Public Function ETS_RemoveSpaces(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Dim sParts As String() = sPath.Split(SepOf(sPath))
        For i As Integer = 0 To sParts.Length - 1
            sParts(i) = sParts(i).Trim()
        Next
        Return ET_PlainPath(String.Join(SepOf(sPath), sParts))
    End Function

    ' Resolves "." and ".." parts of the path.
    Public Function ET_RemoveDots(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        Dim lstParts As New List(Of String)
        For Each sPart As String In sPath.Split(SepOf(sPath))
            If sPart = "." Then Continue For
            If sPart = ".." AndAlso lstParts.Count > 1 Then
                lstParts.RemoveAt(lstParts.Count - 1)
                Continue For
            End If
            lstParts.Add(sPart)
        Next
        Return String.Join(SepOf(sPath), lstParts)
    End Function

    Public Function fsReplaceDoubleBackSlashes(ByVal sPath As String) As String
        Return SingleBackslashes(sPath)
    End Function
    Public Function StringReplace(ByVal sPath As String) As String
        Return SingleBackslashes(sPath)
    End Function

    Public Function ET_TranslateSepCharToSystemSepChar(ByVal sPath As String) As String
        Return ET_PlainPath(sPath).Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar)
    End Function

    ' Multi-value texts keep their first value.
    Public Function ETT_ReplaceSeparators(ByVal sPath As String) As String
        Return FirstValue(sPath, ";")
    End Function
    Public Function CleanIncomingVariableName(ByVal sPath As String) As String
        Return FirstValue(sPath, ";")
    End Function
    Public Function FixMultiLayerInput(ByVal sPath As String) As String
        Return FirstValue(sPath, ETS_Constants.MultiValueSeparator)
    End Function
    ' "path|layer" keeps the path.
    Public Function sDropGPLayerName(ByVal sPath As String) As String
        Dim iBar As Integer = sPath.IndexOf("|"c)
        If iBar < 0 Then
            Return ET_PlainPath(sPath)
        Else
            Return ET_PlainPath(sPath.Substring(0, iBar))
        End If
    End Function

    ' Drops the angle brackets around a name such as <roads>.
    Public Function ETG_RemoveVariableBrackets(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("<", "").Replace(">", ""))
    End Function
    Public Function GetPathFromFullName(ByVal sPath As String) As String
        Return ETG_RemoveVariableBrackets(sPath)
    End Function

    Public Function ET_DecodeHTML(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Dim pUri As Uri = Nothing
        If sPath.StartsWith("file:", StringComparison.OrdinalIgnoreCase) AndAlso Uri.TryCreate(sPath, UriKind.Absolute, pUri) Then Return pUri.LocalPath
        Return ET_PlainPath(Uri.UnescapeDataString(sPath))
    End Function

    Public Function ET_cString_Scrub(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("$", ""))
    End Function

    ' $(Workspace) is the current directory of the process.
    Public Function GPT_ReplaceWorkspace(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("$(Workspace)", Environment.CurrentDirectory))
    End Function

    Public Function ET_ReplaceEnvSettings(ByVal sPath As String) As String
        Return ET_PlainPath(Environment.ExpandEnvironmentVariables(sPath))
    End Function

    Public Function RemoveTempWorkspaceFolder(ByVal sPath As String) As String
        Return ET_PlainPath(sPath.Replace("\d_ArcIGDBWoTM\", "\"))
    End Function

    Public Function ET_GP_RemoveStateMarkerFromString(ByVal sPath As String) As String
        Return Without(sPath, basET_Const.ET_GP_AppStateMarker)
    End Function
    Public Function pv_removeUseThisString(ByVal sPath As String) As String
        Return Without(sPath, ET.ResourceManager.GetString("GPFunction_String_usethisstring"))
    End Function
    Public Function StripETColumnNames(ByVal sPath As String) As String
        Return Without(sPath, ETS_Res_Strings.ResString_AssemblyName)
    End Function
    Public Function ReplaceFunctionName(ByVal sPath As String) As String
        Return Without(sPath, My.Resources.ETS_ReplaceStringWithFunctionName)
    End Function
    Public Function Get_A_Valid_Filename(ByVal sPath As String) As String
        Return Without(sPath, ET_GPUtilities.Get_A_Path_For_Validation_Process)
    End Function
    Public Function getCleanGPLayerName(ByVal sPath As String) As String
        Return Without(sPath, MyConst.ETG_RIGHT_TICK)
    End Function

    Public Function GetLongFileName(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        Try
            If File.Exists(sPath) Then Return New FileInfo(sPath).FullName
            If Directory.Exists(sPath) Then Return New DirectoryInfo(sPath).FullName
        Catch
        End Try
        Return sPath
    End Function

    ' Path without the extension of its last part.
    Public Function ET_RemovePathExtension(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        Dim sExt As String = Path.GetExtension(ET_NamePart(sPath))
        If sExt = "" Then
            Return sPath
        Else
            Return sPath.Substring(0, sPath.Length - sExt.Length)
        End If
    End Function
    Public Function ET_ReplaceDotShp(ByVal sPath As String) As String
        Return ET_PlainPath(Replace(sPath, ".shp", "", , , CompareMethod.Text))
    End Function

    ' Drops a driver prefix such as "OGR:" (a drive letter is kept).
    Public Function StripDriverPrefix(ByVal sPath As String) As String
        sPath = ET_Unquote(sPath)
        Dim iColon As Integer = sPath.IndexOf(":"c)
        If iColon > 1 AndAlso SepIndex(sPath.Substring(0, iColon)) < 0 Then sPath = sPath.Substring(iColon + 1)
        Return ET_PlainPath(sPath)
    End Function
    Public Function StripLayerPrefix(ByVal sPath As String) As String
        Return StripDriverPrefix(sPath)
    End Function

    Public Function SubstituteUnicodeCharacters(ByVal sPath As String) As String
        Return ToAscii(sPath)
    End Function
    Public Function ConvertUnicodeToAscii(ByVal sPath As String) As String
        Return ToAscii(sPath)
    End Function

    Public Function ETG_DeleteInMemoryPath(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        If sPath.StartsWith("in_memory\", StringComparison.OrdinalIgnoreCase) Then sPath = sPath.Substring(10)
        Return sPath
    End Function

    ' A bare layer name becomes the full path of the map layer's data.
    Public Function MakeFileNameComplete(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function

    ' The name part the folder-free text stands for.
    Public Function ETG_CutPath(ByVal sPath As String) As String
        Return ET_NamePart(ET_PlainPath(sPath))
    End Function
    Public Function ExtractLayerNameFromDataSource(ByVal sPath As String) As String
        Return ET_NamePart(ET_PlainPath(sPath))
    End Function
    Public Function StripToLayerName(ByVal sPath As String) As String
        Return ET_NamePart(ET_PlainPath(sPath))
    End Function

    ' The remaining cleaners reduce a validation value to its plain dataset path.
    Public Function CleanPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function CleanString(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function CleanUpNameString(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function CleanFileName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function CleanDirectoryName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function DecodePath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function DESQLPathName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ProcessPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function RepairPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ResolvePath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ResolveLayerPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ResolveInMemoryPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function GetLayerSource(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function prFCFromLayer(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function GetValuePathFromLayername(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function SplitFileName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_CheckDelimitedPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_CheckforNameAddFullPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_Left(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_RemoveAllSolidusSettings(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_RemoveAllowableH(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ETS_CleanName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ETS_ConvertInputString(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_CleanName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_ReplaceValueTableChars(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function GetFileNameFromGPPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function GetFNfromPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ap_ParseDataset(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function Utils_StripGDB(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ShapeFileName(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_GetWsString(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_GetPathFromESRISerialized(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ET_TrimScratchInfo(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function ETG_RemoveMemTagFromPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function FS_CheckGPUnits(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
    Public Function GPGetDBPath(ByVal sPath As String) As String
        Return ET_PlainPath(sPath)
    End Function
#End Region

#Region "Names and workspace kinds"
    ' Directory or workspace parts; "" when the text has none.
    Public Function ET_GetPathNameOnly(ByVal sPath As String) As String
        Return ET_DirPart(ET_PlainPath(sPath))
    End Function
    Public Function GetDirectoryFromFileName(ByVal sPath As String) As String
        Return ET_DirPart(ET_PlainPath(sPath))
    End Function
    Public Function GetPathNameFromString(ByVal sPath As String) As String
        Return ET_DirPart(ET_PlainPath(sPath))
    End Function
    Public Function GetWorkspacePath(ByVal sPath As String) As String
        Dim sName As String = ""
        Dim sWs As String = ET_WorkspaceOf(sPath, sName)
        If sName = "" Then
            Return ""
        Else
            Return sWs
        End If
    End Function
    Public Function ET_GetWorkspacePath(ByVal sPath As String) As String
        Return GetWorkspacePath(sPath)
    End Function

    ' Dataset names (without folder); "" when the text has no workspace part.
    Private Function DatasetName(ByVal sPath As String) As String
        Dim sName As String = ""
        ET_WorkspaceOf(ET_PlainPath(sPath), sName)
        Return sName
    End Function
    Public Function ET_GetLayerName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ET_ExtractFeatClassFromPath(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ET_ExtractLayer(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ET_SplitPath(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ET_StripName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ETT_GetName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function ETG_StripPath(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function FullFileName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function GetObjectFromInput(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function GetOutputName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function GetShapefileName(ByVal sPath As String) As String
        Return DatasetName(sPath)
    End Function
    Public Function GetClassNameOnly(ByVal sPath As String) As String
        Return Path.GetFileNameWithoutExtension(DatasetName(sPath))
    End Function

    ' The field mode of a CutFill output by its workspace: ETMeanField (shapefile fields) for a
    ' folder, ETField (geodatabase fields) for a geodatabase.
    Public Function ET_ParseFieldNameFromString(ByVal sPath As String) As String
        Select Case ET_PathKind(ET_PlainPath(sPath))
            Case KindFolder
                Return ETMeanField
            Case KindGdb, KindMemory
                Return ETField
        End Select
        Return ""
    End Function

    ' The output-field mode of the output's workspace: OutputFields2 for a folder, OutputFields3 for a geodatabase.
    Public Function ReplaceForValidCharMultiCultureString8(ByVal sPath As String) As String
        Select Case ET_PathKind(ET_PlainPath(sPath))
            Case KindFolder
                Return FenlaNia.ETS_Res_Strings.ResString_OF_OutputFields2
            Case KindGdb, KindMemory
                Return FenlaNia.ETS_Res_Strings.ResString_OF_OutputFields3
            Case Else
                Return ""
        End Select
    End Function

    ' Workspace-kind tokens (see ET_KindToken).
    Public Function GetWorkspaceType(ByVal sPath As String) As String
        Return ET_KindToken(ET_PlainPath(sPath))
    End Function
    Public Function GetOutputTypeName(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function ET_TestOutputWorkspaceType(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function getWorkspaceName(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function GetNameString(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function Utils_GetNameOfFieldName(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function StripDatasetName(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function GetFeatureNameFromPath(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function sGetFileNameNoExtension(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function GetOutFieldPath(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function GetFieldLayerType(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function GetFieldType(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function CheckForFullPathSource(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function CheckFilename(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function ET_PathKindToken(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function ET_SplitGDBFCName(ByVal sPath As String) As String
        If ET_PathKind(sPath) = KindMemory Then
            Return "in_memory"
        Else
            Return GetWorkspaceType(sPath)
        End If
    End Function
    Public Function ETG_GetShortName(ByVal sPath As String) As String
        Select Case ET_PathKind(ET_PlainPath(sPath))
            Case KindFolder
                Return "*.shp"
            Case KindGdb
                Return "*.GDB"
            Case Else
                Return ""
        End Select
    End Function
    Public Function ETG_GetWorkspace(ByVal sPath As String) As String
        Select Case ET_PathKind(ET_PlainPath(sPath))
            Case KindFolder
                Return "Shapefile"
            Case KindGdb, KindMemory
                Return "Feature Class"
            Case Else
                Return ""
        End Select
    End Function
    ' Tokens of GetOutputType and ET_GetDataSourceType for shapefile output.
    Friend Const ETC_ShapeFileExtension As String = ".shp"
    Friend Const cETShapeFile As String = "ShapeFile"
    ' ETC_ShapeFileExtension for folder output, the workspace token otherwise.
    Public Function GetOutputType(ByVal sPath As String) As String
        If ET_PathKind(sPath) = KindFolder Then
            Return ETC_ShapeFileExtension
        Else
            Return GetWorkspaceType(sPath)
        End If
    End Function
    ' The workspace-kind token of an output path (see ET_KindToken).
    Public Function ET_GetWorkspaceType(ByVal sPath As String) As String
        Return GetWorkspaceType(sPath)
    End Function
    Public Function ET_GetDataSourceType(ByVal sPath As String) As String
        If ET_PathKind(sPath) = KindFolder Then
            Return cETShapeFile
        Else
            Return "Geodatabase"
        End If
    End Function
    Public Function ET_GetDataSourceType(ByVal pFC As IFeatureClass) As String
        Dim pDS As IDataset = CType(pFC, IDataset)
        If pDS.Workspace.Type = esriWorkspaceType.esriFileSystemWorkspace Then
            Return cETShapeFile
        Else
            Return "Geodatabase"
        End If
    End Function

    ' FC_FULLNAME for a name with a workspace part, FC_SHORTNAME for a bare name.
    Public Function FixOneFileName(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        If sPath = "" Then Return ""
        If ET_PathKind(sPath) = KindNone Then
            Return ET_File.FC_SHORTNAME
        Else
            Return ET_File.FC_FULLNAME
        End If
    End Function

    ' IntinExtraOutputFields when the output already exists with more than 20 fields,
    ' IntinOutputFields for any other output with a workspace.
    Public Function ET_GetFCString(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        If ET_PathKind(sPath) = KindNone Then Return ""
        Dim pFC As IFeatureClass = FieldConverter.ET_OpenFeatureClass(sPath)
        If pFC IsNot Nothing AndAlso pFC.Fields.FieldCount > 20 Then Return ETSfenlaNiaExtension.ETConstants.IntinExtraOutputFields
        Return ETSfenlaNiaExtension.ETConstants.IntinOutputFields
    End Function

    ' Output name with a valid dataset name for its workspace; folders get ".shp".
    Public Function ET_ValidateOutputFilename(ByVal sPath As String) As String
        sPath = ET_PlainPath(sPath)
        Dim sName As String = ""
        Dim sWs As String = ET_WorkspaceOf(sPath, sName)
        If sName = "" Then Return sPath
        Dim arrChars As Char() = Path.GetFileNameWithoutExtension(sName).ToCharArray()
        For i As Integer = 0 To arrChars.Length - 1
            If Not (Char.IsLetterOrDigit(arrChars(i)) OrElse arrChars(i) = "_"c) Then arrChars(i) = "_"c
        Next
        Dim sBase As String = New String(arrChars)
        If ET_PathKind(sPath) = KindFolder Then sBase &= ".shp"
        Return Path.Combine(sWs, sBase)
    End Function

    ' True when a part of the path is a package file or its extraction folder.
    Friend Function ET_IsInPackage(ByVal sPath As String) As Boolean
        For Each sPart As String In ET_Unquote(sPath).Split("\"c, "/"c)
            If Array.IndexOf(PackageExtensions, Path.GetExtension(sPart).ToLowerInvariant()) >= 0 Then Return True
        Next
        Return False
    End Function
#End Region

End Module
End Namespace
