' Profile project files: an XML file under the keys above, holding the chart settings and, per legend
' entry, what is needed to compute the profile again on a line, with its symbology.
Imports System.Xml
Imports System.ComponentModel
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia.ZalsaZo

Namespace RasterTools
Partial Module ProjectKeys

    Private Const NODATA As Single = -1000000000
    Private Const PROJECT_VERSION As String = "1"

    ' Settings groups of the chart: the group key, then the settings of those names.
    Private ReadOnly SettingGroups As String()() = {
        New String() {MY_CONTROL, MY_CONTROLFILLTYPE, MY_CONTROLFILLCOLOR, MY_CONTROLFILLCOLOR2, MY_CONTROLFILLGRADIENTSTYLE, MY_CONTROLFILLHATCHSTYLE,
                      MY_CONTROLFILLTRANSPARENCY, MY_CONTROLBORDERCOLOR, MY_CONTROLBORDERWIDTH, MY_CONTROLBORDERSTYLE},
        New String() {MY_CHART, MY_CHARTLINESTYLE, MY_CHARTLINECOLOR, MY_CHARTLINEWIDTH, MY_CHARTFILLTYPE, MY_CHARTFILLCOLOR, MY_CHARTFILLCOLOR2,
                      MY_CHARTFILLGRADIENTSTYLE, MY_CHARTFILLHATCHSTYLE, MY_TITLETEXT, MY_TITLEFONT, MY_TITLECOLOR, MY_TITLEBACKCOLOR, MY_TITLEBACKFILLTYPE,
                      MY_TITLEBACKLINECOLOR, MY_TITLEBACKDISPLAY, MY_TITLEVISIBLE, MY_TITLELEFT, MY_TITLETOP},
        New String() {MY_AXISX, MY_AXISXFONT, MY_AXISXFONTCOLOR, MY_XMAJORTICKCOLOR, MY_XMAJORTICKLENGTH, MY_XMAJORTICKWIDTH, MY_XMAJORTICKVISIBLE,
                      MY_XMINORTICKCOLOR, MY_XMINORTICKLENGTH, MY_XMINORTICKWIDTH, MY_XMINORTICKVISIBLE, MY_XMAJORGRIDCOLOR, MY_XMAJORGRIDSTYLE,
                      MY_XMAJORGRIDWIDTH, MY_XMAJORGRIDVISIBLE, MY_XMINORGRIDCOLOR, MY_XMINORGRIDSTYLE, MY_XMINORGRIDWIDTH, MY_XMINORGRIDVISIBLE},
        New String() {MY_AXISY, MY_AXISYFONT, MY_AXISYFONTCOLOR, MY_YMAJORTICKCOLOR, MY_YMAJORTICKLENGTH, MY_YMAJORTICKWIDTH, MY_YMAJORTICKVISIBLE,
                      MY_YMINORTICKCOLOR, MY_YMINORTICKLENGTH, MY_YMINORTICKWIDTH, MY_YMINORTICKVISIBLE, MY_YMAJORGRIDCOLOR, MY_YMAJORGRIDSTYLE,
                      MY_YMAJORGRIDWIDTH, MY_YMAJORGRIDVISIBLE, MY_YMINORGRIDCOLOR, MY_YMINORGRIDSTYLE, MY_YMINORGRIDWIDTH, MY_YMINORGRIDVISIBLE},
        New String() {MY_LOS, MY_VISOBSERVEROFFSET, MY_VISTARGETOFFSET, MY_VISCOLORVISIBLE, MY_VISCOLORINVISIBLE, MY_VISLINEWIDTH, MY_VISLINESTYLE,
                      MY_VISEARTHCURV, MY_VISREFRACTION, MY_VISRADIO, MY_VISREFRACTIONVALUE, MY_VISRADIOVALUE, MY_VISDRAWBREAKLINES, MY_VISROTATIONANGLE, MY_VISDELETEPREV}}

    ' Symbology of a legend entry: group under the Symbology element, key, property path on profileSymbology.
    Private ReadOnly SymbologyKeys As String(,) = {
        {"", MY_SYMBOLOGYTYPE, "Type"}, {"", MY_PROFILEVISIBLE, "visible"}, {"", MY_LABELPOINTS, "labelPoints"}, {"", MY_LAYERSYMBOL, "layerSymbol"},
        {MY_LINE, MY_LINEWIDTH, "line.width"}, {MY_LINE, MY_LINECOLOR_2, "line.color"}, {MY_LINE, MY_LINESTYLE, "line.style"}, {MY_LINE, MY_LINEVISIBLE, "line.visible"},
        {MY_FILL, MY_FILLTYPE, "fill.pType"}, {MY_FILL, MY_FILLCOLOR_2, "fill.pColor"}, {MY_FILL, MY_FILLCOLOR2_2, "fill.pColor2"},
        {MY_FILL, MY_FILLHATCH, "fill.pHatch"}, {MY_FILL, MY_FILLGRADIENT, "fill.pGradientMode"}, {MY_FILL, MY_FILLTRANSPARENCY, "fill.pTransparency"},
        {MY_SYMBOLBORDER, MY_SYMBOLLINEWIDTH, "symbol.Border.width"}, {MY_SYMBOLBORDER, MY_SYMBOLLINECOLOR, "symbol.Border.color"},
        {MY_SYMBOLBORDER, MY_SYMBOLLINESTYLE, "symbol.Border.style"}, {MY_SYMBOLBORDER, MY_SYMBOLLINEVISIBLE, "symbol.Border.visible"},
        {MY_SYMBOLFILL, MY_SYMBOLFILLTYPE, "symbol.Fill.pType"}, {MY_SYMBOLFILL, MY_SYMBOLFILLCOLOR, "symbol.Fill.pColor"},
        {MY_SYMBOLFILL, MY_SYMBOLFILLCOLOR2, "symbol.Fill.pColor2"}, {MY_SYMBOLFILL, MY_SYMBOLFILLHATCH, "symbol.Fill.pHatch"},
        {MY_SYMBOLFILL, MY_SYMBOLFILLGRADIENT, "symbol.Fill.pGradientMode"}, {MY_SYMBOLFILL, MY_SYMBOLFILLTRANSPARENCY, "symbol.Fill.pTransparency"},
        {MY_SYMBOL_2, MY_SYMBOLSIZE, "symbol.Size"}, {MY_SYMBOL_2, MY_SYMBOLTYPE, "symbol.Type"}, {MY_SYMBOL_2, MY_SYMBOLPOINTVISIBLE, "symbol.pointVisible"},
        {MY_SYMBOL_2, MY_SYMBOLFONT, "symbol.labelFont"}, {MY_SYMBOL_2, MY_SYMBOLLABELCOLOR, "symbol.labelColor"},
        {MY_SYMBOL_2, MY_SYMBOLLABELBACKGROUND, "symbol.labelBackground"}, {MY_SYMBOL_2, MY_SYMBOLLABELBORDER, "symbol.labelBorder"},
        {MY_SYMBOL_2, MY_SYMBOLPRECISION, "symbol.labelPrecision"}, {MY_SYMBOL_2, MY_SYMBOLBACKDISPLAY, "symbol.labelBackDisplay"},
        {MY_SYMBOL_2, MY_SYMBOLLABELVISIBLE, "symbol.labelVisible"}, {MY_SYMBOL_2, MY_SYMBOLLABELFROMNAME, "symbol.labelFromName"},
        {MY_SYMBOL_2, MY_SYMBOLLABELPOSITION, "symbol.labelPosition"}, {MY_SYMBOL_2, MY_SYMBOLVERTICALVISIBLE, "symbol.verticalVisible"},
        {MY_SYMBOL_2, MY_SYMBOLVISIBLE, "symbol.visible"},
        {MY_SYMBOLVERTICAL, MY_VERTICALWIDTH, "symbol.Vertical.width"}, {MY_SYMBOLVERTICAL, MY_VERTICALCOLOR, "symbol.Vertical.color"},
        {MY_SYMBOLVERTICAL, MY_VERTICALSTYLE, "symbol.Vertical.style"}, {MY_SYMBOLVERTICAL, MY_VERTICALVISIBLE, "symbol.Vertical.visible"}}

    ''' <summary>
    ''' Writes the chart's settings, legend entries and symbology to sFile; sType is the profile window's
    ''' display type. False when the file cannot be written.
    ''' </summary>
    Public Function ETS_SaveProfile(ByVal sFile As String, ByVal sType As String, ByVal chart As chartControl) As Boolean
        Try
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.AppendChild(doc.CreateElement(MY_PROJECT))
            AddEl(root, MY_VERSION, PROJECT_VERSION)
            AddEl(root, MY_PROJECTTYPE, sType)
            AddEl(root, MY_TITLE, IO.Path.GetFileNameWithoutExtension(sFile))
            For Each g In SettingGroups
                Dim el = AddEl(root, g(0))
                For i = 1 To g.Length - 1
                    AddEl(el, g(i), ToText(AppSettingsModule.Settings(g(i))))
                Next
            Next
            Dim layers = AddEl(root, MY_LAYERS)
            For Each ld As layerDef In chart.colNames
                Dim o As Object = chart.ColProfiles(ld.pName)
                Dim el = AddEl(layers, MY_LAYER)
                AddEl(el, MY_NAME, ld.pName)
                AddEl(el, MY_LAYERTYPE, ld.pType)
                AddEl(el, MY_DISPLAYTYPE, o.Type)
                AddEl(el, MY_SOURCE, o.Source)
                If TypeOf o Is pInter OrElse TypeOf o Is pPoint Then
                    AddEl(el, MY_SURFACE, o.Surface)
                    AddEl(el, MY_NAMEFIELD, o.NameField)
                End If
                Dim pp = TryCast(o, pPoint)
                If pp IsNot Nothing Then
                    AddEl(el, MY_BUFFER, ToText(pp.Buffer))
                    AddEl(el, MY_ELEVATIONTYPE, pp.elevationType)
                    AddEl(el, MY_STACKED, ToText(pp.bStacked))
                    Dim dl = AddEl(el, MY_DEFINITIONLIST)
                    For Each d As graphDefinition In If(pp.definitionList, New List(Of graphDefinition))
                        Dim g = AddEl(dl, MY_GRAPHDEFINITION)
                        AddEl(g, MY_FIELD, d.pField) : AddEl(g, MY_TYPE, d.pType) : AddEl(g, MY_LABEL, d.pLabel)
                        AddEl(g, MY_SYMBOL, d.pSymbol) : AddEl(g, MY_LINETYPE, d.lineType)
                        AddEl(g, MY_FILLCOLOR, ToText(d.pColor.ToArgb)) : AddEl(g, MY_LINECOLOR, ToText(d.pColor2.ToArgb)) : AddEl(g, MY_SIZE, ToText(d.pSize))
                    Next
                End If
                If chart.ColSymbology.Contains(ld.pName) Then
                    Dim ps As Object = chart.ColSymbology(ld.pName)
                    Dim sy = AddEl(el, MY_SYMBOLOGY)
                    For i = 0 To SymbologyKeys.GetLength(0) - 1
                        AddEl(GroupOf(sy, SymbologyKeys(i, 0), True), SymbologyKeys(i, 1), ToText(GetPath(ps, SymbologyKeys(i, 2))))
                    Next
                End If
            Next
            doc.Save(sFile)
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_SaveProfile", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads a project written by ETS_SaveProfile into the chart: its settings, then every legend entry
    ''' computed again along pPolyline (surfaces first, since the other entries take their heights from
    ''' them), with the saved symbology and order. Entries whose layer is not in the map are left out.
    ''' </summary>
    Public Function ETS_OpenProfile(ByVal sFile As String, ByVal chart As chartControl, ByVal pPolyline As IPolyline) As Boolean
        Try
            Dim root = LoadProject(sFile)
            If root Is Nothing OrElse pPolyline Is Nothing Then Return False
            For Each g In SettingGroups
                Dim el = root(g(0))
                If el Is Nothing Then Continue For
                For i = 1 To g.Length - 1
                    Dim v = el(g(i))
                    If v IsNot Nothing AndAlso v.InnerText <> String.Empty Then
                        AppSettingsModule.Settings(g(i)) = FromText(v.InnerText, AppSettingsModule.Settings.Properties(g(i)).PropertyType)
                    End If
                Next
            Next
            chart.configChart()
            chart.ColProfiles.Clear() : chart.ColSymbology.Clear() : chart.colNames.Clear() : chart.ColLabelPoints.Clear()
            chart.activeProfile = String.Empty
            Dim layers As New List(Of XmlElement)
            For Each el As XmlElement In root.SelectNodes(MY_LAYERS & "/" & MY_LAYER)
                layers.Add(el)
            Next
            For Each surfaces In New Boolean() {True, False}
                For Each el In layers.Where(Function(l) (Txt(l, MY_LAYERTYPE) = "surface") = surfaces)
                    Dim o = RebuildLayer(el, pPolyline)
                    If o Is Nothing Then Continue For
                    chart.addProfile(o)
                    Dim sy = el(MY_SYMBOLOGY)
                    If sy Is Nothing Then Continue For
                    Dim ps As Object = chart.ColSymbology(Txt(el, MY_NAME))
                    For i = 0 To SymbologyKeys.GetLength(0) - 1
                        Dim v = GroupOf(sy, SymbologyKeys(i, 0), False)?.Item(SymbologyKeys(i, 1))
                        If v IsNot Nothing AndAlso v.InnerText <> String.Empty Then SetPath(ps, SymbologyKeys(i, 2), v.InnerText)
                    Next
                Next
            Next
            ' The legend keeps the order of the file.
            Dim order = layers.Select(Function(l) Txt(l, MY_NAME)).ToList()
            chart.colNames.Sort(Function(a, b) order.IndexOf(a.pName).CompareTo(order.IndexOf(b.pName)))
            For Each ld In chart.colNames
                ld.pImage = chart.createProfileImage(ld.pName)
            Next
            chart.zoomAll()
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_OpenProfile", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the legend entries of a project in layerCollection (importDef: name, type and an empty
    ''' status when the layer is in the map, else the reason) and gives its project type. False, with
    ''' the reason in message, when the file is not a profile project.
    ''' </summary>
    Public Function ET_OpenImportProjFile(ByVal sFile As String, ByVal layerCollection As Collection, ByRef projType As String, ByRef message As String) As Boolean
        Try
            layerCollection.Clear()
            Dim root = LoadProject(sFile)
            If root Is Nothing Then
                message = "The file is not a profile project."
                Return False
            End If
            projType = Txt(root, MY_PROJECTTYPE)
            Dim inMap As Dictionary(Of String, String) = If(ProfileGenerator.ETS_GetMapLayers(), New Dictionary(Of String, String))
            For Each el As XmlElement In root.SelectNodes(MY_LAYERS & "/" & MY_LAYER)
                Dim sName = Txt(el, MY_NAME)
                Dim sStatus = If(inMap.ContainsKey(sName), String.Empty, "The layer '" & sName & "' is not in the map.")
                layerCollection.Add(New importDef(sName, Txt(el, MY_LAYERTYPE), sStatus))
            Next
            message = String.Empty
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function

    ' A legend entry computed along the line from its saved definition; Nothing when its layer is missing.
    Private Function RebuildLayer(ByVal el As XmlElement, ByVal pPl As IPolyline) As Object
        Dim sName = Txt(el, MY_NAME)
        Select Case Txt(el, MY_LAYERTYPE)
            Case "surface"
                If sName = EmbeddedResources.GetString(94370) Then Return ProfileGenerator.getZProfile(pPl)
                Return ProfileGenerator.gfenlaNiaProfile(sName, pPl)
            Case "inter"
                If LayerQueries.ET_getLayer(sName) Is Nothing Then Return Nothing
                Dim pi As New pInter(sName) With {.NameField = Txt(el, MY_NAMEFIELD), .Type = Txt(el, MY_DISPLAYTYPE),
                                                 .Source = Txt(el, MY_SOURCE), .Surface = Txt(el, MY_SURFACE)}
                pi.pointList = ProfileGenerator.getLayerProfile(pPl, sName, pi.NameField)
                Return pi
            Case "poi"
                If LayerQueries.ET_getLayer(sName) Is Nothing Then Return Nothing
                Dim pp As New pPoint(sName) With {.NameField = Txt(el, MY_NAMEFIELD), .Type = Txt(el, MY_DISPLAYTYPE), .Source = Txt(el, MY_SOURCE),
                                                 .Surface = Txt(el, MY_SURFACE), .Buffer = CSng(Val(Txt(el, MY_BUFFER))),
                                                 .elevationType = Txt(el, MY_ELEVATIONTYPE), .bStacked = (Txt(el, MY_STACKED) = "True"),
                                                 .definitionList = New List(Of graphDefinition)}
                For Each g As XmlElement In el.SelectNodes(MY_DEFINITIONLIST & "/" & MY_GRAPHDEFINITION)
                    pp.definitionList.Add(New graphDefinition(Txt(g, MY_FIELD), Txt(g, MY_TYPE), Txt(g, MY_LABEL), Txt(g, MY_SYMBOL), Txt(g, MY_LINETYPE),
                                                              CInt(Val(Txt(g, MY_FILLCOLOR))), CInt(Val(Txt(g, MY_LINECOLOR))), CInt(Val(Txt(g, MY_SIZE)))))
                Next
                pp.pointList = ProfileGenerator.getLayerProfile(pPl, sName, pp.Surface, pp.NameField, pp.Buffer, pp.Type, pp.elevationType, pp.bStacked, pp.definitionList)
                ' Only points with both heights count for the height range, as when the layer is added.
                Dim valid = pp.pointList.Where(Function(s) s.pHeight <> NODATA AndAlso s.bHeight <> NODATA).ToList()
                pp.MinHeight = If(valid.Count > 0, valid.Min(Function(s) Math.Min(s.bHeight, s.pHeight)), NODATA)
                pp.MaxHeight = If(valid.Count > 0, valid.Max(Function(s) Math.Max(s.bHeight, s.pHeight)), NODATA)
                Return pp
        End Select
        Return Nothing
    End Function

    Private Function LoadProject(ByVal sFile As String) As XmlElement
        Dim doc As New XmlDocument
        doc.Load(sFile)
        If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.Name <> MY_PROJECT Then Return Nothing
        Return doc.DocumentElement
    End Function

    Private Function AddEl(ByVal parent As XmlElement, ByVal key As String, Optional ByVal value As String = Nothing) As XmlElement
        Dim el = parent.OwnerDocument.CreateElement(key)
        If value IsNot Nothing Then el.InnerText = value
        Return parent.AppendChild(el)
    End Function

    ' The symbology group element (the Symbology element itself for ""), made when asked to.
    Private Function GroupOf(ByVal sy As XmlElement, ByVal group As String, ByVal bMake As Boolean) As XmlElement
        If group = String.Empty Then Return sy
        Return If(sy(group), If(bMake, AddEl(sy, group), Nothing))
    End Function

    Private Function Txt(ByVal el As XmlElement, ByVal key As String) As String
        Dim v = el(key)
        Return If(v Is Nothing, String.Empty, v.InnerText)
    End Function

    Private Function ToText(ByVal v As Object) As String
        If v Is Nothing Then Return String.Empty
        Return TypeDescriptor.GetConverter(v).ConvertToInvariantString(v)
    End Function

    Private Function FromText(ByVal s As String, ByVal t As Type) As Object
        Return TypeDescriptor.GetConverter(t).ConvertFromInvariantString(s)
    End Function

    Private Function GetPath(ByVal o As Object, ByVal path As String) As Object
        For Each p In path.Split("."c)
            If o Is Nothing Then Return Nothing
            o = CallByName(o, p, CallType.Get)
        Next
        Return o
    End Function

    Private Sub SetPath(ByVal o As Object, ByVal path As String, ByVal text As String)
        Dim parts = path.Split("."c)
        For i = 0 To parts.Length - 2
            o = CallByName(o, parts(i), CallType.Get)
            If o Is Nothing Then Return
        Next
        Dim pi = o.GetType().GetProperty(parts.Last(), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
        pi.SetValue(o, FromText(text, pi.PropertyType), Nothing)
    End Sub

End Module
End Namespace
