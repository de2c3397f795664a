' Named constants of the commands, map tools and wizard forms.
Namespace FenlaNia
    ' The raster formats and the "OK" answer of TempRasterManager.ETG_GetUserRasterName / ETG_IsValidRasterName.
    Friend NotInheritable Class ResourcesString
        Public Const strGRID As String = "GRID"
        Public Const strIMG As String = "IMAGINE Image"
        Public Const strTIF As String = "TIFF"
        Public Const strOK As String = "OK"
        Public Const strCapError As String = "Error"
        Public Const strCapConfirm As String = "Confirm"
        Public Const strETFormCancel As String = "Do you want to close the wizard?"
        Public Const strFlowDirDinfTitle As String = "Flow Direction (D-Infinity)"
        Public Const strHelpTextETG_GenerateFlowDirDinf As String = "Select the elevation raster and the output raster, then press Finish to calculate the D-Infinity flow direction."
        Public Const strLogTitle As String = "Flow direction (D-Infinity) started"
        Public Const strFuncCompletedOK As String = "The function completed successfully."
        Public Const strErrorUnknown As String = "The function terminated with an unknown error."
        Public Const strErrTerminatedWithErrors As String = " The function terminated with errors: "
        Public Const strSelectOutputRaster As String = "Select the output raster"
    End Class

    Friend NotInheritable Class ETS_Constants
        Public Const sRegKeyFormat As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"
        Public Const c_sPCatSurface As String = "FenlaNia Surface"
        Public Const STitle_ProfileByGraphic As String = "Profile from Graphic"
        Public Const CMD_NAME_GRAPHICS_PROFILE As String = "ETS_ProfileGraphic"
        Public Const sGRAPHICTitle As String = "Select Graphics"
        Public Const CMD_NAME_GRAPHICS As String = "ETS_SelectGraphics"
        Public Const ETS_HELP_FILE As String = "FenlaNia-Help.chm"
        ' LayerQueries.ET_GfenlaNiaLayers type for raster and TIN surfaces.
        Public Const sSurfaceLayers As String = "IntegrateSurface"
        Public Const Profile As String = "Profile"
        Public Const SSelectPlease As String = "Please select a graphic line or polygon with a single part."
        Public Const SUseProArC As String = "Please select a line or polygon graphic."
        Public Const sGRAPHICS As String = "Graphics"
        Public Const TOOLBOX_COMMON_FIELDS As String = "{E2C412CD-FB36-4EA2-9F22-0EA49C321DC9}"
        Public Const MultiValueSeparator As String = ";"
        Public Const GP_DTTinLayer As String = ET_GPUtilities.Get_GP_ArcGIS_TinLayer_DataType_Name
        Public Const GP_DTTin As String = ET_GPUtilities.Get_GP_ArcGIS_Tin_DataType_Name
        Public Const FN_NORM_VOLUME As String = "NORM_VOL"
        Public Const FN_ADDED_VOLUME As String = "ADD_VOL"
        Public Const FN_PROJ_AREA As String = "PROJ_AREA"
        Public Const FN_REAL_VOL As String = "REAL_VOL"
    End Class

    Friend NotInheritable Class ET_Constants
        Public Const GraphicProfile As String = "GraphicProfile"
        ' LayerQueries.ET_GetProjectedFL type for every feature layer, and ET_GfenlaNiaLayers type for raster surfaces.
        Public Const FLMultipointPointBreakline As String = "Tin"
        Public Const URLSurfaceDataset As String = "Einzelsurface"
        Public Const HIDZonalStatistics As String = "IDH_ZONALSTATISTICS.htm"
        Public Const c_strDialogClose As String = "Do you want to close the wizard?"
        Public Const c_strDialogCancel As String = "Cancel"
        Public Const c_strLogfileCreatedBy As String = "Zonal statistics started"
        Public Const c_strLogfileEnd As String = "Zonal statistics cancelled"
        Public Const c_strDialogSuccess As String = "The function completed successfully."
        Public Const c_strLogfileSuccess As String = "The function completed successfully."
        Public Const c_strInsertBlankLine As String = " "
        Public Const c_blanc2 As String = "  "
        Public Const appETG_Zonal As String = "Zonal Statistics Output"
    End Class

    Friend NotInheritable Class ETString
        Public Const ETS_PolylineOnSurface_caption As String = "Polyline on Surface"
        Public Const ETS_PolylineOnSurface_name As String = "ETS_PolylineOnSurface"
        Public Const ET_PolylineOnSurface_caption As String = ETS_PolylineOnSurface_caption
        Public Const ET_PolylineOnSurface_Consructor As String = "ETS_PolylineOnSurface.New"
        Public Const ET_PolylineOnSurface_OnCreate As String = "ETS_PolylineOnSurface.OnCreate"
        Public Const ET_PolylineOnSurface_msgBox As String = "Polyline on Surface: "
        Public Const ET_PolylineOnSurface_onClick1 As String = "ETS_PolylineOnSurface.OnClick"
        Public Const ET_SamplePolyline_onKeyDown As String = "ETS_PolylineOnSurface.OnKeyDown"
        Public Const ET_PolylineOnSurface_OnMouseDown As String = "ETS_PolylineOnSurface.OnMouseDown"
        Public Const ET_PolylineOnSurface_OnMouseMove As String = "ETS_PolylineOnSurface.OnMouseMove"
        Public Const ET_PolylineOnSurface_OnDblClick As String = "ETS_PolylineOnSurface.OnDblClick"
    End Class

    Friend NotInheritable Class EtsStrings
        Public Const ImplementedCommand As String = ETS_Constants.sRegKeyFormat
        Public Const SurfaceAnalyst As String = ETS_Constants.c_sPCatSurface
        Public Const EtsHelpFile As String = ETS_Constants.ETS_HELP_FILE
        Public Const LabelPolylineCreateOnSurface As String = "Create polyline on surface"
        Public Const LayerNamePolylineCreateOnSurface As String = "Polylines on Surface"
    End Class

    Friend NotInheritable Class ModEtgConstants
        Public Const SHP_POINTSTATISTICS_NAME As String = "Point Statistics"
        Public Const SHP_POINTSTATISTICS_DESCRIPTION As String = "Select the point layer, the raster and the output, then press Finish to calculate the point statistics."
        Public Const LOGMODULETEXT_EXECSTATUS As String = "Execution started"
        Public Const ETG_LOGMESSAGE034 As String = "Processing up to $@NUMROWS@$ features"
        Public Const ETG_MESSAGE076 As String = "The function completed successfully."
        Public Const ETG_MESSAGE057 As String = "The function terminated with errors."
        Public Const ET_HTML_LOGMODULETEXT_EXECREPORT As String = " "
        Public Const LOGMODULETEXT_ERROR As String = " Error: "
        Public Const LOGMODULETEXT_ABORT As String = " The process was aborted."
        Public Const ET_SHPPOINTSTATISTIC_DEFCLASSIFICATION As String = "Point Statistics Output"
    End Class

    Friend NotInheritable Class ET_ErrorCodes
        Public Const ET_ER_LAYNONE As String = "No suitable layer was found in the active data frame."
        Public Const ET_ER_WIZARDEXIT As String = "Do you want to close the wizard?"
    End Class

    Friend NotInheritable Class STConst
        Public Const cSPACE As String = " "
        Public Const cSEP1 As String = "----------------------------------------"
    End Class

    Friend NotInheritable Class ETtypes
        Public Const hlpETStart As String = "IDH_TINVOLUME.htm"
        Public Const LOG_process As String = "Volume calculation started"
        Public Const LOG_action As String = " "
    End Class

    Friend NotInheritable Class ETS_ErrorMsgs
        Public Const ETS_GeneralError As String = "Error: "
        Friend NotInheritable Class ETS_OptFormMethod
            Public Const init As String = ":init"
            Public Const profile As String = ":initProfileProperties"
            Public Const initList As String = ":initListBoxes"
        End Class
    End Class

    Friend NotInheritable Class cETGeneralLiterals
        Public Const ET_ETS_Caption As String = "FenlaNia"
        Public Const ET_Help As String = "FenlaNia Help"
    End Class

    Friend NotInheritable Class gEtsErrStrs
        Public Const ET_ErrShortDescrip As String = "Error: "
    End Class

    Friend NotInheritable Class ResourcesETS
        Public Const g_msg_LoadFenlaNia As String = "FenlaNia could not be loaded: "
    End Class

    ' Messages and names of the fill-depressions wizard.
    Friend NotInheritable Class modCommonErrorTexts
        Public Const c_ErrNoInputRaster As String = "No input raster was found."
        Public Const c_ErrNoValidInputLayer As String = "There is no valid raster layer in the map."
        Public Const c_ToolName As String = "Fill Depressions"
        Public Const c_ErrNoRasterCache As String = "Some raster layers cannot be used. Remove them from the map to make them available."
        Public Const c_ErrCancel As String = "Do you want to close the wizard?"
        Public Const c_WarnTitle As String = "Warning"
    End Class

    ' Raster formats as ETG_GetUserRasterName returns them.
    Friend NotInheritable Class modErrorTexts
        Public Const c_ErrGDB As String = "FGDB_GRID"
        Public Const c_ErrGRID As String = "GRID"
        Public Const c_ErrIMG As String = "IMAGINE Image"
        Public Const c_ErrTitle As String = "Error"
    End Class

    Friend NotInheritable Class g_oLic
        ' LayerQueries.ET_GetProjectedFL type for every feature layer.
        Public Const g_oLicenses As String = "Tin"
    End Class

    Friend NotInheritable Class g_oMsg
        Public Const NoProjectedFeatureLayers As String = "There is no feature layer with a projected coordinate system in the map."
        Public Const NoFeatureLayersinMap As String = "There is no suitable layer in the map."
        Public Const ReflectionPoint As String = "Sample to Raster"
        Public Const RASTER_LAYER_FILTER As String = "All"
        Public Const NoRasterLayerVal As String = "Some raster layers cannot be used. Remove them from the map to make them available."
        Public Const FORMAT_GRID As String = "GRID"
        Public Const FORMAT_ASCII As String = "ASCII"
        Public Const FORMAT_FG As String = "FGDB_GRID"
        Public Const FORMAT_GRID_ONLY As String = "GRID"
        Public Const FORMAT_ASCII_ONLY As String = "ASCII"
        Public Const SAMPLE_TO_RASTER As String = "Sample to Raster"
        Public Const RASTER_VOLUME_HELP As String = "Select the input layers and the output raster, then press Finish."
        Public Const HLP As String = "IDH_SAMPLETORASTER.htm"
        Public Const DoYouWantToExitThisWizard As String = "Do you want to close the wizard?"
        Public Const QuestionTitle As String = "Question"
        Public Const OK As String = "OK"
        Public Const START_PROCESSING As String = "Processing started"
        Public Const END_PROCESSING_MSG As String = "The function completed successfully."
        Public Const END_PROCESSING As String = "The function completed successfully."
        Public Const START_WRITING_TO_LOG As String = " "
        Public Const NO_EXTRACTED_RASTER As String = "No raster was extracted."
        Public Const SPACE4 As String = "    "
        Public Const FeatLNotExit As String = "The selected layer does not exist."
        Public Const ENTER_NEW_RASTER As String = "Enter the new raster"
    End Class

    Friend NotInheritable Class ET_ERROR_CODES
        Public Const ET_ER_READONLY As String = "The output folder is read-only."
    End Class

    Friend NotInheritable Class FENLANIATYPES
        ' LayerQueries.ET_GfenlaNiaLayers type for TIN layers.
        Public Const SUF_ZPOLYGON As String = "Surface_Tin"
    End Class

    Friend NotInheritable Class HelpFileIndex
        Public Const FenlaNia As String = "IDH_CREATESTREAMRASTER.htm"
    End Class

    Friend NotInheritable Class LayerAnnotation
        Public Const pDIRD8 As String = "Raster"
        Public Const pMsg071 As String = "There is no flow direction raster in the map."
        Public Const pMsg870 As String = "Some raster layers cannot be used. Remove them from the map to make them available."
        Public Const pSTREAMLINKS As String = "Select the output stream link raster"
    End Class

    ' Messages by name, read from My/Resources.resx.
    Friend NotInheritable Class gApp
        Public Shared Function Messages(ByVal sKey As String) As String
            Return Global.My.Resources.Resources.ResourceManager.GetString(sKey)
        End Function
    End Class

    ' Numbered hidden strings.
    Friend NotInheritable Class rstMsgs
        Public Shared Function GetMsg(ByVal iID As Integer) As String
            Return Global.RasterTools.EmbeddedResources.GetString(iID)
        End Function
    End Class

    ' Read as FenlaNia.Resources (zacNNNN: numbered hidden strings) and, from the chart, as resources.
    Friend NotInheritable Class Resources
        ' The category of profile points that carry no symbol category.
        Public Const resISNo As String = "No"
        Public Shared ReadOnly Property zac3411 As String
            Get
                Return Global.RasterTools.EmbeddedResources.GetString(3411)
            End Get
        End Property
        Public Shared ReadOnly Property zac2576 As String
            Get
                Return Global.RasterTools.EmbeddedResources.GetString(2576)
            End Get
        End Property
        Public Shared ReadOnly Property zac2607 As String
            Get
                Return Global.RasterTools.EmbeddedResources.GetString(2607)
            End Get
        End Property
        Public Shared ReadOnly Property zac2564 As String
            Get
                Return Global.RasterTools.EmbeddedResources.GetString(2564)
            End Get
        End Property
    End Class

    ' The location of a label on the profile line, by the tens digit of labelPosition.
    Friend NotInheritable Class Lookup
        Public Shared Function getLocationOnLine(ByVal iPosition As Integer) As String
            Select Case iPosition
                Case 10
                    Return "After"
                Case 20
                    Return "Before"
                Case Else
                    Return "None"
            End Select
        End Function
    End Class
