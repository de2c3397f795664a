Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace FenlaNiaTests
' The TIN analysis tools (aspect, slope, volume, cut/fill, visibility on an Esri TIN or a PolygonZ TIN), validated as the
' host calls them.
<TestFixture>
Public Class GpTinAnalysisToolTests
    Inherits GpTokenFixture

    ' The surface passes: no errors, an existing log output is only warned about, a new output is described with the
    ' field the tool adds. A 2D polygon class for a PolygonZ TIN, or a feature layer for an Esri TIN, gets an error there.
    <TestCase("AspectFromPolygonZTIN", 0, "P", "ASPECT", "PZ", "OUT")>
    <TestCase("SlopeFromPolygonZTIN", 0, "P", "SLOPED", "PZ", "OUT", "DEGREES")>
    <TestCase("VolumeOfPolygonsPolygonZTIN", 1, "P", "", "P", "PZ", "OUT")>
    <TestCase("CutFillPolygonZTIN", 1, "P", "", "P", "PZ", "OUT")>
    <TestCase("VisibilityPolygonZTIN", 2, "P", "", "PT", "P", "PZ", "OUT", "V", "V")>
    <TestCase("AspectFromEsriTIN", 0, "PL", "ASPECT", "TINL", "OUT")>
    <TestCase("SlopeFromEsriTIN", 0, "PL", "SLOPE", "TINL", "OUT", "DEGREES")>
    <TestCase("VolumeOfEsriTIN", 0, "PL", "", "TINL", "LOG", "1")>
    <TestCase("VolumeOfPolygonsEsriTIN", 1, "PL", "REAL_VOL", "P", "TINL", "OUT")>
    <TestCase("CutFillEsriTIN", 1, "PL", "DIMS", "P", "TINL", "OUT")>
    Public Sub SurfaceInputChecked(ByVal sTool As String, ByVal iSurface As Integer, ByVal sWrong As String, ByVal sField As String, ParamArray template() As String)
        Dim pars As IArray = Nothing
        Dim msgs As IGPMessages = Run(sTool, template, pars)
        Assert.IsEmpty(Errors(msgs))
        Dim iOut As Integer = template.ToList().IndexOf("OUT"), iLog As Integer = template.ToList().IndexOf("LOG")
        If sField <> "" Then Assert.GreaterOrEqual(CType(Described(pars, iOut), IDETable).Fields.FindField(sField), 0, "output field")
        If iLog >= 0 Then Assert.AreEqual(esriGPMessageType.esriGPMessageTypeWarning, msgs.GetMessage(iLog).Type, "existing output")
        template(iSurface) = sWrong
        Assert.AreEqual({iSurface}, Errors(Run(sTool, template)))
    End Sub

    ' An output named before the input gets no error of its own; the empty input is only reported as required.
    <Test>
    Public Sub VolumeOfPolygonsEsriTINOutputBeforeInput()
        Assert.AreEqual({0, 1}, Errors(Run("VolumeOfPolygonsEsriTIN", {"", "", "OUT"})))
    End Sub

    ' The output log: an existing one is warned about. The input is left out: with the hidden marker string (49799,
    ' IXLABEXVolumeOfPolygonZTIN.vb:261) every input text is cut to a bare layer name, which only ArcMap's table of
    ' contents resolves, so its z check cannot be reached.
    <Test>
    Public Sub VolumeOfPolygonZTINWarnsOfExistingLog()
        Assert.AreEqual(esriGPMessageType.esriGPMessageTypeWarning, Run("VolumeOfPolygonZTIN", {"", "LOG", "1"}).GetMessage(1).Type)
        Assert.AreEqual(esriGPMessageType.esriGPMessageTypeEmpty, Run("VolumeOfPolygonZTIN", {"", "OUT", "1"}).GetMessage(1).Type)
    End Sub

    ' ESRITINToRaster's Execute takes the TIN dataset its Validate takes: no "is not a TIN" error comes before its licence
    ' check, which ends the run.
    <Test>
    Public Sub EsriTINToRasterExecuteTakesTheTinDataset()
        Dim pars As IArray = Nothing
        Assert.IsEmpty(Errors(Run("ESRITINToRaster", {"TIN", "", "10"}, pars)))
        Dim msgs As IGPMessages = New GPMessagesClass
        CreateTool("ESRITINToRaster").Execute(pars, New ESRI.ArcGIS.Display.CancelTrackerClass, New ESRI.ArcGIS.Geoprocessing.GPEnvironmentManagerClass, msgs)
        Assert.IsEmpty(Errors(msgs))
    End Sub

    ' Only the mistake: an existing TIN is also refused, since the TIN type names it accepts are hidden strings.
    <Test>
    Public Sub VisibilityEsriTINRefusesFeatureLayerAsTin()
        Assert.AreEqual({2}, Errors(Run("VisibilityEsriTIN", {"PT", "PT", "PL", "OUT", "V", "V"})))
    End Sub
End Class
End Namespace
