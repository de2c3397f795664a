' Named constants that the tools, wizards and helpers use unqualified (names A-F); values from their names and uses.
Namespace RasterTools

    Friend Module NamedConstants

        ' Answers of TempRasterManager.ETG_IsValidRasterName / ETG_GetUserRasterName: "OK" when the name is accepted.
        Public Const CON_STR_VALID As String = "OK", ETG_VALID_RASTER As String = "OK", cValid As String = "OK", cNoErrors As String = "OK"
        Public Const c_OK As String = "OK", ET_False As String = "OK", ET393 As String = "OK"

        ' Raster format names as TempRasterManager hands them out and ETG_ChangeRasterFormat reads them.
        Public Const ET_GridName As String = "GRID", ET_AscRasterName As String = "ASCII", ET_AscName As String = "."
        Public Const cTIFF As String = "TIFF", cGIF As String = "GIF", cBMP As String = "BMP", cESRIGRID As String = "GRID", cESRIBINARYFLOATINGPOINT As String = "FLOAT"
        Public Const cTIFFExtension As String = ".tif", DOT_TIF As String = ".tif"
        Public Const FORMAT_FIRST_CHOICE As String = "TIFF", FORMAT_SECOND_CHOICE As String = "IMAGINE Image", FORMAT_THIRD_CHOICE As String = "GRID"
        ' Target types of GridHelpers.ETG_CanChangeType.
        Public Const cETG_GRIDBYTE As String = "BYTE", cETG_GRIDSHORT As String = "SHORT", cETG_GRIDINT As String = "LONG", cETG_GRIDFLOAT As String = "FLOAT", cETG_GRIDDOUBLE As String = "DOUBLE"
        Public Const cETGNODATA As String = "No Data"

        ' Layer kinds of LayerQueries.FenlaNiaLayerType and the type words of the layer queries.
        Public Const ETGeoWaterRaster As String = "Einzelsurface", ETGeoWaterScratch As String = "Tin", ETGeoWaterFunction As String = "Surface_Feature"
        Public Const EMarsFunction As String = "Einzelsurface", c_sETModeSL As String = "Surface_Feature", ET_Def_FieldName_Tin As String = "Tin"
        Public Const esriGeometryPoint As String = "Punkte", ET_CSID_LAYER_NODE_SURFACES As String = "Strukturlinien"
        ' Geometry type words of ArcGisHelpers.ET_GetShapeType (read back by FieldConverter when a class is made).
        Public Const cETGeomTypePoint As String = "Point", cETGeomTypeLine As String = "Polyline", cETGeomTypePolygon As String = "Polygon", cETGeomTypeMultipoint As String = "Multipoint", cPolyline As String = "Polyline"
        ' Field types of WorkspaceTypeResolver.ET_AddField.
        Public Const cDoubleType As String = "Double", cTextType As String = "Text"
        ' Data type names of geoprocessing values, and the marker of a serialized parameter text.
        Public Const cDERasterLayer As String = FenlaNia.ET_Resources.TYPE_NAME_DERASTERLAYER, cDERasterDataset As String = FenlaNia.ET_Resources.TYPE_NAME_DERASTERDATASET
        Public Const cImports As String = FenlaNia.ET_Resources.ESRI_FULL_SERIALIZED_PARAM, ETTempOutputs As String = FenlaNia.ET_Resources.ESRI_FULL_SERIALIZED_PARAM

        ' Field names.
        Public Const ETC_OBJECTID As String = "OBJECTID", ETC_OrigFIDSurface As String = "ORIG_FID", ET_OIDFieldName As String = "SLOPED"
        Public Const ETDimsField As String = "DIMS", ETLengthField As String = "LENGTH", ETMinElev As String = "MIN_ELEV", ETMaxElev As String = "MAX_ELEV", ETArea As String = "AREA"
        Public Const cSlopeField As String = "SLOPE", cBearingField As String = "BEARING", cLengthField As String = "LENGTH", cAspectField As String = "ASPECT"
        Public Const cZMinField As String = "ZMIN", cZMaxField As String = "ZMAX", cZMeanField As String = "ZMEAN", cSlopePctField As String = "SLOPE_PCT"
        Public Const cTriAspectField As String = "ASPECT", cAspectDirField As String = "ASP_DIR", cArea3DField As String = "AREA3D", cHillshadeField As String = "HILLSHADE"
        ' Tokens read from parameter and field texts.
        Public Const ETMeanField As String = "MEAN", ETField As String = "FIELD", cNoneValue As String = "<None>", cETM_UnitZero As String = "<Zero>", cZValue As String = "<Z Value>"
        Public Const ET_Percent As String = "PERCENT", ET_Degrees As String = "DEGREES", falseSource As String = "false"
        Public Const EightDirection As String = "D8", cETGPList As String = "ETGPList", cETM_FClassKey As String = "ETM", cETMZBrkLineStatus As String = "New"
        Public Const ETC_ETTIN_sEdgeFN As String = "Edges", ETC_Temp As String = "Temp", ETC_MultiPatchTriangle As String = "MultiPatch triangle"
        Public Const ET_Acquire_SA_3D_Ext As String = "SA_3D", cSurfaceEspec As String = "Spatial Analyst", cBetaVersion As String = "10"
        Public Const ETGPCutFillEsriTin_GPFieldUID As String = FenlaNia.ETS_Constants.TOOLBOX_COMMON_FIELDS
        ' Graphic element names of the line-of-sight markers and the profile window's observer display.
        Public Const c_sLSTmColl As String = "LineOfSightStart", c_sLSEtrM As String = "LineOfSightEnd", c_sETDisplayTypeObserver As String = "Orientation Profile"
        ' Separators and prefixes of log entries and messages.
        Public Const cTabs As String = vbTab, cstSpace As String = " ", cstNone As String = "<All>", cETofMsg As String = " of ", cETFeaturesMsg As String = " features"
        Public Const cCompletedTriangle As String = " triangles", ETExceptionString As String = " Error: ", cstError As String = "Error: ", ERR_MESSAGE As String = "Error: "
        Public Const cstExportClickSource As String = ".btnExport_Click", cstSurfaceChangedSource As String = ".SurfaceComboBox_SelectedIndexChanged", cstSaveDataSource As String = ".SaveData"

        ' Help files and topics.
        Public Const ETHelpFile As String = "\Help\ETS_Tool_Documentation.chm", ETGPCutFillEsriTin_HelpFile As String = "\Help\ETS_Tool_Documentation.chm"
        Public Const ET_Help_File As String = "ETG_Invert.htm", cETG_ContoursToRaster As String = "ETG_ContoursToRaster.htm"
        Public Const DIALOG_HELP As String = "///Tools_Hydrology/Streams_and_watershed.htm", ETG_ID_Temporal_pf_GenerateFlowDirDinf As String = "///Tools_Hydrology/Flow_direction_Dinf.htm"
        Public Const etgSnapPourPointsDocName As String = "Snap_pour_points.htm", EMarsHelpLabel As String = "ETG_InterpolateContours.htm", EMarsScratchLabel As String = "ETG_InterpolateContoursTIN.htm"
        Public Const c_FillDepressionsHelpWithShape As String = "///Tools_Hydrology/Fill_depressions.htm"

        ' Names and titles of tools, dialogs and log entries.
        Public Const ETGPCutFillEsriTin_DisplayName As String = "Cut Fill (Esri TIN)", ETGPCutFillEsriTin_Name As String = "CutFillEsriTIN", ETGPCutFillEsriTin_MetadataFile As String = "CutFillEsriTIN.xml"
        Public Const ETTargetName As String = "Features To 3D (Raster)", ElevTools As String = "Raster Volume", ET_ToolDisplayName As String = "Resample Raster", cETGPCleanBoundaries As String = "CleanBoundaries"
        Public Const ETpluginID As String = "Slope From PolygonZ TIN", ETSCAPPSTRING As String = "FenlaNia", ETETS_Tool_Complete As String = "FenlaNia"
        Public Const cInvertValuesTitle As String = "Invert Values", c_FillDepressionsName As String = "Fill Depressions", ET_WIZARDTITLE As String = "PolygonZ To Esri TIN"
        Public Const cMessageTitle As String = "Message", cCancelTitle As String = "Cancel", cError As String = "Error"
        Public Const cInvertSaveTitle As String = "Save the inverted raster", cDefDEMName As String = "Save the DEM raster"
        Public Const ET_WIZARD_TSO_MSG As String = "Save the TIN", cFC As String = "Save the cleaned feature class"
        Public Const CF_TE_TIN_TO_RASTER As String = "ETSCore.EsriTinToRaster", CF_TE_SLOPE_FROM_ESRI_TIN As String = "ETSCore.SlopeFromEsriTin", CF_TE_SLOPE_FROM_POLYGONZ_TIN As String = "ETSCore.SlopeFromPolygonZTin"
        Public Const CF_TE_ASPECT_FROM_ESRI_TIN As String = "ETSCore.AspectFromEsriTin", CF_TE_ASPECT_FROM_POLYGONZ_TIN As String = "ETSCore.AspectFromPolygonZTin"
        Public Const CF_TE_CONTOUR_FOR_ESRI_TIN As String = "ETSCore.InterpolateContoursEsriTin", CF_TE_CONTOUR_FOR_POLYGONZ_TIN As String = "ETSCore.InterpolateContoursPolygonZTin"
        Public Const cMODULE As String = "PointFileConverter", cETM_PointCoords As String = "ETM_WritePointCoords", cETM_Node As String = "ETM_CreateNodes", cETM_Edge As String = "ETM_CreateEdges", cETM_Polygon As String = "ETM_CreatePolygonZTin"
        Public Const ETC_OUTPUT_LAYER_Label As String = "Intersection"

        ' Geoprocessing parameter names and display names.
        Public Const cETGPInputraster As String = "in_raster", cETGPOutputRaster As String = "out_raster"
        Public Const ETGPCutFillEsriTin_Surface1 As String = "Input Polygon Features", ETGPCutFillEsriTin_Surface1_Name As String = "in_polygon_features"
        Public Const ETGPCutFillEsriTin_Surface2 As String = "Input TIN", ETGPCutFillEsriTin_Surface2_Name As String = "in_tin"
        Public Const ETGP_OutputFlowLines As String = "Output Feature Class", ETGP_OutputFlowLines_Name As String = "out_feature_class"
        Public Const ETGPCutFillEsriTin_InFIeld As String = "Level Field", ETGPCutFillEsriTin_InFIeld_Name As String = "level_field"
        Public Const ETGPCutFillEsriTin_Tolerance As String = "Fuzzy Tolerance", ETGPCutFillEsriTin_Tolerance_Name As String = "fuzzy_tolerance"
        Public Const ETSRasterTo3DLayerTo3DRaster As String = "Input Surface Raster", ETTargetLayer As String = "Output 3D Feature Class", ETDefaultValue As String = "Default Z Value"

        ' Messages.
        Public Const cCancel As String = "Do you want to close the wizard?", ET506 As String = "Do you want to close the wizard?"
        Public Const cComplete As String = "The function completed successfully.", ET406 As String = "The function completed successfully.", DIALOG_DONE As String = "The function completed successfully."
        Public Const ET_TOOLCOMPLETE As String = "The function completed successfully."
        Public Const cSeeLogFile As String = "The function failed. See the log file for details.", ET704a As String = "The raster values could not be inverted."
        Public Const ERROR_OPERATION_INCOMPLETED As String = "The operation was not completed."
        Public Const c_ErrNoOutput As String = "No output raster was created.", ET_ER_NO_POINTS As String = "No TIN was created: the input has no valid points. "
        Public Const cSelectFirstYourInputDataset As String = "Please select the input dataset first.", ET9 As String = "Please select a raster layer first."
        Public Const ET_ER_NELAYERS As String = "Please select an input layer first.", ET95 As String = "There is no raster layer in the map."
        Public Const cUnsupportedRastersMsg As String = "Some raster layers are not supported and are not listed."
        Public Const cInvertValuesHelp As String = "Select the raster layer and the output raster, then press Finish to invert the raster values."
        Public Const c_FillDepressionsHelp As String = "Select the elevation raster and the output raster, then press Finish to fill the depressions."
        Public Const c_CleanSpikesHelp As String = "Select the Z-aware line layer, the slope tolerance and the output, then press Finish to remove the spikes."
        Public Const c_sOutOfSurface As String = "The point is outside the surface."
        Public Const cFieldNotFound As String = "The elevation field was not found.", cETSPQuery As String = "Writing the point file", cETLimitedVersion As String = "Limited version"
        Public Const CF_TE_TIN_IS_REQUIRED As String = "A TIN is required as input.", CF_TE_INVALID_RASTER_TIN_OBJECT As String = "The input raster or TIN is not valid."
        Public Const CF_TE_INVALID_POLYGONZ_TIN As String = "The input PolygonZ TIN is not valid.", ERROR_EXITING_OUTSIDE_FUNCTION As String = "Exiting function."
        Public Const cNotsupportedRTypeErr As String = ": the raster pixel type is not supported.", cIsNotValid As String = ": the output raster name is not valid."
        Public Const cExistErr As String = " already exists. Set the overwrite option to replace it.", ETGPErr_Overwrite As String = " already exists. Set the overwrite option to replace it."
        Public Const cExistingDataWarn As String = " already exists and will be overwritten.", ETGPMsg_Overwriting As String = " already exists and will be overwritten."
        Public Const ETGPErr_Invalid_Parameter As String = ": invalid parameter.", ETGPErr_Invalid_TIN As String = ": the input is not a TIN.", ETGPErr_string As String = ": the output name is not valid."
        Public Const ETGPErr_Tool_Error As String = ": tool error: ", ETGP_Process_Error As String = "Processing failed: ", ETGP_Process_Complete As String = "The tool completed successfully."
        Public Const ETSTool_Start As String = "Tool started", ETSTool_Complete As String = "Tool complete"
        Public Const cOpRouteFails As String = "The output raster was not created by ", cEndTime As String = " Clean boundaries failed: ", cCleanBoundariesdesc As String = "Clean boundaries"
        Public Const cNewCallEvent As String = "Clean boundaries started", cFoundEventSucceeded As String = "The tool completed successfully.", cGeneralFailMessage As String = "Done"
        Public Const CAN_CNCLD_Str As String = "The tool was cancelled.", CostAllocationGridText As String = " Cost allocation raster: "
        Public Const CSProcessExecuting As String = "Cost allocation started", CSProcessExecuted As String = " Cost allocation executed"
        Public Const c_ET_LogInputTitle As String = "Volume of ArcGIS TIN started", c_ET_LogOutputTitle As String = "Volume of ArcGIS TIN completed", c_ET_ActionTitle As String = "Done"
        Public Const ET_Slope_ZtoMapUnitsString As String = "Z units equal map units"
        Public Const cFILE As String = "Remove spikes started", cInterruptProcessSIgnored As String = "The run was cancelled.", cLogError As String = " Error: "
        Public Const cAlreadyOnMapNowCanAddLayer As String = "Done", cIntermediateResultLocatedAt As String = "The raster was created."
        Public Const c_Log_Processing As String = "Fill depressions started", c_Log_Success As String = "The function completed successfully.", c_Log_Failure As String = " Fill depressions failed: ", c_Log_EndLine As String = "Done"
        Public Const ET_STATTPROCLogMsg As String = "PolygonZ to TIN started", ET_MSG_TINCREATE As String = "The TIN was created.", ET_StatBatchHeaderLogMsg As String = "Done"
        Public Const ET_ERR_BLANKLAYER As String = "The run was cancelled: the layer exceeds the size limit."

    End Module

    ' Messages of the remove-spikes wizard (frmETG_CleanSpikes names some qualified, some not).
    Friend Module CleanSpikesMessages
        Public Const CMSG_NEED_RASTER_DATA As String = "There is no Z-aware line layer in the map.", CMSG_YOU_NEED_A_LAYER As String = "Please select an input layer first."
        Public Const CMSG_CLEANSPIKES_TITLE As String = "Remove Spikes", CMSG_CANCEL_PROCESSING As String = "Do you want to close the wizard?", CMSG_CANCEL_PROCESSING_TITLE As String = "Cancel"
        Public Const CMSG_CANNOT_DELETE_FC_FIRST As String = "The existing output cannot be deleted:", CMSG_VERIFY_NOT_IN_MAP As String = ". Check that it is not loaded in the map."
        Public Const CMSG_AN_ERROR_OCCURRED As String = "An error occurred. See the log file for details.", CMSG_PROCESSING_COMPLETED As String = "The function completed successfully."
    End Module

    ' Surface kinds of LayerQueries.FenlaNiaLayerType.
    Friend NotInheritable Class EtsSurfaceKinds
        Public Const RasterSurface As String = "Einzelsurface", TINSurface As String = "Tin", ShapeFileSurface As String = "Surface_Feature"
    End Class

    ' Output field names of the aspect tools.
    Friend NotInheritable Class AspectFieldNames
        Public Const AspectDegrees As String = "ASPECT"
    End Class