End Namespace

' Shared by ET, ETM and ES; FenlaNia.ET also holds the hidden-string lookup localize.
Namespace FenlaNia.ET
    Friend Module ETNames
        ' The format names ETG_GetUserRasterName returns.
        Public Const RegSel As String = "GRID"
        Public Const grid As String = "IMAGINE Image"
        Public Const appErrorMsg As String = "Error: "
        ' LayerQueries.ET_GetProjectedFL type for polygon layers.
        Public Const g_str_DescSL_Box As String = "Modellgrenzen"
        Public Const ST_LAYERS_FC_SPATIAL As String = "Shapefile (*.shp)|*.shp"
        Public Const ToolBoxLabelText As String = "Slope from Esri TIN"
        Public Const HelpFile As String = "\FenlaNia-Help.chm"
        Public Const XMLFile As String = "SlopeFromEsriTIN.xml"
        Public Const Name As String = "SlopeFromEsriTIN"
        Public Const ETS_constPercent_Rise As String = "PERCENT_RISE"
        Public Const ETS_constDegree As String = "DEGREE"
        Public ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                Return Global.My.Resources.Resources.ResourceManager
            End Get
        End Property
    End Module

    Friend NotInheritable Class param
        Public Const DefaultMsgBoxTitle As String = "FenlaNia"
    End Class

    Friend NotInheritable Class localize
        Public Shared Function ct(ByVal iID As Integer) As String
            Return Global.RasterTools.EmbeddedResources.GetString(iID)
        End Function
    End Class

    ' et_TIN and et_GRID are the layer kinds LayerQueries.FenlaNiaLayerType returns.
    Friend Class ETStringTable
        Public Const et_TIN As String = "Tin"
        Public Const et_GRID As String = "Surface_Feature"
        Public Const et_FormatError As String = "Error"
        Public Const et_CancelConfirm As String = "Do you want to close the wizard?"
        Public Const et_CancelDialogTitle As String = "Cancel"
        Public Const et_FCAlreadyExist1 As String = "The feature class "
        Public Const et_FCAlreadyExist2 As String = " already exists and will be replaced."
        Public Const et_Started As String = "Conversion started"
        Public Const et_Completed As String = "The function completed successfully."
        Public Const et_FeatureClass As String = "Feature class"
        Public Const et_Created As String = "created"
        Public Const et_Notification As String = " Notification:"
        Public Const et_Select_Lay As String = "Please select a surface layer first."
        Public Const et_TIN2Nodes As String = "TIN to Nodes"
        Public Const et_TIN2Edges As String = "TIN to Edges"
        Public Const et_TIN2EdgesNodes As String = "TIN to Edges and Nodes"
        Public Const et_Chk_MassPoints As String = "Mass Points"
        Public Const et_Chk_IrregularMassPoints As String = "Irregular Mass Points"
        Public Const et_Chk_SoftCliping As String = "Soft Clip"
        Public Const et_Chk_HardCliping As String = "Hard Clip"
        Public Const et_FunDoc_TIN02Nodes As String = "IDH_TIN2NODES.htm"
        Public Const et_FunDoc_TIN03Edges As String = "IDH_TIN2EDGES.htm"
        Public Const et_FunDoc_TIN04Edges_Nodes As String = "IDH_TIN2EDGESNODES.htm"
    End Class
