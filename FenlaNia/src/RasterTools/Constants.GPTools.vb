' Named constants of the geoprocessing tools: tool and parameter names, data type names, fields and messages.
Namespace FenlaNia
    Friend NotInheritable Class ET_Resources
        Public Const GPToolHelp As String = "\FenlaNia-Help.chm"
        Public Const ResampleRasterXML As String = "ResampleRaster.xml"
        Public Const ToolResampleRaster As String = "ResampleRaster"
        Public Const I_INPUTRASTER As String = "Input Raster"
        Public Const P_Input_Raster As String = "in_raster"
        Public Const I_OUTRASTER As String = "Output Raster"
        Public Const O_Output_Raster As String = "out_raster"
        Public Const I_SAMPLECELLSIZE As String = "Output Cell Size"
        Public Const P_Cell_Size As String = "cell_size"
        Public Const I_TEMPLATEDATASET As String = "Template Dataset (optional)"
        Public Const P_Template_Dataset As String = "template_dataset"
        Public Const I_PROCESSINGEXTENT As String = "Processing_Extent"
        Public Const P_Template_Extent As String = P_Template_Dataset
        Public Const ESRI_FULL_SERIALIZED_PARAM As String = "<"
        Public Const TYPE_NAME_DERASTERLAYER As String = "GPRasterLayerType"
        Public Const TYPE_NAME_DERASTERDATASET As String = "DERasterDatasetType"
        Public Const OK As String = "OK"
        Public Const GP_BAD_PIXEL_TYPE As String = ": the pixel type of the raster is not supported."
        Public Const P_NOT_VALID_WORKSPACE As String = ": the output location is not a valid workspace."
        Public Const PLEASE_ENTER_NUMERIC As String = ": please enter a numeric value."
        Public Const ET_GP_INPUT_COORDINATE_SYSTEMS_ARE_DIFFERENT As String = "The coordinate systems of the input and the template are different."
        Public Const ET_GP_ET_ERROR_TEMPLATE As String = ": the template is not a geographic dataset."
        Public Const P_CELL_SIZE_NEGATIVE As String = ": the cell size must not be negative."
        Public Const E_ERROR_VALIDATIONCODE As String = "Error during validation: "
        Public Const PLEASE_CHECK_INPUT As String = ". Please check the input."
        Public Const FILE_OR_NAME_INPUT_RASTER As String = ": the input is neither a raster layer nor a raster dataset."
        Public Const BASE_FILE_WILL_BE_OWERWRITTEN As String = " already exists and will be overwritten."
        Public Const BASE_FILE_ALREADY_EXISTS As String = " already exists. Set the overwrite option to replace it."
        Public Const VALID_ERR As String = "The tool could not be validated."
        Public Const TEMP As String = "Resampling failed for "
        Public Const RASTER_RESAMPLING_TIME_MESSAGE As String = "Resampling the raster"
        Public Const RASTER_RESAMPLING_FAILED As String = "Raster resampling failed: "
        Public Const SRASTER_RESAMPLING_FAILED As String = " Raster resampling failed: "
        Public Const DONE As String = "Done"
        Public Const NEWLINE As String = vbNewLine
        Public Const ENG As String = "EN"
        Public Const TOOL_EXECUTION_SUCCESS As String = "The tool completed successfully."
        Public Const UE_UNKNOWN_RUNTIME_ERROR As String = ": unexpected error: "
    End Class

    Friend NotInheritable Class MyConst
        Public Const IXLABEXCostAllocationRaster_DISPLAY_NAME As String = "Cost Allocation (Raster)"
        Public Const IXLABEXCostAllocationRaster_HELP_FILE As String = ET_Resources.GPToolHelp
        Public Const IXLABEXCostAllocationRaster_METADATA_FILE As String = "CostAllocationRaster.xml"
        Public Const IXLABEXCostAllocationRaster_NAME As String = "CostAllocationRaster"
        Public Const STR_ET_CREATECOLUMN_DIALOG As String = "{7BE0FBBD-EAFC-4092-A500-ED9024781C8C}"
        Public Const IXLABEXCostAllocationRaster_IN_DISPLAY_NAME As String = "Input Source Features"
        Public Const IXLABEXCostAllocationRaster_IN_NAME As String = "in_source_features"
        Public Const IXLABEXCostAllocationRaster_IN_RAS_DISPLAY_NAME As String = "Input Cost Raster"
        Public Const IXLABEXCostAllocationRaster_IN_RAS_NAME As String = "in_cost_raster"
        Public Const IXLABEXCostAllocationRaster_OUT_RAS_DISPLAY_NAME As String = "Output Allocation Raster"
        Public Const IXLABEXCostAllocationRaster_OUT_RAS_NAME As String = "out_allocation_raster"
        Public Const IXLABEXCostAllocationRaster_IN_GRID_CODE_DISPLAY_NAME As String = "Source Value Field"
        Public Const IXLABEXCostAllocationRaster_IN_GRID_CODE_NAME As String = "source_field"
        Public Const IXLABEXCostAllocationRaster_IN_RASTER_CELL_SIZE_DISPLAY_NAME As String = "Output Cell Size"
        Public Const IXLABEXCostAllocationRaster_IN_RASTER_CELL_SIZE_NAME As String = "cell_size"
        Public Const ETG_RIGHT_TICK As String = "'"
        Public Const STR_RASTER_LAYER_TYPE As String = ET_Resources.TYPE_NAME_DERASTERLAYER
        Public Const STR_RASTER_DATASET_TYPE As String = ET_Resources.TYPE_NAME_DERASTERDATASET
        Public Const ERR_NOT_VALID_RASTER As String = ": the raster has an unsupported pixel type."
        Public Const ERR_RASTER_FOLDER_NOEXIST As String = ": the output folder does not exist."
        Public Const ET_ERR_VALIDATE As String = "Error during validation: "
        Public Const STR_ERR_CTACT_ADMIN As String = ". Please contact your administrator."
        Public Const ERR_INVALID_DATASET_OBJECT As String = ": the input is not a valid raster dataset."
        Public Const WARN_DS_EXISTS_OVERWRITE As String = " already exists and will be overwritten."
        Public Const WARN_DS_EXISTS As String = " already exists. Set the overwrite option to replace it."
        Public Const ERR_NOT_LICENSED_ADV As String = "This tool requires a valid licence."
        Public Const STR_TOOL_NAME As String = "CostAllocationRaster"
        Public Const STR_TOOL_DISPLAY_NAME As String = "Cost allocation started"
        Public Const ERR_RASTER_NOT_CREATED As String = "The raster was not created by "
        Public Const ERR_RASTER_CREATE_FAILED As String = " Creating the raster failed: "
        Public Const STR_TOOL_FINISHED As String = "Tool finished"
        Public Const STR_ESRI_DEBUG_WINDOW As String = "Info"
        Public Const STR_CREATE_RASTER_MESSAGE As String = "The allocation raster was created."
        Public Const ERR_CA_EXECUTE As String = ": error during execution: "
    End Class

    Friend NotInheritable Class ET_Messages
        Public Const Parameter_Is_Incorrect_Type_Function_Features As String = ": the input must be a point, polyline or polygon feature layer."
        Public Const Paramter_Shape_Not_Supported_SHP As String = ": the shape type of the input is not supported."
        Public Const Parameter_Not_Supported_Layer_Type As String = ": the layer type is not supported."
        Public Const Edit_Function_Validate As String = "Error during validation: "
        Public Const Edit_Function_General_Error_Messsage As String = ". Please check the input."
        Public Const Parameter_Is_Incorrect_Type_End_Function As String = ": the input is neither a raster layer nor a raster dataset."
        Public Const Dataset_Already_Exists_Will_Be_Deleted As String = " already exists and will be deleted."
        Public Const Dataset_Already_Exists As String = " already exists. Set the overwrite option to replace it."
        Public Const Interpolation_Did_Not_Complete_IDW As String = "The IDW interpolation did not complete."
        Public Const Function_Started_And_Working As String = "Interpolating the features to a 3D raster"
        Public Const Spatial_Analyst_Need_To_Extrapolate As String = "Extrapolation failed in "
        Public Const Logging_Failed As String = " Failed: "
        Public Const Logging_Spatial_Analyst As String = "Info"
        Public Const Logging_Completed As String = "The tool completed successfully."
        Public Const Function_Error As String = ": error during execution: "
    End Class

    Friend NotInheritable Class ET_Const
        Public Const ETS_3DRasterCreateToolName As String = "FeaturesTo3DRaster"
        Public Const ETTarget3DLayer As String = "Input Features"
        Public Const ETS_SingleQuote As String = "'"
        Public Const ETS_RasterLayer As String = ET_Resources.TYPE_NAME_DERASTERLAYER
        Public Const ETS_RasterDataset As String = ET_Resources.TYPE_NAME_DERASTERDATASET
        ' esriLicenseExtensionCode3DAnalyst
        Public Const ETS_ExtensionCode As Integer = 9
    End Class

    ' Called with and without parentheses, hence read-only properties.
    Friend NotInheritable Class ETTranslations
        Public Shared ReadOnly Property IXLABEXZonalStatistics As String = "ZonalStatistics"
        Public Shared ReadOnly Property ETSHelp As String = ET_Resources.GPToolHelp
        Public Shared ReadOnly Property ETS_ZSInFC As String = "in_zone_features"
        Public Shared ReadOnly Property ETS_ZSInRaster As String = "in_value_raster"
        Public Shared ReadOnly Property ETS_ZSOutFC As String = "out_feature_class"
        Public Shared ReadOnly Property ETS_SInField As String = "field_prefix"
        Public Shared ReadOnly Property ETS_RasterLayer As String = ET_Resources.TYPE_NAME_DERASTERLAYER
        Public Shared ReadOnly Property ETS_RasterDatset As String = ET_Resources.TYPE_NAME_DERASTERDATASET
        Public Shared ReadOnly Property ETS_ZonalRaster As String = ": the pixel type of the raster is not supported."
        Public Shared ReadOnly Property ETS_MajorityString As String = "Majority"
        Public Shared ReadOnly Property ETS_MinorityString As String = "Minority"
        Public Shared ReadOnly Property ETS_ZSInvalidName As String = ": the output name is not valid."
        Public Shared ReadOnly Property ETS_ZonalStatTruncateString As String = "The prefix is longer than three characters and will be truncated."
        Public Shared ReadOnly Property ETS_ErrorDuringValidation As String = "Error during validation: "
        Public Shared ReadOnly Property ETSContactSupport As String = ". Please contact support."
        Public Shared ReadOnly Property IXLABEXInvalidWorksSurface As String = ": the input is neither a raster layer nor a raster dataset."
        Public Shared ReadOnly Property ETS_SurfaceAnalysis As String = "Surface Analysis"
        Public Shared ReadOnly Property ETS_ZonalStatistics As String = "ZonalStatistics"
        Public Shared ReadOnly Property ETS_TempDataWorkSpace As String = "in_memory"
        Public Shared ReadOnly Property ETS_ToolError As String = "The output was not created by "
        Public Shared ReadOnly Property ETS_DidNotComplete As String = " The tool did not complete: "
        Public Shared ReadOnly Property ETS_ToolDone As String = "Done"
        Public Shared ReadOnly Property ETS_Blank As String = " "
        Public Shared ReadOnly Property ETS_ToolCompletedWith As String = "The tool completed successfully."
        Public Shared ReadOnly Property CalculationError As String = ": error during calculation: "
    End Class

    ' Output field suffixes of the zonal statistics; the prefix is at most three characters.
    Friend NotInheritable Class ReservedWords
        Public Const ETS_ZonalStatisticsIn As String = ": the output must be a feature class of a supported workspace."
        Public Const ZonalStatisticsDefault As String = "_"
        Public Const ZonalStatisticsMax As String = "MAX"
        Public Const ZonalStatisticsMin As String = "MIN"
        Public Const ZonalStatisticsRange As String = "RANGE"
        Public Const ZonalStatisticsMean As String = "MEAN"
        Public Const ZonalStatisticsStd As String = "STD"
        Public Const ZonalStatisticsSum As String = "SUM"
        Public Const ZonalStatisticsVariety As String = "VARIETY"
        Public Const ZonalStatisticsMajority As String = "MAJORITY"
        Public Const ZonalStatisticsMedian As String = "MEDIAN"
        Public Const ZonalStatisticsMinority As String = "MINORITY"
        Public Const ZonalStatisticsPercentile As String = "PCT90"
    End Class

    Friend NotInheritable Class ETS_LocalizerConstants
        Public Const FC_FeatureLayerDispName As String = "Input Polygon Features"
        Public Const FC_FeatureLayer As String = "in_polygon_features"
        Public Const TIN_InputTIN As String = "Input_TIN"
        Public Const FC_OutFC As String = "Output Feature Class"
        Public Const FC_OutFCFullName As String = "out_feature_class"
        Public Const Tool_OutFieldMult As String = "vertical_factor_field"
        Public Const Tool_OutFieldBase As String = "Base_Height"
        Public Const ParamMustIncludePath As String = ": the output name must include a path."
        Public Const CriticalError As String = "Critical error: "
        Public Const CheckSource As String = ". Please check the source data."
    End Class

    Friend NotInheritable Class GPToolNames
        Public Const IXLABEXVolumeOfPolygonsEsriTIN As String = "VolumeOfPolygonsEsriTIN"
        Public Const ETS_Metadata As String = "VolumeOfPolygonsEsriTIN.xml"
    End Class

    ' The answers FixOneFileName gives for an output name with and without its path.
    Friend NotInheritable Class ET_File
        Public Const FC_FULLNAME As String = "FULLNAME"
        Public Const FC_SHORTNAME As String = "SHORTNAME"
    End Class

    Friend NotInheritable Class ETS_Res_Strings
        Public Const ResString_ToolName_PolygonToMultipatch As String = "Polygon To Multipatch (Esri TIN)"
        Public Const ResString_ToolHelpDirectory_PolygonToMultipatch As String = ET_Resources.GPToolHelp
        Public Const ResString_ToolMetadataFile_PolygonToMultipatch As String = "PolygonToMultipatchEsriTIN.xml"
        Public Const ResString_ToolAlias_PolygonToMultipatch As String = "PolygonToMultipatchEsriTIN"
        Public Const tcParamDisplay1_PolygonSourceLayer As String = "Input Polygon Features"
        Public Const tcParamName1_PolygonSourceLayer As String = "in_polygon_features"
        Public Const tcParamDisplay2_TIN As String = "Input TIN"
        Public Const tcParamName2_TIN As String = "in_tin"
        Public Const tcParamDisplay3_MultiPatchOutput As String = "Output Multipatch Feature Class"
        Public Const tcParamName3_MultiPatchOutput As String = "out_multipatch"
        Public Const ResString_AssemblyName As String = "FenlaNia"
        Public Const ResString_GPTinLayerType As String = ET_GPUtilities.Get_GP_ArcGIS_TinLayer_DataType_Name
        Public Const ResString_GPTinType As String = ET_GPUtilities.Get_GP_ArcGIS_Tin_DataType_Name
        Public Const tcWarningGPToolResultNotTIN As String = ": the input is not an Esri TIN."
        Public Const ResString_OF_OutputFields2 As String = "OutputFields2"
        Public Const ResString_OF_OutputFields3 As String = "OutputFields3"
        Public Const ResString_NoOutputSchemaLocked As String = ": the output schema is locked."
        Public Const sToolErrOFieldMustSelMode As String = ": select an output field mode."
        Public Const ResString_Field_Elev As String = "ELEV"
        Public Const ResString_Physical_ID As String = "PHYS_ID"
        Public Const ResString_Field_Area As String = "AREA"
        Public Const ResString_Field_Perim As String = "PERIMETER"
        Public Const ResString_Field_Extra As String = "EXTRA"
        Public Const ResString_Error_ As String = "Error: "
        Public Const ResString_Failed_Validate As String = ". Validation failed."
        Public Const tcErrNopTinFoundtcErrNopTinFound As String = ": no TIN was found."
        Public Const tcWarningOveriteOff As String = " already exists and will be overwritten."
        Public Const tcErrRExistOveriteIsOff As String = " already exists. Set the overwrite option to replace it."
        Public Const ResString_LicenseMessage As String = "This tool requires a valid licence."
        Public Const ResString_ChangePath As String = " "
        Public Const ResString_GeoProcessing As String = "Converting the polygons to multipatches"
        Public Const ResString_ToolError_PolySouceGeoprocessingFeatureClass_NoExecute As String = "The multipatch feature class was not created by "
        Public Const ResString_ToolLogFileEndErrorEntry As String = " The conversion failed: "
        Public Const ResString_LogFileEndEntry As String = "Done"
        Public Const ResString_LogFileEndSection As String = "Info"
        Public Const ResString_ToolLogFileFinishedEntry As String = "The tool completed successfully."
        Public Const ResString_ErrDuringExecution As String = ": error during execution: "
    End Class

    Friend NotInheritable Class ET_GPLogMessage
        Public Const ET_GP_OK As String = "The tool completed successfully."
        Public Const ET_GP_NOK As String = " The tool failed for the interpolation method "
        Public Const ET_GP_STD_END As String = "Done"
    End Class

    Friend NotInheritable Class ET_GPUtilities
        Public Const Get_A_Path_For_Validation_Process As String = "~"
        Public Const Get_GP_ArcGIS_TinLayer_DataType_Name As String = "GPTinLayerType"
        Public Const Get_GP_ArcGIS_Tin_DataType_Name As String = "DETinType"
    End Class

    Friend NotInheritable Class ET_ParamNames
        Public Const SourceLayer As String = "in_source_features"
        Public Const OutAllocationGrid As String = "out_allocation_raster"
        Public Const SourceAllocationField As String = "source_field"
        Public Const SourceCostField As String = "cost_field"
        Public Const SearchRadius As String = "search_radius"
        Public Const DataArea As String = "data_area"
    End Class

    Friend NotInheritable Class ET_ParamProperties
        Public Const SourceLayer As String = "Input Source Points"
        Public Const OutAllocationGrid As String = "Output Allocation Raster"
        Public Const ZField As String = "Source Value Field"
        Public Const CostField As String = "Source Cost Field"
        Public Const SearchRadius As String = "Search Radius"
        Public Const DataArea As String = "Data Area (optional)"
    End Class

    Friend NotInheritable Class modErrors
        Public Const ET_RasterNameExists As String = ET_Resources.OK
        Public Const ET_RasterNameMsg As String = ": the name is not a valid GRID name."
        Public Const ET_MustNumeric As String = ": please enter a numeric value."
        Public Const ET_Exception As String = "Error during validation: "
        Public Const ET_CheckCall As String = ". Please check the input."
        Public Const ET_GPDeleteRaster As String = " already exists and will be overwritten."
        Public Const ET_GPOverwriteFalse As String = " already exists. Set the overwrite option to replace it."
        Public Const ET_GPToolError As String = " "
        Public Const ET_ToolCalledMsg As String = "Interpolating the raster"
        Public Const ET_GPToolExecuteError As String = "The raster was not created by "
        Public Const ET_GPGood As String = "Done"
        Public Const ET_GPGoodMsg As String = "Info"
        Public Const ET_ToolSuccessMsg As String = "The tool completed successfully."
        Public Const ET_GPUnhandledError As String = ": unexpected error: "
    End Class

    Friend NotInheritable Class ETS_Current
        Public Const ET_GPHelpFileName As String = ET_Resources.GPToolHelp
    End Class

    Friend NotInheritable Class ET_ControlIDs
        Public Const FeatureVAllocationFileControlID As String = MyConst.STR_ET_CREATECOLUMN_DIALOG
    End Class

    Friend NotInheritable Class ET_ParserVariablesInt
        Friend Enum ETS_TypeGPLicenses
            GPGeoWizard
        End Enum
    End Class
