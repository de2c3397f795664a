' Declares only private String constants, grouped by comments into project, layer, control, chart,
' title, X axis, Y axis, line-of-sight, line, fill and symbol sections. Most values repeat the
' constant name without the MY_ prefix in mixed case; for example, MY_CHARTLINECOLOR holds
' "ChartLineColor". A few values break that pattern, and several pairs of constants hold the same
' text.
Namespace RasterTools
Partial Module ProjectKeys
#Region "Line constants"
    '
    'Project(s):
    Private Const MY_PROJECT As String = "Project"
    Private Const MY_VERSION As String = "Version"
    Private Const MY_PROJECTTYPE As String = "ProjectType"
    ''' <summary>
    ''' The value "Title" also begins every value from "TitleText" to "TitleTop" below, so a match
    ''' on leading text alone, rather than on the whole string, could not tell them apart.
    ''' </summary>
    Private Const MY_TITLE As String = "Title"
    '
    'Layer(s):
    Private Const MY_LAYERS As String = "Layers"
    ''' <summary>
    ''' "Layer" differs from MY_LAYERS only by the trailing s and also starts "LayerType" and
    ''' "LayerSymbol". Editing one of these spellings leaves the others unchanged.
    ''' </summary>
    Private Const MY_LAYER As String = "Layer"
    '
    'Layer Control:
    Private Const MY_CONTROL As String = "Control"
    ''' <summary>
    ''' Every Control value starts with the text of MY_CONTROL, "Control", followed by the property
    ''' name, and the second fill color takes a trailing 2, as in "ControlFillColor2".
    ''' </summary>
    Private Const MY_CONTROLFILLTYPE As String = "ControlFillType"
    Private Const MY_CONTROLFILLCOLOR As String = "ControlFillColor"
    Private Const MY_CONTROLFILLCOLOR2 As String = "ControlFillColor2"
    Private Const MY_CONTROLFILLGRADIENTSTYLE As String = "ControlFillGradientStyle"
    Private Const MY_CONTROLFILLHATCHSTYLE As String = "ControlFillHatchStyle"
    Private Const MY_CONTROLFILLTRANSPARENCY As String = "ControlFillTransparency"
    Private Const MY_CONTROLBORDERCOLOR As String = "ControlBorderColor"
    Private Const MY_CONTROLBORDERWIDTH As String = "ControlBorderWidth"
    Private Const MY_CONTROLBORDERSTYLE As String = "ControlBorderStyle"
    '
    'Layer Chart:
    Private Const MY_CHART As String = "Chart"
    ''' <summary>
    ''' The Chart group repeats the Control fill keys with the prefix "Chart" and adds three line
    ''' keys. It has no transparency or border entries.
    ''' </summary>
    Private Const MY_CHARTLINESTYLE As String = "ChartLineStyle"
    Private Const MY_CHARTLINECOLOR As String = "ChartLineColor"
    Private Const MY_CHARTLINEWIDTH As String = "ChartLineWidth"
    Private Const MY_CHARTFILLTYPE As String = "ChartFillType"
    Private Const MY_CHARTFILLCOLOR As String = "ChartFillColor"
    Private Const MY_CHARTFILLCOLOR2 As String = "ChartFillColor2"
    Private Const MY_CHARTFILLGRADIENTSTYLE As String = "ChartFillGradientStyle"
    Private Const MY_CHARTFILLHATCHSTYLE As String = "ChartFillHatchStyle"
    '
    'Title:
    Private Const MY_TITLETEXT As String = "TitleText"
    Private Const MY_TITLEFONT As String = "TitleFont"
    Private Const MY_TITLECOLOR As String = "TitleColor"
    Private Const MY_TITLEBACKCOLOR As String = "TitleBackColor"
    Private Const MY_TITLEBACKFILLTYPE As String = "TitleBackFillType"
    Private Const MY_TITLEBACKLINECOLOR As String = "TitleBackLineColor"
    Private Const MY_TITLEBACKDISPLAY As String = "TitleBackDisplay"
    Private Const MY_TITLEVISIBLE As String = "TitleVisible"
    Private Const MY_TITLELEFT As String = "TitleLeft"
    Private Const MY_TITLETOP As String = "TitleTop"
    '
    'AxisX:
    Private Const MY_AXISX As String = "AxisX"
    Private Const MY_AXISXFONT As String = "AxisXFont"
    Private Const MY_AXISXFONTCOLOR As String = "AxisXFontColor"
    ''' <summary>
    ''' The font keys use the "AxisX" prefix, but the tick and grid keys start with "Xmajor" or
    ''' "Xminor" with a lowercase m. Tick groups have Color, Length, Width and Visible, and grid
    ''' groups have Color, Style, Width and Visible.
    ''' </summary>
    Private Const MY_XMAJORTICKCOLOR As String = "XmajorTickColor"
    Private Const MY_XMAJORTICKLENGTH As String = "XmajorTickLength"
    Private Const MY_XMAJORTICKWIDTH As String = "XmajorTickWidth"
    Private Const MY_XMAJORTICKVISIBLE As String = "XmajorTickVisible"
    Private Const MY_XMINORTICKCOLOR As String = "XminorTickColor"
    Private Const MY_XMINORTICKLENGTH As String = "XminorTickLength"
    Private Const MY_XMINORTICKWIDTH As String = "XminorTickWidth"
    Private Const MY_XMINORTICKVISIBLE As String = "XminorTickVisible"
    Private Const MY_XMAJORGRIDCOLOR As String = "XmajorGridColor"
    Private Const MY_XMAJORGRIDSTYLE As String = "XmajorGridStyle"
    Private Const MY_XMAJORGRIDWIDTH As String = "XmajorGridWidth"
    Private Const MY_XMAJORGRIDVISIBLE As String = "XmajorGridVisible"
    Private Const MY_XMINORGRIDCOLOR As String = "XminorGridColor"
    Private Const MY_XMINORGRIDSTYLE As String = "XminorGridStyle"
    Private Const MY_XMINORGRIDWIDTH As String = "XminorGridWidth"
    Private Const MY_XMINORGRIDVISIBLE As String = "XminorGridVisible"
    '
    'AxisY:
    Private Const MY_AXISY As String = "AxisY"
    ''' <summary>
    ''' The Y axis keys match the X axis set entry for entry, with X replaced by Y in both the
    ''' constant name and the value.
    ''' </summary>
    Private Const MY_AXISYFONT As String = "AxisYFont"
    Private Const MY_AXISYFONTCOLOR As String = "AxisYFontColor"
    Private Const MY_YMAJORTICKCOLOR As String = "YmajorTickColor"
    Private Const MY_YMAJORTICKLENGTH As String = "YmajorTickLength"
    Private Const MY_YMAJORTICKWIDTH As String = "YmajorTickWidth"
    Private Const MY_YMAJORTICKVISIBLE As String = "YmajorTickVisible"
    Private Const MY_YMINORTICKCOLOR As String = "YminorTickColor"
    Private Const MY_YMINORTICKLENGTH As String = "YminorTickLength"
    Private Const MY_YMINORTICKWIDTH As String = "YminorTickWidth"
    Private Const MY_YMINORTICKVISIBLE As String = "YminorTickVisible"
    Private Const MY_YMAJORGRIDCOLOR As String = "YmajorGridColor"
    Private Const MY_YMAJORGRIDSTYLE As String = "YmajorGridStyle"
    Private Const MY_YMAJORGRIDWIDTH As String = "YmajorGridWidth"
    Private Const MY_YMAJORGRIDVISIBLE As String = "YmajorGridVisible"
    Private Const MY_YMINORGRIDCOLOR As String = "YminorGridColor"
    Private Const MY_YMINORGRIDSTYLE As String = "YminorGridStyle"
    Private Const MY_YMINORGRIDWIDTH As String = "YminorGridWidth"
    Private Const MY_YMINORGRIDVISIBLE As String = "YminorGridVisible"
    '
    'Los:
    Private Const MY_LOS As String = "LineOfSight"
    Private Const MY_VISOBSERVEROFFSET As String = "VisObserverOffset"
    Private Const MY_VISTARGETOFFSET As String = "VisTargetOffset"
    Private Const MY_VISCOLORVISIBLE As String = "VisColorVisible"
    Private Const MY_VISCOLORINVISIBLE As String = "VisColorInvisible"
    Private Const MY_VISLINEWIDTH As String = "VisLineWidth"
    Private Const MY_VISLINESTYLE As String = "VisLineStyle"
    ''' <summary>
    ''' The value keeps the shortened form "VisEarthCurv", matching the constant name rather than a
    ''' full word.
    ''' </summary>
    Private Const MY_VISEARTHCURV As String = "VisEarthCurv"
    Private Const MY_VISREFRACTION As String = "VisRefraction"
    Private Const MY_VISRADIO As String = "VisRadio"
    ''' <summary>
    ''' VisRefraction and VisRadio each have a companion key with a Value suffix, so each of these
    ''' options appears as two separate entries.
    ''' </summary>
    Private Const MY_VISREFRACTIONVALUE As String = "VisRefractionValue"
    Private Const MY_VISRADIOVALUE As String = "VisRadioValue"
    Private Const MY_VISDRAWBREAKLINES As String = "VisDrawBreaklines"
    Private Const MY_VISROTATIONANGLE As String = "VisRotationAngle"
    Private Const MY_VISDELETEPREV As String = "VisDeletePrev"
    '
    'Layer:
    Private Const MY_NAME As String = "Name"
    Private Const MY_LAYERTYPE As String = "LayerType"
    Private Const MY_DISPLAYTYPE As String = "DisplayType"
    Private Const MY_SOURCE As String = "Source"
    Private Const MY_SURFACE As String = "Surface"
    Private Const MY_NAMEFIELD As String = "NameField"
    Private Const MY_BUFFER As String = "Buffer"
    Private Const MY_ELEVATIONTYPE As String = "ElevationType"
    Private Const MY_STACKED As String = "Stacked"
    Private Const MY_DEFINITIONLIST As String = "DefinitionList"
    Private Const MY_GRAPHDEFINITION As String = "GraphDefinition"
    Private Const MY_FIELD As String = "Field"
    Private Const MY_TYPE As String = "Type"
    Private Const MY_LABEL As String = "Label"
    Private Const MY_SYMBOL As String = "Symbol"
    Private Const MY_LINETYPE As String = "LineType"
    ''' <summary>
    ''' "FillColor" is the same text as MY_FILLCOLOR_2 in the Fill group, and MY_LINECOLOR below
    ''' equals MY_LINECOLOR_2. The _2 suffix separates only the constant names, not the values.
    ''' </summary>
    Private Const MY_FILLCOLOR As String = "FillColor"
    Private Const MY_LINECOLOR As String = "LineColor"
    Private Const MY_SIZE As String = "Size"
    Private Const MY_SYMBOLOGY As String = "Symbology"
    Private Const MY_SYMBOLOGYTYPE As String = "SymbologyType"
    '
    Private Const MY_LINE As String = "Line"
    Private Const MY_LINEWIDTH As String = "LineWidth"
    Private Const MY_LINECOLOR_2 As String = "LineColor"
    Private Const MY_LINESTYLE As String = "LineStyle"
    Private Const MY_LINEVISIBLE As String = "LineVisible"
    '
    Private Const MY_FILL As String = "Fill"
    ''' <summary>
    ''' In the Fill group the hatch and gradient keys end without Style, as "FillHatch" and
    ''' "FillGradient". The Control and Chart groups use "FillHatchStyle" and "FillGradientStyle"
    ''' instead.
    ''' </summary>
    Private Const MY_FILLTYPE As String = "FillType"
    Private Const MY_FILLCOLOR_2 As String = "FillColor"
    Private Const MY_FILLCOLOR2_2 As String = "FillColor2"
    Private Const MY_FILLHATCH As String = "FillHatch"
    Private Const MY_FILLGRADIENT As String = "FillGradient"
    Private Const MY_FILLTRANSPARENCY As String = "FillTransparency"
    '
    Private Const MY_SYMBOL_2 As String = "Symbol"
    Private Const MY_SYMBOLBORDER As String = "SymbolBorder"
    Private Const MY_SYMBOLLINEWIDTH As String = "SymbolLineWidth"
    Private Const MY_SYMBOLLINECOLOR As String = "SymbolLineColor"
    Private Const MY_SYMBOLLINESTYLE As String = "SymbolLineStyle"
    Private Const MY_SYMBOLLINEVISIBLE As String = "SymbolLineVisible"
    '
    Private Const MY_SYMBOLFILL As String = "SymbolFill"
    ''' <summary>
    ''' The symbol fill keys repeat the Fill group entries with the prefix "SymbolFill", including
    ''' the trailing 2 on the second color and the hatch and gradient names without Style.
    ''' </summary>
    Private Const MY_SYMBOLFILLTYPE As String = "SymbolFillType"
    Private Const MY_SYMBOLFILLCOLOR As String = "SymbolFillColor"
    Private Const MY_SYMBOLFILLCOLOR2 As String = "SymbolFillColor2"
    Private Const MY_SYMBOLFILLHATCH As String = "SymbolFillHatch"
    Private Const MY_SYMBOLFILLGRADIENT As String = "SymbolFillGradient"
    Private Const MY_SYMBOLFILLTRANSPARENCY As String = "SymbolFillTransparency"
    Private Const MY_SYMBOLSIZE As String = "SymbolSize"
    Private Const MY_SYMBOLTYPE As String = "SymbolType"
    Private Const MY_SYMBOLPOINTVISIBLE As String = "SymbolPointVisible"
    Private Const MY_SYMBOLFONT As String = "SymbolFont"
    Private Const MY_SYMBOLFONTFAMILY As String = "SymbolFontFamily"
    Private Const MY_SYMBOLFONTSIZE As String = "SymbolFontSize"
    Private Const MY_SYMBOLFONTSTYLE As String = "SymbolFontStyle"
    Private Const MY_SYMBOLFONTUNIT As String = "SymbolFontUnit"
    Private Const MY_SYMBOLLABELCOLOR As String = "SymbolLabelColor"
    Private Const MY_SYMBOLLABELBACKGROUND As String = "SymbolLabelBackground"
    Private Const MY_SYMBOLLABELBORDER As String = "SymbolLabelBorder"
    Private Const MY_SYMBOLPRECISION As String = "SymbolPrecision"
    Private Const MY_SYMBOLBACKDISPLAY As String = "SymbolBackDisplay"
    Private Const MY_SYMBOLLABELVISIBLE As String = "SymbolLabelVisible"
    Private Const MY_SYMBOLLABELFROMNAME As String = "SymbolLabelFromName"
    Private Const MY_SYMBOLLABELPOSITION As String = "SymbolLabelPosition"
    Private Const MY_SYMBOLVERTICAL As String = "SymbolVertical"
    ''' <summary>
    ''' The Vertical keys carry no Symbol prefix. "SymbolVerticalVisible" and "VerticalVisible" are
    ''' still distinct values, so they form two separate visibility keys.
    ''' </summary>
    Private Const MY_VERTICALWIDTH As String = "VerticalWidth"
    Private Const MY_VERTICALCOLOR As String = "VerticalColor"
    Private Const MY_VERTICALSTYLE As String = "VerticalStyle"
    Private Const MY_VERTICALVISIBLE As String = "VerticalVisible"
    Private Const MY_SYMBOLVERTICALVISIBLE As String = "SymbolVerticalVisible"
    ''' <summary>
    ''' "SymbolVisible" is its own value, separate from "SymbolPointVisible", "SymbolLabelVisible"
    ''' and "SymbolLineVisible" above.
    ''' </summary>
    Private Const MY_SYMBOLVISIBLE As String = "SymbolVisible"
    '
    Private Const MY_PROFILEVISIBLE As String = "ProfileVisible"
    Private Const MY_LABELPOINTS As String = "LabelPoints"
    '
    Private Const MY_LAYERSYMBOL As String = "LayerSymbol"
#End Region
End Module
End Namespace