End Namespace

Namespace FenlaNia.ETM
    Friend Class ETStringTable
        Inherits FenlaNia.ET.ETStringTable
    End Class
End Namespace

Namespace FenlaNia.ES
    Friend Class ETStringTable
        Inherits FenlaNia.ET.ETStringTable
    End Class
End Namespace

Namespace FenlaNia.ETR
    Friend NotInheritable Class ETResStringTable
        Public Const et_Info_TIN2Nodes As String = "Select a TIN or surface layer and the output feature class to convert the surface nodes to points."
        Public Const et_Info_TIN2Edges As String = "Select a TIN or surface layer and the output feature class to convert the surface edges to lines."
        Public Const et_Info_TIN2EdgesNodes As String = "Select a TIN or surface layer and the output feature class to convert the surface edges and nodes."
        Public Const et_OutPutNodes As String = "Output node type"
    End Class
End Namespace

Namespace FenlaNia.MyApp
    ' The texts equal the ToString of the stored fill type, dash, hatch and gradient styles.
    Friend NotInheritable Class ETS_FillSymbol
        Public Const none As String = "None"
        Public Const solid As String = "Solid"
        Public Const gradient As String = "Gradient"
        Public Const hatched As String = "Hatch"
    End Class

    Friend NotInheritable Class ETS_Lang
        Public Const propertyLabel_lineColor As String = "Line Color"
        Public Const PropertyLabel_Solid As String = "Solid"
        Public Const PropertyLabel_Small_Dash As String = "Dash"
        Public Const PropertyLabel_Dash_Dot As String = "DashDot"
        Public Const PropertyLabel_Dash_Dot_Dot As String = "DashDotDot"
        Public Const PropertyLabel_Dotted As String = "Dot"
        Public Const propertyFillStyle_cross As String = "Cross"
        Public Const propertyFillStyle_diagonalCross As String = "DiagonalCross"
        Public Const propertyFillStyle_backwardDiagonal As String = "BackwardDiagonal"
        Public Const propertyFillStyle_forwardDiagonal As String = "ForwardDiagonal"
        Public Const propertyFillStyle_horizontal As String = "Horizontal"
        Public Const propertyFillStyle_vertical As String = "Vertical"
        Public Const PropertyLabel_HalfCircle As String = "Half Circle"
        Public Const PropertyLabel_QuarterCircle As String = "Quarter Circle"
        Public Const PropertyLabel_Equilateral As String = "Triangle"
        Public Const PropertyLabel_Square As String = "Square"
        Public Const PropertyLabel_NorthArrow As String = "North Arrow"
        Public Const PropertyLabel_Rectangle As String = "Rectangle"
        Public Const PropertyLabel_Circle As String = "Circle"
    End Class
End Namespace

' The language file of the former FenlaNia 5.0 main module: numbered hidden strings.
Namespace FenlaNia50
    Friend NotInheritable Class modMain
        Friend Shared ReadOnly pLanguageFile As New LanguageFile
        Friend NotInheritable Class LanguageFile
            Public Function Lookup(ByVal iID As Integer) As String
                Return Global.RasterTools.EmbeddedResources.GetString(iID)
            End Function
        End Class
    End Class
End Namespace

Namespace RasterTools
    Friend NotInheritable Class modETConstants
        Public Const PROGDIAL_GENERAL_LABEL01 As String = "Converting the TIN"
    End Class
End Namespace

' Imported by TinVolumeTools.
Namespace ETClasses
    Friend Module ModDeclarations
    End Module
    Friend NotInheritable Class TOC_Layer
    End Class
End Namespace