End Namespace

Namespace RasterTools
    Friend NotInheritable Class basET_Const
        Public Const ET_GP_RasterLayerType As String = FenlaNia.ET_Resources.TYPE_NAME_DERASTERLAYER
        Public Const ET_GP_RasterDatasetType As String = FenlaNia.ET_Resources.TYPE_NAME_DERASTERDATASET
        ' Marks a parameter text that carries geoprocessing state; the tools strip it before use.
        Public Const ET_GP_AppStateMarker As String = FenlaNia.ET_Resources.ESRI_FULL_SERIALIZED_PARAM
        Public Const ET_GP_OK As String = FenlaNia.ET_Resources.OK
    End Class
End Namespace

Namespace ETS_Base
    Friend NotInheritable Class ETConstants
        Public Const ValidateCatchMsg As String = "Error during validation: "
    End Class
End Namespace

Namespace ETSfenlaNiaExtension
    ' The field-list choices ET_GetFCString reads from the output name, and the build tool's messages.
    Friend NotInheritable Class ETConstants
        Public Const IntinOutputFields As String = "OutputFields"
        Public Const IntinExtraOutputFields As String = "ExtraOutputFields"
        Public Const BadNumberFieldsMessage As String = ": the number of extra fields is not valid."
        Public Const BadFieldsChoiceMessage As String = ": select an output field list."
        Public Const OverwriteWarning As String = " already exists and will be overwritten."
        Public Const FCNoOverwrite As String = " already exists. Set the overwrite option to replace it."
        Public Const IntinSetZ As String = "<Set Z>"
        Public Const IntOverwriteZerror As String = "The input feature class has no Z values."
        Public Const CommandIntin As String = "BuildESRITINFromPolyZ"
        Public Const ToolBeginTime As String = "Building the polygon TIN"
        Public Const IntinProcessingFailedError As String = "The output was not created by "
        Public Const IntinProcError As String = " Building failed: "
        Public Const Separator As String = "Done"
        Public Const ToolErrorTime As String = "Info"
        Public Const ToolEndTime As String = "The tool completed successfully."
        Public Const IntinToolFailure As String = ": error during execution: "
    End Class
End Namespace

Namespace ET_Base
    Friend NotInheritable Class ETConstants
        ' Marks an input written as a workspace connection, which ET_GetWsString resolves.
        Public Const ET_Pro As String = ".sde"
    End Class
End Namespace

Namespace ETS_Resources
    Friend Module ETS_ResourcesPaths
        Public Const HelpPath As String = FenlaNia.ET_Resources.GPToolHelp
    End Module
End Namespace
