Imports System.IO
Imports RasterTools
Imports W = RasterTools.WorkspaceTypeResolver

Namespace FenlaNiaTests
' Path texts of the geoprocessing validation: workspace and dataset parts, kinds, cleaners and output names.
<TestFixture>
Public Class WorkspaceTypeResolverTests
    <SetUp>
    Public Sub NoMap()
        ElevationTools.MxApplication = Nothing
    End Sub

    Private Shared Function Split(ByVal s As String) As String()
        Dim sName As String = ""
        Dim sWs As String = W.ET_WorkspaceOf(s, sName)
        Return {sWs, sName}
    End Function

    <Test>
    Public Sub DatasetPathSplitsIntoWorkspaceAndName()
        Assert.AreEqual({"C:\d", "roads.shp"}, Split("C:\d\roads.shp"), "folder")
        Assert.AreEqual({"C:\", "roads.shp"}, Split("C:\roads.shp"), "drive root")
        Assert.AreEqual({"C:\d\w.gdb", "roads"}, Split("C:\d\w.gdb\fd\roads"), "file geodatabase, feature dataset")
        Assert.AreEqual({"in_memory", "tmp"}, Split("in_memory\tmp"), "in_memory")
        Assert.AreEqual({"", "roads"}, Split("roads"), "bare name")
    End Sub

    <Test>
    Public Sub KindsAndTheirTokens()
        Dim paths As String() = {"C:\d\roads.shp", "C:\d\w.gdb\fd\roads", "in_memory\tmp", "roads", "C:\d\w.gdb"}
        Assert.AreEqual({W.KindFolder, W.KindGdb, W.KindMemory, W.KindNone, W.KindNone}, paths.Select(Function(s) W.ET_PathKind(s)).ToArray())
        Assert.AreEqual({"Shapefile", "Feature Class", "Feature Class", "", ""}, paths.Select(Function(s) W.ETG_GetWorkspace(s)).ToArray())
        Assert.AreEqual({"*.shp", "*.GDB", "", "", ""}, paths.Select(Function(s) W.ETG_GetShortName(s)).ToArray())
        Assert.AreEqual(".shp", W.GetOutputType(paths(0)))
        Assert.AreEqual({"ShapeFile", "Geodatabase"}, {W.ET_GetDataSourceType(paths(0)), W.ET_GetDataSourceType(paths(1))})
    End Sub

    <Test>
    Public Sub CleanersReduceValueToPlainPath()
        Assert.AreEqual("C:\d\a.shp", W.ET_PlainPath(" ""C:\d\a.shp"" "), "double quotes")
        Assert.AreEqual("C:\d\a.shp", W.ET_PlainPath("'C:\d\a.shp'"), "enclosing single quotes")
        Assert.AreEqual("roads", W.ET_PlainPath("<layers><Layer name=""roads"" visible=""true""/></layers>"), "first layer of a layer list")
        Assert.AreEqual("C:\d\a.shp", W.ETT_ReplaceSeparators("C:\d\a.shp;C:\d\b.shp"), "first of several values")
    End Sub

    <Test>
    Public Sub WorkspaceAndEnvironmentVariablesAreExpanded()
        Assert.AreEqual(Environment.CurrentDirectory & "\out.shp", W.GPT_ReplaceWorkspace("$(Workspace)\out.shp"))
        Environment.SetEnvironmentVariable("T5_OUT_DIR", "/data/t5")
        Try
            Assert.AreEqual("/data/t5/out.shp", W.ET_ReplaceEnvSettings("%T5_OUT_DIR%/out.shp"))
        Finally
            Environment.SetEnvironmentVariable("T5_OUT_DIR", Nothing)
        End Try
    End Sub

    <Test>
    Public Sub FieldNameIsTheLastPartOfTheText()
        Assert.AreEqual("ELEV", W.ET_ParseFieldNameFromString("roads.ELEV"))
        Assert.AreEqual("ELEV", W.ET_ParseFieldNameFromString("C:\d\roads\ELEV"))
        Assert.AreEqual("H", W.ET_ParseFieldNameFromString("'H'"))
    End Sub

    <Test>
    Public Sub OutputNameGetsValidCharactersAndShapefileExtension()
        Dim sDir As String = Path.GetTempPath()
        Assert.AreEqual(Path.Combine(sDir, "my_out_1.shp"), W.ET_ValidateOutputFilename(Path.Combine(sDir, "my out-1")), "folder output")
        Assert.AreEqual(Path.Combine(sDir & "w.gdb", "my_out"), W.ET_ValidateOutputFilename(sDir & "w.gdb/my out"), "geodatabase output")
        Assert.AreEqual("C:\d\", W.ET_ValidateOutputFilename("C:\d\"), "no dataset name: unchanged")
    End Sub

    <Test>
    Public Sub FixOneFileNameTellsFullFromShortNames()
        Assert.AreEqual(FenlaNia.ET_File.FC_FULLNAME, W.FixOneFileName("C:\d\roads.shp"))
        Assert.AreEqual(FenlaNia.ET_File.FC_SHORTNAME, W.FixOneFileName("roads"))
        Assert.AreEqual("", W.FixOneFileName(" "))
    End Sub
End Class
End Namespace
