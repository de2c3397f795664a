Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports HydrologyTests
Imports OSGeo.OGR

Namespace FenlaNiaTests
''' <summary>Geoprocessing tools fed parameter texts in which tokens name the test data: LZ/L a 3D/2D polyline shapefile,
''' PZ/P a 3D/2D polygon shapefile, PT points with the field V, TIN a TIN folder, OUT a new output, LOG an existing file; TINL puts a TIN layer value
''' (the host's value for a TIN layer picked from the map) and PL a feature layer value of P in the parameter.</summary>
Public MustInherit Class GpTokenFixture
    Inherits WorkerFixture

    <SetUp>
    Public Sub MakeData()
        Dim sq As Double() = {0, 0, 0, 20, 0, 5, 20, 20, 10, 0, 20, 5}
        Dim line3d As New Geometry(wkbGeometryType.wkbLineString25D)
        line3d.AddPoint(0, 0, 1) : line3d.AddPoint(10, 0, 2) : line3d.AddPoint(20, 0, 3)
        Features("LZ", wkbGeometryType.wkbLineString25D, {line3d}, "V", {1})
        Features("L", wkbGeometryType.wkbLineString, {MakeLine(0, 0, 10, 0, 20, 0)}, "V", {1})
        Features("PZ", wkbGeometryType.wkbPolygon25D, {MakePolygonZ(sq)}, "V", {1})
        Features("P", wkbGeometryType.wkbPolygon, {MakePolygon(0, 0, 20, 0, 20, 20, 0, 20)}, "V", {1})
        Features("PT", wkbGeometryType.wkbPoint, {MakePoint(5, 5), MakePoint(15, 15)}, "V", {1, 2})
        Dim tin As ITinEdit = New TinClass
        tin.InitNew(Nothing)
        For k As Integer = 0 To sq.Length - 1 Step 3
            tin.AddPointZ(New PointClass With {.X = sq(k), .Y = sq(k + 1), .Z = sq(k + 2)}, 0)
        Next
        tin.AddPointZ(New PointClass With {.X = 10, .Y = 10, .Z = 8}, 0)
        tin.SaveAs(Out("TIN"))
        IO.File.WriteAllText(Out("LOG.txt"), "")
    End Sub

    ' The texts of a template: data tokens become paths, any other text stays.
    Protected Function Texts(ByVal template() As String) As String()
        Return template.Select(Function(t) Token(t)).ToArray()
    End Function

    Private Function Token(ByVal t As String) As String
        Select Case t
            Case "LZ", "L", "PZ", "P", "PT" : Return Out(t & ".shp")
            Case "TIN" : Return Out("TIN")
            Case "OUT" : Return Out("out.shp")
            Case "LOG" : Return Out("LOG.txt")
            Case Else : Return t
        End Select
    End Function

    ' The template with one token put for another (a harmless mistake).
    Protected Shared Function Swap(ByVal template() As String, ByVal sFrom As String, ByVal sTo As String) As String()
        Return template.Select(Function(t) If(t = sFrom, sTo, t)).ToArray()
    End Function

    ' The tool's parameters filled from a template, validated as the host does.
    Protected Function Run(ByVal sTool As String, ByVal template() As String, Optional ByRef pars As IArray = Nothing) As IGPMessages
        Dim pTool As IGPFunction = CreateTool(sTool)
        pars = Parameters(pTool, Texts(template))
        For i As Integer = 0 To template.Length - 1
            Dim v As IGPValue = If(template(i) = "TINL", New GPTinLayerClass, If(template(i) = "PL", CType(New GPFeatureLayerClass, IGPValue), Nothing))
            If v Is Nothing Then Continue For
            v.SetAsText(If(template(i) = "PL", Out("P.shp"), Out("TIN")))
            CType(pars.Element(i), IGPParameterEdit).Value = v
        Next
        Return pTool.Validate(pars, True, New GPEnvironmentManagerClass)
    End Function

    ' The output description Validate left in a parameter.
    Protected Shared Function Described(ByVal pars As IArray, ByVal i As Integer) As IDEFeatureClass
        Return CType(CType(pars.Element(i), IGPParameter).Value, IDEFeatureClass)
    End Function
End Class
End Namespace
