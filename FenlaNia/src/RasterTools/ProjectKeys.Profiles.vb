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
    Public Function ETS_SaveProfile(ByVal sFile As String, ByVal sType As String, ByVal pChart As chartControl) As Boolean
        Try
            Dim pDoc As New XmlDocument
            Dim pRoot As XmlElement = pDoc.AppendChild(pDoc.CreateElement(MY_PROJECT))
            AddEl(pRoot, MY_VERSION, PROJECT_VERSION)
            AddEl(pRoot, MY_PROJECTTYPE, sType)
            AddEl(pRoot, MY_TITLE, IO.Path.GetFileNameWithoutExtension(sFile))
            For Each arrGroup As String() In SettingGroups
                Dim pGroupEl As XmlElement = AddEl(pRoot, arrGroup(0))
                For i As Integer = 1 To arrGroup.Length - 1
                    AddEl(pGroupEl, arrGroup(i), ToText(AppSettingsModule.Settings(arrGroup(i))))
                Next
            Next
            Dim pLayers As XmlElement = AddEl(pRoot, MY_LAYERS)
            For Each pLayerDef As layerDef In pChart.colNames
                Dim pObj As Object = pChart.ColProfiles(pLayerDef.pName)
                Dim pEl As XmlElement = AddEl(pLayers, MY_LAYER)
                AddEl(pEl, MY_NAME, pLayerDef.pName)
                AddEl(pEl, MY_LAYERTYPE, pLayerDef.pType)
                AddEl(pEl, MY_DISPLAYTYPE, pObj.Type)
                AddEl(pEl, MY_SOURCE, pObj.Source)
                If TypeOf pObj Is pInter OrElse TypeOf pObj Is pPoint Then
                    AddEl(pEl, MY_SURFACE, pObj.Surface)
                    AddEl(pEl, MY_NAMEFIELD, pObj.NameField)
                End If
                Dim pPnt As pPoint = TryCast(pObj, pPoint)
                If pPnt IsNot Nothing Then
                    AddEl(pEl, MY_BUFFER, ToText(pPnt.Buffer))
                    AddEl(pEl, MY_ELEVATIONTYPE, pPnt.elevationType)
                    AddEl(pEl, MY_STACKED, ToText(pPnt.bStacked))
                    Dim pDefList As XmlElement = AddEl(pEl, MY_DEFINITIONLIST)
                    Dim lstDefs As List(Of graphDefinition) = pPnt.definitionList
                    If lstDefs Is Nothing Then lstDefs = New List(Of graphDefinition)
                    For Each pDef As graphDefinition In lstDefs
                        Dim pDefEl As XmlElement = AddEl(pDefList, MY_GRAPHDEFINITION)
                        AddEl(pDefEl, MY_FIELD, pDef.pField)
                        AddEl(pDefEl, MY_TYPE, pDef.pType)
                        AddEl(pDefEl, MY_LABEL, pDef.pLabel)
                        AddEl(pDefEl, MY_SYMBOL, pDef.pSymbol)
                        AddEl(pDefEl, MY_LINETYPE, pDef.lineType)
                        AddEl(pDefEl, MY_FILLCOLOR, ToText(pDef.pColor.ToArgb))
                        AddEl(pDefEl, MY_LINECOLOR, ToText(pDef.pColor2.ToArgb))
                        AddEl(pDefEl, MY_SIZE, ToText(pDef.pSize))
                    Next
                End If
                If pChart.ColSymbology.Contains(pLayerDef.pName) Then
                    Dim pSymb As Object = pChart.ColSymbology(pLayerDef.pName)
                    Dim pSymbEl As XmlElement = AddEl(pEl, MY_SYMBOLOGY)
                    For i As Integer = 0 To SymbologyKeys.GetLength(0) - 1
                        AddEl(GroupOf(pSymbEl, SymbologyKeys(i, 0), True), SymbologyKeys(i, 1), ToText(GetPath(pSymb, SymbologyKeys(i, 2))))
                    Next
                End If
            Next
            pDoc.Save(sFile)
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
    Public Function ETS_OpenProfile(ByVal sFile As String, ByVal pChart As chartControl, ByVal pPolyline As IPolyline) As Boolean
        Try
            Dim pRoot As XmlElement = LoadProject(sFile)
            If pRoot Is Nothing OrElse pPolyline Is Nothing Then Return False
            For Each arrGroup As String() In SettingGroups
                Dim pGroupEl As XmlElement = pRoot(arrGroup(0))
                If pGroupEl Is Nothing Then Continue For
                For i As Integer = 1 To arrGroup.Length - 1
                    Dim pValue As XmlElement = pGroupEl(arrGroup(i))
                    If pValue IsNot Nothing AndAlso pValue.InnerText <> String.Empty Then
                        AppSettingsModule.Settings(arrGroup(i)) = FromText(pValue.InnerText, AppSettingsModule.Settings.Properties(arrGroup(i)).PropertyType)
                    End If
                Next
            Next
            pChart.configChart()
            pChart.ColProfiles.Clear()
            pChart.ColSymbology.Clear()
            pChart.colNames.Clear()
            pChart.ColLabelPoints.Clear()
            pChart.activeProfile = String.Empty
            Dim lstLayers As New List(Of XmlElement)
            For Each pEl As XmlElement In pRoot.SelectNodes(MY_LAYERS & "/" & MY_LAYER)
                lstLayers.Add(pEl)
            Next
            For Each bSurfaces As Boolean In New Boolean() {True, False}
                For Each pEl As XmlElement In lstLayers
                    If (Txt(pEl, MY_LAYERTYPE) = "surface") <> bSurfaces Then Continue For
                    Dim pObj As Object = RebuildLayer(pEl, pPolyline)
                    If pObj Is Nothing Then Continue For
                    pChart.addProfile(pObj)
                    Dim pSymbEl As XmlElement = pEl(MY_SYMBOLOGY)
                    If pSymbEl Is Nothing Then Continue For
                    Dim pSymb As Object = pChart.ColSymbology(Txt(pEl, MY_NAME))
                    For i As Integer = 0 To SymbologyKeys.GetLength(0) - 1
                        Dim pValue As XmlElement = Nothing
                        Dim pGroupEl As XmlElement = GroupOf(pSymbEl, SymbologyKeys(i, 0), False)
                        If pGroupEl IsNot Nothing Then pValue = pGroupEl.Item(SymbologyKeys(i, 1))
                        If pValue IsNot Nothing AndAlso pValue.InnerText <> String.Empty Then SetPath(pSymb, SymbologyKeys(i, 2), pValue.InnerText)
                    Next
                Next
            Next
            ' The legend keeps the order of the file.
            Dim lstOrder As New List(Of String)
            For Each pEl As XmlElement In lstLayers
                lstOrder.Add(Txt(pEl, MY_NAME))
            Next
            pChart.colNames.Sort(New ProjectLayerOrderComparer(lstOrder))
            For Each pLayerDef As layerDef In pChart.colNames
                pLayerDef.pImage = pChart.createProfileImage(pLayerDef.pName)
            Next
            pChart.zoomAll()
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_OpenProfile", False)
            Return False
        End Try
    End Function

    ' Compares legend entries by the place of their names in the project file.
    Private Class ProjectLayerOrderComparer
        Implements IComparer(Of layerDef)

        Private ReadOnly m_lstOrder As List(Of String)

        Public Sub New(ByVal lstOrder As List(Of String))
            m_lstOrder = lstOrder
        End Sub

        Public Function Compare(ByVal pFirst As layerDef, ByVal pSecond As layerDef) As Integer Implements IComparer(Of layerDef).Compare
            Return m_lstOrder.IndexOf(pFirst.pName).CompareTo(m_lstOrder.IndexOf(pSecond.pName))
        End Function
    End Class

    ''' <summary>
    ''' Lists the legend entries of a project in pLayerCollection (importDef: name, type and an empty
    ''' status when the layer is in the map, else the reason) and gives its project type. False, with
    ''' the reason in sMessage, when the file is not a profile project.
    ''' </summary>
    Public Function ET_OpenImportProjFile(ByVal sFile As String, ByVal pLayerCollection As Collection, ByRef sProjType As String, ByRef sMessage As String) As Boolean
        Try
            pLayerCollection.Clear()
            Dim pRoot As XmlElement = LoadProject(sFile)
            If pRoot Is Nothing Then
                sMessage = "The file is not a profile project."
                Return False
            End If
            sProjType = Txt(pRoot, MY_PROJECTTYPE)
            Dim pInMap As Dictionary(Of String, String) = ProfileGenerator.ETS_GetMapLayers()
            If pInMap Is Nothing Then pInMap = New Dictionary(Of String, String)
            For Each pEl As XmlElement In pRoot.SelectNodes(MY_LAYERS & "/" & MY_LAYER)
                Dim sName As String = Txt(pEl, MY_NAME)
                Dim sStatus As String
                If pInMap.ContainsKey(sName) Then
                    sStatus = String.Empty
                Else
                    sStatus = "The layer '" & sName & "' is not in the map."
                End If
                pLayerCollection.Add(New importDef(sName, Txt(pEl, MY_LAYERTYPE), sStatus))
            Next
            sMessage = String.Empty
            Return True
        Catch ex As Exception
            sMessage = ex.Message
            Return False
        End Try
    End Function

    ' A legend entry computed along the line from its saved definition; Nothing when its layer is missing.
    Private Function RebuildLayer(ByVal pEl As XmlElement, ByVal pPl As IPolyline) As Object
        Dim sName As String = Txt(pEl, MY_NAME)
        Select Case Txt(pEl, MY_LAYERTYPE)
            Case "surface"
                If sName = EmbeddedResources.GetString(94370) Then Return ProfileGenerator.getZProfile(pPl)
                Return ProfileGenerator.gfenlaNiaProfile(sName, pPl)
            Case "inter"
                If LayerQueries.ET_getLayer(sName) Is Nothing Then Return Nothing
                Dim pInt As New pInter(sName) With {.NameField = Txt(pEl, MY_NAMEFIELD), .Type = Txt(pEl, MY_DISPLAYTYPE),
                                                 .Source = Txt(pEl, MY_SOURCE), .Surface = Txt(pEl, MY_SURFACE)}
                pInt.pointList = ProfileGenerator.getLayerProfile(pPl, sName, pInt.NameField)
                Return pInt
            Case "poi"
                If LayerQueries.ET_getLayer(sName) Is Nothing Then Return Nothing
                Dim pPnt As New pPoint(sName) With {.NameField = Txt(pEl, MY_NAMEFIELD), .Type = Txt(pEl, MY_DISPLAYTYPE), .Source = Txt(pEl, MY_SOURCE),
                                                 .Surface = Txt(pEl, MY_SURFACE), .Buffer = CSng(Val(Txt(pEl, MY_BUFFER))),
                                                 .elevationType = Txt(pEl, MY_ELEVATIONTYPE), .bStacked = (Txt(pEl, MY_STACKED) = "True"),
                                                 .definitionList = New List(Of graphDefinition)}
                For Each pDefEl As XmlElement In pEl.SelectNodes(MY_DEFINITIONLIST & "/" & MY_GRAPHDEFINITION)
                    pPnt.definitionList.Add(New graphDefinition(Txt(pDefEl, MY_FIELD), Txt(pDefEl, MY_TYPE), Txt(pDefEl, MY_LABEL), Txt(pDefEl, MY_SYMBOL), Txt(pDefEl, MY_LINETYPE),
                                                              CInt(Val(Txt(pDefEl, MY_FILLCOLOR))), CInt(Val(Txt(pDefEl, MY_LINECOLOR))), CInt(Val(Txt(pDefEl, MY_SIZE)))))
                Next
                pPnt.pointList = ProfileGenerator.getLayerProfile(pPl, sName, pPnt.Surface, pPnt.NameField, pPnt.Buffer, pPnt.Type, pPnt.elevationType, pPnt.bStacked, pPnt.definitionList)
                ' Only points with both heights count for the height range, as when the layer is added.
                ' A NaN height makes the lowest NaN and is passed over for the highest.
                Dim sngMin As Single = NODATA
                Dim sngMax As Single = NODATA
                Dim bFound As Boolean = False
                For Each obPoint As sPoint In pPnt.pointList
                    If obPoint.pHeight = NODATA OrElse obPoint.bHeight = NODATA Then Continue For
                    Dim sngLow As Single = Math.Min(obPoint.bHeight, obPoint.pHeight)
                    Dim sngHigh As Single = Math.Max(obPoint.bHeight, obPoint.pHeight)
                    If Not bFound Then
                        sngMin = sngLow
                        sngMax = sngHigh
                        bFound = True
                    Else
                        If sngLow < sngMin OrElse Single.IsNaN(sngLow) Then sngMin = sngLow
                        If sngHigh > sngMax OrElse Single.IsNaN(sngMax) Then sngMax = sngHigh
                    End If
                Next
                pPnt.MinHeight = sngMin
                pPnt.MaxHeight = sngMax
                Return pPnt
        End Select
        Return Nothing
    End Function

    Private Function LoadProject(ByVal sFile As String) As XmlElement
        Dim pDoc As New XmlDocument
        pDoc.Load(sFile)
        If pDoc.DocumentElement Is Nothing OrElse pDoc.DocumentElement.Name <> MY_PROJECT Then Return Nothing
        Return pDoc.DocumentElement
    End Function

    Private Function AddEl(ByVal pParent As XmlElement, ByVal sKey As String, Optional ByVal sValue As String = Nothing) As XmlElement
        Dim pEl As XmlElement = pParent.OwnerDocument.CreateElement(sKey)
        If sValue IsNot Nothing Then pEl.InnerText = sValue
        Return pParent.AppendChild(pEl)
    End Function

    ' The symbology group element (the Symbology element itself for ""), made when asked to.
    Private Function GroupOf(ByVal pSymbEl As XmlElement, ByVal sGroup As String, ByVal bMake As Boolean) As XmlElement
        If sGroup = String.Empty Then Return pSymbEl
        Dim pGroupEl As XmlElement = pSymbEl(sGroup)
        If pGroupEl Is Nothing AndAlso bMake Then pGroupEl = AddEl(pSymbEl, sGroup)
        Return pGroupEl
    End Function

    Private Function Txt(ByVal pEl As XmlElement, ByVal sKey As String) As String
        Dim pValue As XmlElement = pEl(sKey)
        If pValue Is Nothing Then Return String.Empty
        Return pValue.InnerText
    End Function

    Private Function ToText(ByVal pValue As Object) As String
        If pValue Is Nothing Then Return String.Empty
        Return TypeDescriptor.GetConverter(pValue).ConvertToInvariantString(pValue)
    End Function

    Private Function FromText(ByVal sText As String, ByVal pType As Type) As Object
        Return TypeDescriptor.GetConverter(pType).ConvertFromInvariantString(sText)
    End Function

    Private Function GetPath(ByVal pObj As Object, ByVal sPath As String) As Object
        For Each sPart As String In sPath.Split("."c)
            If pObj Is Nothing Then Return Nothing
            pObj = CallByName(pObj, sPart, CallType.Get)
        Next
        Return pObj
    End Function

    Private Sub SetPath(ByVal pObj As Object, ByVal sPath As String, ByVal sText As String)
        Dim arrParts() As String = sPath.Split("."c)
        For i As Integer = 0 To arrParts.Length - 2
            pObj = CallByName(pObj, arrParts(i), CallType.Get)
            If pObj Is Nothing Then Return
        Next
        Dim pProp As Reflection.PropertyInfo = pObj.GetType().GetProperty(arrParts(arrParts.Length - 1), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
        pProp.SetValue(pObj, FromText(sText, pProp.PropertyType), Nothing)
    End Sub

End Module
End Namespace