End Namespace

' Names of the density wizard (frmETG_Density, in namespace FenlaNia without imports): formats, the area units of
' ArcGisHelpers.ET_ConvertAreaUnits and the unit words looked for in the coordinate unit, titles and messages.
Namespace FenlaNia
    Friend Module DensityNames
        Public Const ET_Den_Code As String = "Density", ET_Den_Input As String = "Select the point layer, the population field, the output raster and the cell size, then press Finish to calculate the density.", ET_Den_LayerFilter As String = "Punkte", ET_HELP As String = "ETG_Density.htm", ET_GridLayer As String = "Save the density raster", ET_Success As String = "OK"
        Public Const ET_ERDAS As String = "IMAGINE Image", ET_Grid As String = "GRID", ET_IMG As String = "TIFF", ET_GridType As String = "GRID", ET_GridFormat As String = "GRID", ET_IMGType As String = "IMAGINE Image", ET_IMGFormat As String = "IMAGINE Image"
        Public Const ET_Cells As String = "Cells", ET_SqMile As String = "Square Miles", ET_Acres As String = "Acres", ET_SqFeet As String = "Square Feet", ET_SqMeters As String = "Square Meters"
        Public Const ET_SqYard As String = "Square Yards", ET_SqKilo As String = "Square Kilometers", ET_Hectares As String = "Hectares", ET_SqCent As String = "Square Centimeters", ET_SqInch As String = "Square Inches"
        Public Const ET_AcreUnitWord As String = "ACRE", ET_FootUnitWord As String = "FOOT"
        Public Const ET_ErrMsg_DLGTitle As String = "Density", ET_MsgCancel1 As String = "Cancel", ET_ErrMsg_18 As String = "There is no point layer in the map.", ET_ERRMsg_17 As String = "Please select an input layer first."
        Public Const ET_starttime As String = "Density started", ET_endtime As String = "Done", ET_sucessMsg As String = "The density raster was created.", ET_UnSuccessful As String = "The density raster could not be created."
    End Module
End Namespace
