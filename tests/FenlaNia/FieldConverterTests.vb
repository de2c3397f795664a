Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' Output checks, temporary names and feature class writing of FieldConverter, on shapefiles and a file geodatabase.
<TestFixture>
Public Class FieldConverterTests
    Inherits WorkerFixture

    Private Function Points(ByVal sName As String, ByVal values() As Double) As IFeatureClass
        Return Features(sName, wkbGeometryType.wkbPoint, values.Select(Function(v, i) MakePoint(i, i)).ToArray(), "V", values)
    End Function

    Private Shared Function NewField(ByVal sName As String, ByVal eType As esriFieldType) As IField
        Dim pField As IFieldEdit = New Field
        pField.Name_2 = sName
        pField.Type_2 = eType
        Return CType(pField, IField)
    End Function

    Private Shared Function FieldList(ByVal ParamArray fields() As IField) As IFields
        Dim pFields As IFieldsEdit = New Fields
        For Each f As IField In fields
            pFields.AddField(f)
        Next
        Return CType(pFields, IFields)
    End Function

    <Test>
    Public Sub OutputNameMustStartWithLetterAndHoldNoBadCharacters()
        Dim b As Boolean
        Assert.IsTrue(FieldConverter.CheckOutputName(Out("roads_2.shp"), b)) : Assert.IsTrue(b, "valid")
        Assert.IsTrue(FieldConverter.CheckOutputName(Out("2roads.shp"), b)) : Assert.IsFalse(b, "leading digit")
        Assert.IsTrue(FieldConverter.CheckOutputName(Out("my-roads.shp"), b)) : Assert.IsFalse(b, "minus sign")
        Assert.IsFalse(FieldConverter.CheckOutputName("", b), "no name to judge")
    End Sub

    <Test>
    Public Sub OutputWorkspaceMustExist()
        Dim b As Boolean
        Assert.IsTrue(FieldConverter.CheckOutputPath(Out("x.shp"), b)) : Assert.IsTrue(b, "existing folder")
        Assert.IsTrue(FieldConverter.CheckOutputPath(Out("missing/x.shp"), b)) : Assert.IsFalse(b, "missing folder")
        Assert.IsTrue(FieldConverter.CheckOutputPath("in_memory\x", b)) : Assert.IsTrue(b, "in_memory")
        Assert.IsFalse(FieldConverter.CheckOutputPath("x", b), "no workspace to judge")
    End Sub

    <Test>
    Public Sub ExistingOutputIsFoundInFolderAndGeodatabase()
        Points("pts", {1})
        Assert.IsNotNull(FieldConverter.CreateFeatureClass(Out("w.gdb/lines"), "", "Polyline", Nothing, "", False, False))
        Assert.IsTrue(FieldConverter.ET_DatasetExists(Out("pts")), "shapefile named without .shp")
        Assert.IsTrue(FieldConverter.ET_DatasetExists(Out("pts.shp")), "shapefile file")
        Assert.IsTrue(FieldConverter.ET_DatasetExists(Out("w.gdb/lines")), "geodatabase class")
        Assert.IsFalse(FieldConverter.ET_DatasetExists(Out("other.shp")))
        Assert.IsFalse(FieldConverter.ET_DatasetExists(Out("w.gdb/other")))
        Dim b As Boolean
        Assert.IsTrue(FieldConverter.TestFilenameOverWrite(Out("pts.shp"), b)) : Assert.IsFalse(b, "writing would replace pts")
    End Sub

    <Test>
    Public Sub TemporaryNamesLieBesideTheOutput()
        Dim s1 As String = FieldConverter.ET_GetTempLayerFilename("tmpFC", Out("out.shp"))
        Dim s2 As String = FieldConverter.ET_GetTempLayerFilename("tmpFC", Out("out.shp"))
        Assert.AreNotEqual(s1, s2)
        Assert.AreEqual(sDir, Path.GetDirectoryName(s1))
        StringAssert.StartsWith("tmpFC_", Path.GetFileName(s1))
        StringAssert.EndsWith(".shp", s1, "folder output: shapefile")
        Assert.AreEqual(Path.Combine(sDir, "w.gdb"), Path.GetDirectoryName(FieldConverter.ET_GetTempLayerFilename("t", Out("w.gdb/out"))))
        Assert.AreEqual("", Path.GetExtension(FieldConverter.ET_GetTempLayerFilename("t", Out("w.gdb/out"))), "geodatabase output: class")
        Assert.AreEqual(Path.GetFullPath(Path.GetTempPath()), Path.GetFullPath(Path.GetDirectoryName(FieldConverter.ET_GetTempLayerFilename("t", "out")) & "/"), "no workspace: temp folder")
    End Sub

    <Test>
    Public Sub NewShapefileTakesFieldsOnceAndIsDeleted()
        Dim pFC As IFeatureClass = FieldConverter.CreateFeatureClass(Out("lines.shp"), "", "Polyline", Nothing, "", False, False)
        Assert.IsNotNull(pFC)
        Assert.AreEqual(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline, pFC.ShapeType)
        Assert.IsTrue(WorkspaceTypeResolver.ET_AddField(pFC, "H", "Double", 16, 5, "", 0))
        Dim n As Integer = pFC.Fields.FieldCount
        Assert.IsTrue(WorkspaceTypeResolver.ET_AddField(pFC, "H", "Text", 10, 0, "", 0), "field already there")
        Assert.AreEqual(n, pFC.Fields.FieldCount)
        Assert.AreEqual(esriFieldType.esriFieldTypeDouble, pFC.Fields.Field(pFC.FindField("H")).Type)
        Assert.IsTrue(WorkspaceTypeResolver.ET_DeleteFC(pFC))
        Assert.IsFalse(File.Exists(Out("lines.shp")))
        Assert.IsFalse(File.Exists(Out("lines.dbf")))
    End Sub

    <Test>
    Public Sub TemplateCopyShortensNamesForShapefileAndCarriesValues()
        ' A geodatabase template with two long names that start alike.
        Dim pSrc As IFeatureClass = FieldConverter.CreateFeatureClass(Out("w.gdb/src"), "", "Point", Nothing, "", False, False, _
            FieldList(NewField("ELEVATION_MAX", esriFieldType.esriFieldTypeDouble), NewField("ELEVATION_MIN", esriFieldType.esriFieldTypeDouble)))
        Assert.IsNotNull(pSrc)
        Dim pNew As IFeature = pSrc.CreateFeature()
        Dim pPt As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.Point
        pPt.PutCoords(5, 6)
        pNew.Shape = pPt
        pNew.Value(pSrc.FindField("ELEVATION_MAX")) = 9.5
        pNew.Value(pSrc.FindField("ELEVATION_MIN")) = 1.5
        pNew.Store()

        Dim dic As New Dictionary(Of String, String)
        Dim pOut As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pSrc, Out("copy.shp"), "", "", dic, Nothing, False, False)
        Assert.IsNotNull(pOut)
        Assert.AreEqual("ELEVATION_", dic("ELEVATION_MAX"))
        Assert.AreEqual("ELEVATIO1", dic("ELEVATION_MIN"))
        Dim pIns As IFeatureCursor = pOut.Insert(True)
        Dim pCur As IFeatureCursor = pSrc.Search(Nothing, False)
        Dim pF As IFeature = pCur.NextFeature()
        FieldConverter.ET_InsertAsNewFeature(pIns, pOut.CreateFeatureBuffer(), pF, pF.ShapeCopy, -1, dic, "", Nothing)
        pIns.Flush()
        Assert.AreEqual({9.5, 1.5}, ReadFields(Out("copy.shp"), "ELEVATION_", "ELEVATIO1")(0))
    End Sub

    <Test>
    Public Sub DbfFieldNamesAreReadByAttributeIndex()
        Points("pts", {1})
        TestData.AddField(Out("pts.shp"), "W", OSGeo.OGR.FieldType.OFTInteger, {2})
        Dim pFields As IFields = FieldList(NewField("FID", esriFieldType.esriFieldTypeOID), NewField("Shape", esriFieldType.esriFieldTypeGeometry), _
                                           NewField("first", esriFieldType.esriFieldTypeDouble), NewField("second", esriFieldType.esriFieldTypeInteger))
        Dim bOverwrite As Boolean
        Dim dic As Dictionary(Of Integer, String) = FieldConverter.gn(Out("pts.shp"), pFields, bOverwrite)
        Assert.IsTrue(bOverwrite)
        Assert.AreEqual({2, 3}, dic.Keys.ToArray())
        Assert.AreEqual({"V", "W"}, dic.Values.ToArray())
        Assert.AreEqual(0, FieldConverter.gn(Out("none.shp"), pFields, bOverwrite).Count)
        Assert.IsFalse(bOverwrite)
    End Sub
End Class
End Namespace
