' Named constants (G–Z) the commands, wizards and tools use unqualified.
Namespace RasterTools
    Friend Module NamedConstants2

        ' frmETS_Options: fill, hatch, gradient and dash style names, as the enum names the settings store.
        Public Const gcbNone As String = "None", gcbSolid As String = "Solid", gcbHatch As String = "Hatch", gcbGradient As String = "Gradient"
        Public Const gcbBackwardDiagonal As String = "BackwardDiagonal", gcbForwardDiagonal As String = "ForwardDiagonal", gcbCross As String = "Cross"
        Public Const gcbDiagonalCross As String = "DiagonalCross", gcbHorizontal As String = "Horizontal", gcbVertical As String = "Vertical"
        Public Const gcbDash As String = "Dash", gcbDashDot As String = "DashDot", gcbDashDotDot As String = "DashDotDot", gcbDot As String = "Dot"
        Public Const gcVertFormat As String = "0.00"

        ' frmETG_FlowAccDinf. The formats are those ETG_GetUserRasterName/ETG_ChangeRasterFormat use;
        ' "EnhancedSingleBand" is the ETG_GetRasterLayers type of floating-point rasters.
        Public Const gcIMG As String = "IMAGINE Image", gcGRID As String = "GRID", gcBIL As String = "BIL", gcOK As String = "OK"
        Public Const gcFLOWDIR As String = "EnhancedSingleBand"
        Public Const gcLocHydFlowAccGI As String = "Flow Accumulation (D-Infinity)"
        Public Const gcFlowAccDinf As String = "Select the D-Infinity flow direction raster and the output raster, then press Finish to calculate the flow accumulation."
        Public Const gcCALC_SLOPE As String = "Select the output flow accumulation raster"
        Public Const gcCalledETGTool As String = "Flow accumulation (D-Infinity) started"
        Public Const gcDone As String = "The function completed successfully."
        Public Const gcOUTPUT As String = "The output raster was created."
        Public Const gcProblem As String = "The function terminated with errors."
        Public Const gcERROR As String = " Error: "
        Public Const gcMSG_ERROR As String = "Error", gcMSG_ABORT As String = "Cancel", gcMSG_CANCEL As String = "Do you want to close the wizard?"
        Public Const gcNO_ELEV_GRID As String = "There is no flow direction raster in the map."
        Public Const gcNO_FLOWDIR_GID As String = "Some raster layers cannot be used. Remove them from the map to make them available."
        Public Const gcNO_INPUT_FLOWDIR As String = "Please select the flow direction raster first."
        Public Const gcNOTADINFFLOW As String = " is not a D-Infinity flow direction raster."
        Public Const gcNOT_D8_FLOWACC As String = " is not a D8 flow accumulation raster."

        ' frmETG_EsriTINToRaster.
        Public Const GC_STRING_TINSURFACE As String = "Tin", GC_STRING_OK As String = "OK"
        Public Const GC_STRING_ALLTYPE As String = "Select the output raster"

        ' Data type names of the geoprocessing values (IGPDataType.Name).
        Public Const Get_GP_ArcGIS_TinLayer_DataType_Name As String = FenlaNia.ET_GPUtilities.Get_GP_ArcGIS_TinLayer_DataType_Name
        Public Const Get_GP_ArcGIS_Tin_DataType_Name As String = FenlaNia.ET_GPUtilities.Get_GP_ArcGIS_Tin_DataType_Name
        Public Const TinLayerName As String = Get_GP_ArcGIS_TinLayer_DataType_Name, TinDatasetName As String = Get_GP_ArcGIS_Tin_DataType_Name
        Public Const GP_RasterLayerDataType As String = "GPRasterLayerType", GP_RasterDataType As String = "DERasterDatasetType"

        ' The version tests compare the first two characters of the ArcGIS version with these.
        Public Const GP_EsriGridExtType As String = "10", getMDVer10b As String = "10", pGP_No As String = "10"

        ' Help files of the geoprocessing tools and wizards.
        Public Const GP_HelpLink As String = "\FenlaNia-Help.chm", HELP_FenlaNiaTools As String = GP_HelpLink, msgGPHelpDoc As String = GP_HelpLink
        Public Const helpFilePath As String = "html"
        Public Const HLP_CalcVolumePolygon As String = "IDH_VOLUMEPOLYGONS.htm", HLP_CalcVolumePolygonPlane As String = "IDH_VOLUMEPOLYGONSLEVEL.htm"
        Public Const STR_HelpTopic_ETG_ClipRasterEnvelope As String = "ETG_ClipRasterEnvelope.htm"
        Public Const String_FlatLayerImportHL As String = "IDH_FEATURESTO3D.htm"

        ' IXLABEXStrahlerStreamOrder.
        Public Const GP_NameStrahlerStreamOrder As String = "StrahlerStreamOrder", GP_DisplayNameStrahlerStreamOrder As String = "Strahler Stream Order"
        Public Const GP_NameStrahlerStreamOrderInDirection As String = "in_flow_direction_raster", GP_DisplayNameStrahlerStreamOrderInDirection As String = "Input Flow Direction Raster"
        Public Const GP_NameStrahlerStreamOrderinAccum As String = "in_flow_accumulation_raster", GP_DisplayNameStrahlerStreamOrderInAccum As String = "Input Flow Accumulation Raster"
        Public Const GP_NameStrahlerStreamOrderOutput As String = "out_raster", GP_DisplayNameStrahlerStreamOrderOutput As String = "Output Strahler Stream Order Raster"
        Public Const GP_RasterNameOK As String = "OK"
        ' Starts the message buffer the worker fills with its failure reason.
        Public Const GP_WritingPerformaceLog As String = ""
        Public Const GP_ToolLabel As String = "Strahler stream order started"
        Public Const GP_CreateFail As String = "Unable to create the Strahler stream order raster. "
        Public Const GP_ToolComplete As String = "The Strahler stream order raster was created."
        Public Const GP_TimeEnded As String = "Process ended."

        ' frmMultipatchToFromPolygon: its three functions (also its titles), messages and log entries.
        Public Const gstrMULTIPATCHFROMPOLYGON As String = "Multipatch from Polygon", gstrPOLYGONFROMMULTIPATCH As String = "Polygon from Multipatch"
        Public Const gstrPOLYGON3D As String = "Polygon 3D Characteristics"
        Public Const gstrNOSuitableFL As String = "There is no suitable layer in the map."
        Public Const gstrNoTINLayers As String = "Some TIN layers cannot be used. Remove them from the map to make them available."
        Public Const gstrSELECTLAYER As String = "Please select the input layer first."
        Public Const gstrFILTER_ALLPOLYFEATURECLASS As String = "Save the output feature class"
        Public Const gstrREPLACEERROR1 As String = "The feature class ", gstrREPLACEERROR2 As String = " cannot be replaced."
        Public Const gstrWizardCancelMsg As String = "Do you want to close the wizard?", gstrWizardCancelTitle As String = "Cancel"
        Public Const gstrNEXTSTEP As String = "The function completed successfully.", gstrOUTPUTFAILED As String = "The output was not created."
        Public Const gstrLogStart As String = "Conversion started", gstrLogProcess As String = "The conversion was cancelled."
        Public Const gstrLogCompleted As String = "The function completed successfully.", gstrLogFAILURE As String = " The function terminated with errors: "
        Public Const gstrLogExit As String = " "

        ' frmETS_VolumeForPolygons: its two functions, the surface kinds of FenlaNiaLayerType, messages.
        Public Const MATH_SpatialVolume3D As String = "VolumeOfPolygons", MATH_SpatialVolumePlane As String = "VolumeOfPolygonsForLevel"
        Public Const TINCapt As String = "Tin", g_str_PointLayName_ESRITin As String = "Tin", g_str_PointLayName_ETTin As String = "Surface_Feature"
        Public Const g_str_CalcVolume As String = "Volume of Polygons", g_str_CalcUsingLevel As String = "Volume of Polygons for a Level"
        Public Const g_str_HP_CalcVolumePolygon As String = "Select the polygon layer, the surface and the output, then press Finish to calculate the volume under each polygon."
        Public Const g_str_HP_CalcVolumePolygonLevel As String = "Select the polygon layer, the surface, the level and the output, then press Finish to calculate the volume between each polygon's level and the surface."
        Public Const g_str_DataNoExists As String = "There is no suitable layer in the map."
        Public Const g_str_DataIsEmpty As String = "Some layers cannot be used. Remove them from the map to make them available."
        Public Const g_str_Error As String = "Error", g_str_noInputLayerError As String = "Please select the input layer first."
        Public Const g_str_ShapeExists1 As String = "The feature class ", g_str_ShapeExists2 As String = " cannot be replaced."
        Public Const g_str_FieldName As String = "Level field", g_str_Level As String = "Level"
        Public Const g_str_OpFailed As String = "The function terminated with errors."
        Public Const g_sLogFile As String = "Volume calculation started", sOutput As String = "The function completed successfully."
        Public Const g_Logf_ExecEndTime As String = " Volume calculation failed: ", g_Logf_Output As String = "The output feature class was created."
        Public Const g_Logf_Done As String = "Done"
        Public Const Question_CancelCurrentOperationMSG As String = "Do you want to close the wizard?", Question_cancel_caption As String = "Cancel"

        ' IXLABEXStreamLink.
        Public Const g_msgExtStreamLinkTool As String = "StreamLink", g_msgExtStreamLinkMetadata As String = "StreamLink.xml"
        Public Const g_msgCreateStreamLinkTitle As String = "Stream Link"
        Public Const g_msgFlowDirectionRaster As String = "Input Flow Direction Raster", g_msgPourPointRaster As String = "Input Stream Raster"
        Public Const g_msgStreamLinkRaster As String = "Output Stream Link Raster"
        ' A quoted path is cleaned (ETG_RemoveMemTagFromPath); the name check answers "OK".
        Public Const g_strNonMemTag As String = """", g_strSuccess As String = "OK"
        Public Const g_msgInvalidInputType As String = " is not a raster input.", g_msgInvalidFlowDir As String = " is not a D8 flow direction raster."
        Public Const g_msgInvalidInputPixelType As String = ": the pixel type of the raster is not supported."
        Public Const g_msgInvalidRasterType As String = ": the raster format is not supported."
        Public Const g_msgSkipOverwrite As String = " will be overwritten.", g_msgOverwriteFail As String = " already exists."
        Public Const g_msgProcessingStreamLink As String = "", g_msgCreatingStreamLink As String = "Stream link started"
        Public Const g_msgErrorOutputNotCreated As String = "Unable to create the output raster of ", g_msgErrorExitMessage As String = " "
        Public Const g_msgSuccess As String = "The stream link raster was created.", g_msgProcessComplete As String = " "
        Public Const g_msgProcessTerminated As String = " terminated: ", g_msgCatchAllError As String = "Unable to validate ("
        Public Const g_msgTitle As String = "Snap Pour Points"

        ' ETS_DrawCrossSecLine: the graphic element name, its tag and the layer the line is saved to.
        Public Const g_pProfile_DrawLine As String = "CrosSectionProfile", g_pTempRouteID As String = "ETSProfile", g_pRect_Line As String = "CrossSections"
        Public Const g_sMSG_XCPTN As String = "Error: "

        ' IXLABEXCostAllocationSource. An XML layer list ("<layers><Layer name=...") is reduced to its layer name.
        Public Const TOC_Connection As String = "<"
        Public Const sCannotDeleteSourceData As String = " will be overwritten.", sCannotDeleteData As String = " already exists."
        Public Const printSpace As String = "", myBoundary As String = "----------------------------------------"

        ' IXLABEXPolylineZChars.
        Public Const trueSource As String = "true", validFileSeparator As String = "\"

        ' IXLABEXRasterVolume. The method names are compared in lower case.
        Public Const pcnInputRaster As String = "Input_Raster", pcnOutputRaster As String = "Output_Raster", pcnCellSize As String = "Cell_Size", pcnResamplingMethod As String = "Resampling_Method"
        Public Const pcnBilinear As String = "bilinear", pcnBiinterp As String = "bilinear interpolation", pcnNeighbor As String = "nearest neighbor"
        Public Const pcnFileType As String = """", pcnOK As String = "OK", pcnGrid As String = "10", pcnNONE As String = ""
        Public Const pcnNotSuppoted As String = ": the pixel type of the raster is not supported.", pcnNotSupp As String = " is not a raster input."
        Public Const pcnNotValidRasterName As String = ": the output folder does not exist."
        Public Const pcnDeleted As String = " will be overwritten.", pcnAlreadyEx As String = " already exists."
        Public Const pcnExVal As String = "Unable to validate: ", pcnRest As String = "."
        Public Const pcnResampleChk As String = "Unable to create the output raster of ", pcnOutput As String = " Resampling failed: "
        Public Const pcnSuccess As String = "The function completed successfully.", pcnApis As String = "Done", pcnSpace As String = " "
        Public Const pcnTerminated As String = " terminated: "

        ' ETSCore: function names of the log entries, licence and failure messages.
        Public Const PRODUCT_NAME As String = "FenlaNia", PERCENT As String = "PERCENT"
        Public Const UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE As String = "Unable to check out the Spatial Analyst or 3D Analyst licence."
        Public Const OUTPUT_NAME_EXISTS As String = "The output name already exists."
        Public Const INVALID_FEATURECLASS As String = "The input feature class is not valid."
        Public Const UP_TO_DATE_SOFTWARE As String = " The function terminated with errors: "
        Public Const SF_TE_SUCCESS_EXISTED As String = "The function completed successfully.", SF_FE_ERROR_EXIT As String = " "
        Public Const SF_FI_TIN_TO_RASTER As String = "EsriTinToRaster", SF_FI_ADD_3D_RASTER As String = "FeaturesTo3DRaster"
        Public Const SF_FI_ADD_3D_ESRI_TIN As String = "FeaturesTo3DESRITin", SF_FI_ADD_3D_POLYGONZ As String = "FeaturesTo3DPolygonZTin"
        Public Const SF_FI_SLOPE_ESRI_TIN As String = "SlopeFromEsriTin", SF_FI_SLOPE_POLYGONZ_TIN As String = "SlopeFromPolygonZTin"
        Public Const SF_FI_ASPECT_ESRI_TIN As String = "AspectFromEsriTin", SF_FI_ASPECT_POLYGONZ_TIN As String = "AspectFromPolygonZTin"
        Public Const SF_FI_CONTOUR_FOR_ESRI_TIN As String = "InterpolateContoursEsriTin", SF_FI_CONTOUR_FOR_POLYGONZ_TIN As String = "InterpolateContoursPolygonZTin"

        ' frmETG_StreamsAndWatershed. INFINITY is the D-Infinity method handed to ETG_DrainageBasin.
        Public Const INFINITY As String = "DINF", NewLine As String = vbNewLine
        Public Const NORMAL_TERMINATION As String = "The function completed successfully."
        Public Const SAVE_DIALOG_STREAM As String = "Save the output feature class"
        Public Const SELECT_FLOWDIR_FIRST As String = "Please select the flow direction raster first."
        Public Const CANNOT_BE_REPLACED As String = " cannot be replaced."
        Public Const STREAMS_LOG_START As String = "Streams and watershed started", SAVE_DIALOG_WATERSHED As String = "Select the output watershed raster"

        ' frmETG_StreamLink: its help text, messages and the blank closing log entry.
        Public Const pStreamLinkHelp As String = "Select the flow direction raster, the stream raster and the output raster, then press Finish to create the stream links."
        Public Const pSelectFlowDirFirst As String = "Please select the flow direction raster first."
        Public Const pBlankLogEntry As String = " ", pFunctionFailed As String = "The function terminated with errors."

        ' IXLABEXGeneralCurvature. Its Name must be the factory's key, so the prefix is empty.
        Public Const pToolRefAddress As String = "", pETSDisplayName As String = "General Curvature", pETS_GeneralCurvature As String = "General curvature"
        Public Const pETS_LayerLabelInputSurface As String = "Input Surface Raster", pETS_NameInputLayer As String = "in_surface_raster"
        Public Const pETS_LayerLabelGeneralCurvature As String = "Output General Curvature Raster", pETS_NameOutputLayer As String = "out_curvature_raster"
        Public Const pETS_RemoveQuotes As String = """", pETS_NoError As String = "OK", pETS_Real32 As String = "32_BIT_FLOAT"
        Public Const pETS_InputMustBeFloatError As String = ": the input must be a floating-point raster."
        Public Const pETS_OutputFolderMissing As String = ": the output folder does not exist."
        Public Const pETS_IsNotRasterError As String = " is not a raster input."
        Public Const pETS_OverwriteFile As String = " will be overwritten.", pETS_FileExists As String = " already exists."
        Public Const pETS_ExtensionNotAvailable As String = "The Spatial Analyst extension is not available."
        Public Const pETS_CreatingOutputRaster As String = "Creating the output raster", pETS_ExecutionCompleted As String = "The function completed successfully."
        Public Const pETS_OutputRasterCreationError As String = "Unable to create the output raster of ", pETS_UnableToCopyValues As String = " Unable to copy the values: "
        Public Const pETS_ValidateProcessError As String = "Unable to validate: ", pETS_ErrorExecuteProcessCancelled As String = " terminated: "
        Public Const pETS_ToolCancelled As String = " ", pETS_Error As String = ""

        ' frmETG_FeaturesTo3D: surface kinds of FenlaNiaLayerType and messages.
        Public Const String_TIN As String = "Tin", String_FLAT As String = "Surface_Feature", String_Raster As String = "Einzelsurface"
        Public Const String_FeaturesTo3D As String = "Features to 3D", String_Caption As String = "Features to 3D"
        Public Const String_FeaturesTo3DHelpText As String = "Select the point layer, the surface and the output, then press Finish to add Z values from the surface."
        Public Const String_NoPointLayers As String = "There is no point layer in the map. ", String_LayerMustBePoint As String = "The input layer must be a point layer."
        Public Const String_ETSimpleSurfaceMustBeLoadedinTOC As String = "Some surface layers cannot be used.", String_LayerMustBeImportData As String = "Remove them from the map to make them available."
        Public Const String_FeatureLayerNotSelected As String = "Please select the input layer first.", String_SaveIn As String = "Save the output feature class"
        Public Const String_FC As String = "The feature class ", String_exists As String = " already exists and will be replaced."
        Public Const String_NotFinish_Sure_to_stop As String = "Do you want to close the wizard?", String_CaptionCancel As String = "Cancel"
        Public Const String_Started As String = "Features to 3D started", String_ProcessCancelled As String = "The process was cancelled."
        Public Const String_Done As String = "The function completed successfully.", String_Completed As String = "The function completed successfully."
        Public Const String_CouldNotComplete As String = "The function terminated with errors.", String_BoundaryException As String = " "
        Public Const Tab2 As String = vbTab & vbTab

        ' frmETS_TinVolume: TIN kinds of FenlaNiaLayerType.
        Public Const STRING_TIN_LAYER As String = "Tin", STRING_TIN_Surface As String = "Surface_Feature"
        Friend NotInheritable Class TinVolumeNames
            Public Const SurfaceLayer As String = "Tin", errTitle As String = "Error", noSurfaceLayer As String = "There is no TIN layer in the map."
            Public Const noLayer As String = "Please select the TIN layer first.", noVolume As String = "The volume could not be calculated."
            Public Const etVolumeInTinTitle As String = "Volume of TIN", etVolumeInTinHelp As String = "Select the TIN layer and the output file, then press Finish to calculate the volume."
            Public Const wizardCancel As String = "Do you want to close the wizard?", closeCancel As String = "Cancel"
            Public Const finished As String = "The function completed successfully."
        End Class

        ' frmETG_ClipRasterEnvelope. "Meßlinien" lists every raster and every line or polygon layer;
        ' ET_GetLayerType names feature layers "EventInput" and rasters "Einzelsurface".
        Public Const STR_GroupLayerName As String = "Meßlinien", STR_GeometricLayerPolygon As String = "EventInput", TAG_RASTER_LAYER As String = "Einzelsurface"
        Public Const STR_TRUE As String = "OK", STR_POINT_EXTENTION As String = "."
        Public Const STR_ESRIGRID As String = "GRID", STR_TIFF As String = "TIFF", STR_IMAGINE As String = "IMAGINE Image"
        Public Const STR_TAG_RASTER_GRID As String = "GRID", STR_TAG_FORMAT_TIFF As String = "TIFF", STR_FormatGRID As String = "GRID", STR_FormatTIFF As String = "TIFF"
        Public Const STR_ClipbyEnvelope As String = "Clip Raster with Envelope", STR_ETGeowizards As String = "FenlaNia"
        Public Const STR_GeneralConversionInput As String = "Select the input raster, the envelope and the output raster, then press Finish to clip the raster."
        Public Const STR_CloseTheDialog As String = "Do you want to close the wizard?", STR_CloseTitle As String = "Cancel"
        Public Const STR_NoRelevantLayersFound As String = "There is no raster layer in the map."
        Public Const STR_NotProjectedWarn As String = "Some layers are not projected and are not listed."
        Public Const STR_Specify1MaskLayer As String = "Some raster layers cannot be used. Remove them from the map to make them available."
        Public Const STR_PleaseSelectLayer1 As String = "Please select the input raster first.", STR_SelectOutputRaster As String = "Select the output raster"
        Public Const STR_EnvelopeValues1 As String = "The envelope is not valid: the minimum must be less than the maximum."
        Public Const STR_SpatRef As String = "The spatial reference of the layer could not be read.", STR_SpatRefNOK As String = "The spatial references of the raster and the envelope layer differ."
        Public Const STR_LogStarted As String = "Clip started", STR_LogCompleted As String = "The function completed successfully."
        Public Const STR_Completed As String = "The function completed successfully.", STR_NOK As String = "The function terminated with errors."
        Public Const STR_ErrorHeader As String = " Error: ", STR_ProcessedLayer As String = " "

        ' frmETS_InterPointOptions: point symbols, as ZalsaZo.symbolType names.
        Public Const STYLE_POINT_COVERFRONT As String = "Circle", STYLE_POINT_SQUARE As String = "Square", STYLE_POINT_LEFTUP As String = "Star"
        Public Const STYLE_POINT_CROSS As String = "Plus", STYLE_POINT_CROSSCIRCLE As String = "XCross", STYLE_POINT_DIAMOND As String = "Diamond", STYLE_POINT_ARROWUP As String = "Triangle"

        ' Titles and other single uses.
        Public Const MSG_ERROR_LABEL As String = "Error", MSG_BREAK_LABEL As String = "Flow Trace", MODULENAME As String = "Stats"
        Public Const MyName As String = "Extract Outlets", sERROR As String = "Error: ", sPOLYLINE As String = "Polyline"

    End Module
End Namespace

Namespace FenlaNia
    ' frmETG_Density imports no namespace.
    Friend Module NamedConstants2F
        Public Const MsgCancel As String = "Do you want to close the wizard?", MsgSuccess As String = "The function completed successfully."
    End Module
End Namespace
