Option Strict On
Option Explicit On

' Strongly typed access to My/Resources.resx (resource "My.Resources.Resources").
Namespace My.Resources
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AF_ErrorString3() As String
            Get
                Return ResourceManager.GetString("AF_ErrorString3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CommonFieldName_Aspect() As String
            Get
                Return ResourceManager.GetString("CommonFieldName_Aspect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_AdvLicensedStringLabel() As String
            Get
                Return ResourceManager.GetString("ETS_AdvLicensedStringLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_AspectFromPolygonZTINName() As String
            Get
                Return ResourceManager.GetString("ETS_AspectFromPolygonZTINName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_AspectFromPolygonZTIN_Box() As String
            Get
                Return ResourceManager.GetString("ETS_AspectFromPolygonZTIN_Box", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_AspectFromPolygonZTIN_mextension() As String
            Get
                Return ResourceManager.GetString("ETS_AspectFromPolygonZTIN_mextension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ErrorTin() As String
            Get
                Return ResourceManager.GetString("ETS_ErrorTin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_Exception() As String
            Get
                Return ResourceManager.GetString("ETS_Exception", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ExceptionCode() As String
            Get
                Return ResourceManager.GetString("ETS_ExceptionCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ExceptionCodeFinal() As String
            Get
                Return ResourceManager.GetString("ETS_ExceptionCodeFinal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_HelpFile_Path() As String
            Get
                Return ResourceManager.GetString("ETS_HelpFile_Path", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_MessageLogDone() As String
            Get
                Return ResourceManager.GetString("ETS_MessageLogDone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_MessageLogError() As String
            Get
                Return ResourceManager.GetString("ETS_MessageLogError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_MessageLogFailure() As String
            Get
                Return ResourceManager.GetString("ETS_MessageLogFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_MessageLogStart() As String
            Get
                Return ResourceManager.GetString("ETS_MessageLogStart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_MessageLogSuccess() As String
            Get
                Return ResourceManager.GetString("ETS_MessageLogSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ModelNameTin() As String
            Get
                Return ResourceManager.GetString("ETS_ModelNameTin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_NULL_String() As String
            Get
                Return ResourceManager.GetString("ETS_NULL_String", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_OutputAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ETS_OutputAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ParameterNames_InputPolygonFeatureLayer() As String
            Get
                Return ResourceManager.GetString("ETS_ParameterNames_InputPolygonFeatureLayer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ParameterNames_OutputTIN() As String
            Get
                Return ResourceManager.GetString("ETS_ParameterNames_OutputTIN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ETS_ReplaceStringWithFunctionName() As String
            Get
                Return ResourceManager.GetString("ETS_ReplaceStringWithFunctionName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_DataAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ET_DataAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_EndGP() As String
            Get
                Return ResourceManager.GetString("ET_EndGP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_EnvSetting_In_Progress() As String
            Get
                Return ResourceManager.GetString("ET_EnvSetting_In_Progress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_GPAddError() As String
            Get
                Return ResourceManager.GetString("ET_GPAddError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_GPMessage() As String
            Get
                Return ResourceManager.GetString("ET_GPMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_GPProcedureEnd() As String
            Get
                Return ResourceManager.GetString("ET_GPProcedureEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_GPProgramError() As String
            Get
                Return ResourceManager.GetString("ET_GPProgramError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_InvalidLicense() As String
            Get
                Return ResourceManager.GetString("ET_InvalidLicense", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_NoZValues() As String
            Get
                Return ResourceManager.GetString("ET_NoZValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_OverwritingExistingData() As String
            Get
                Return ResourceManager.GetString("ET_OverwritingExistingData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_ProgramError() As String
            Get
                Return ResourceManager.GetString("ET_ProgramError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_StartGP() As String
            Get
                Return ResourceManager.GetString("ET_StartGP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_XT_GP() As String
            Get
                Return ResourceManager.GetString("ET_XT_GP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ET_XYZSource() As String
            Get
                Return ResourceManager.GetString("ET_XYZSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EXMsg_EndBracket() As String
            Get
                Return ResourceManager.GetString("EXMsg_EndBracket", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorCantCreateFC() As String
            Get
                Return ResourceManager.GetString("ErrorCantCreateFC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorExists() As String
            Get
                Return ResourceManager.GetString("ErrorExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_BadInputLayer() As String
            Get
                Return ResourceManager.GetString("GPMsg_BadInputLayer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_Error4() As String
            Get
                Return ResourceManager.GetString("GPMsg_Error4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_Error99Bands() As String
            Get
                Return ResourceManager.GetString("GPMsg_Error99Bands", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_ErrorRC2() As String
            Get
                Return ResourceManager.GetString("GPMsg_ErrorRC2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_ErrorRC3() As String
            Get
                Return ResourceManager.GetString("GPMsg_ErrorRC3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_OutputExists() As String
            Get
                Return ResourceManager.GetString("GPMsg_OutputExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_OverWrite() As String
            Get
                Return ResourceManager.GetString("GPMsg_OverWrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_ProductInputErrors() As String
            Get
                Return ResourceManager.GetString("GPMsg_ProductInputErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_ProductInputErrorsEnd() As String
            Get
                Return ResourceManager.GetString("GPMsg_ProductInputErrorsEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("GPMsg_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPMsg_UnexpectedValidateError() As String
            Get
                Return ResourceManager.GetString("GPMsg_UnexpectedValidateError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_In() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_In", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_InParamHasNoZ() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_InParamHasNoZ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_In_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_In_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_Metadata() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_Metadata", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_Out() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_Out", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_Out_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_Out_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_OverWrite() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_OverWrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_ValidateRoutineFailed() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_ValidateRoutineFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_ValidateRoutineFailed1() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_ValidateRoutineFailed1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_keepFields() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_keepFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_keepFields_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_keepFields_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_maxSmoothDistance() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_maxSmoothDistance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_maxsmoothDistance_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_maxsmoothDistance_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_minIntervalCount() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_minIntervalCount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_minIntervalCount_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_minIntervalCount_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_minSegmentDistance() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_minSegmentDistance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GPPolylineZChars_minSegmentDistance_Name() As String
            Get
                Return ResourceManager.GetString("GPPolylineZChars_minSegmentDistance_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXError() As String
            Get
                Return ResourceManager.GetString("IXLABEXError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXErrorContent() As String
            Get
                Return ResourceManager.GetString("IXLABEXErrorContent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_DisplayName() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_DisplayName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_HelpFile() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_HelpFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_MetadataFile() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_MetadataFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Name() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param1() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param1_Name() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param1_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param2() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param2_Name() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param2_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param3() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXLABEXNodesPolygonZTIN_Param3_Name() As String
            Get
                Return ResourceManager.GetString("IXLABEXNodesPolygonZTIN_Param3_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseMessage() As String
            Get
                Return ResourceManager.GetString("LicenseMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LogEntryDisplay5() As String
            Get
                Return ResourceManager.GetString("LogEntryDisplay5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LogEntryDisplay6() As String
            Get
                Return ResourceManager.GetString("LogEntryDisplay6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LogInstanceString() As String
            Get
                Return ResourceManager.GetString("LogInstanceString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrNr() As String
            Get
                Return ResourceManager.GetString("MsgErrNr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property formatThousand() As String
            Get
                Return ResourceManager.GetString("formatThousand", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logMessageCantcreateFC() As String
            Get
                Return ResourceManager.GetString("logMessageCantcreateFC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logMessageStartTool() As String
            Get
                Return ResourceManager.GetString("logMessageStartTool", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logMessageStopTool() As String
            Get
                Return ResourceManager.GetString("logMessageStopTool", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logMessageToolFailed() As String
            Get
                Return ResourceManager.GetString("logMessageToolFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logProcessingDone() As String
            Get
                Return ResourceManager.GetString("logProcessingDone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property lyrTransectPoint() As String
            Get
                Return ResourceManager.GetString("lyrTransectPoint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mcGPPolylineZChars() As String
            Get
                Return ResourceManager.GetString("mcGPPolylineZChars", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessApp() As String
            Get
                Return ResourceManager.GetString("msgProcessApp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessMeasure() As String
            Get
                Return ResourceManager.GetString("msgProcessMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessProfile() As String
            Get
                Return ResourceManager.GetString("msgProcessProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessResize() As String
            Get
                Return ResourceManager.GetString("msgProcessResize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessToVisSettings() As String
            Get
                Return ResourceManager.GetString("msgProcessToVisSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessZoomOut() As String
            Get
                Return ResourceManager.GetString("msgProcessZoomOut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProcessZoomin() As String
            Get
                Return ResourceManager.GetString("msgProcessZoomin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgProfileError() As String
            Get
                Return ResourceManager.GetString("msgProfileError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgTextSurfaceExtent() As String
            Get
                Return ResourceManager.GetString("msgTextSurfaceExtent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgTypeOrientationProfile() As String
            Get
                Return ResourceManager.GetString("msgTypeOrientationProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgVisProfileError() As String
            Get
                Return ResourceManager.GetString("msgVisProfileError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgZScaling() As String
            Get
                Return ResourceManager.GetString("msgZScaling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str1() As String
            Get
                Return ResourceManager.GetString("str1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str109736() As String
            Get
                Return ResourceManager.GetString("str109736", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str109795() As String
            Get
                Return ResourceManager.GetString("str109795", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str110() As String
            Get
                Return ResourceManager.GetString("str110", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str110451() As String
            Get
                Return ResourceManager.GetString("str110451", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str111773() As String
            Get
                Return ResourceManager.GetString("str111773", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str111995() As String
            Get
                Return ResourceManager.GetString("str111995", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112046() As String
            Get
                Return ResourceManager.GetString("str112046", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112083() As String
            Get
                Return ResourceManager.GetString("str112083", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112094() As String
            Get
                Return ResourceManager.GetString("str112094", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112117() As String
            Get
                Return ResourceManager.GetString("str112117", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112128() As String
            Get
                Return ResourceManager.GetString("str112128", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112151() As String
            Get
                Return ResourceManager.GetString("str112151", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str112160() As String
            Get
                Return ResourceManager.GetString("str112160", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str137() As String
            Get
                Return ResourceManager.GetString("str137", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str158() As String
            Get
                Return ResourceManager.GetString("str158", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str165() As String
            Get
                Return ResourceManager.GetString("str165", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str200149() As String
            Get
                Return ResourceManager.GetString("str200149", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str200272() As String
            Get
                Return ResourceManager.GetString("str200272", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str200333() As String
            Get
                Return ResourceManager.GetString("str200333", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str232() As String
            Get
                Return ResourceManager.GetString("str232", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str257() As String
            Get
                Return ResourceManager.GetString("str257", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str282() As String
            Get
                Return ResourceManager.GetString("str282", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str315() As String
            Get
                Return ResourceManager.GetString("str315", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str3758() As String
            Get
                Return ResourceManager.GetString("str3758", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str39559() As String
            Get
                Return ResourceManager.GetString("str39559", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str39592() As String
            Get
                Return ResourceManager.GetString("str39592", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str50059() As String
            Get
                Return ResourceManager.GetString("str50059", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str50647() As String
            Get
                Return ResourceManager.GetString("str50647", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str50695() As String
            Get
                Return ResourceManager.GetString("str50695", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str51280() As String
            Get
                Return ResourceManager.GetString("str51280", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64() As String
            Get
                Return ResourceManager.GetString("str64", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64230() As String
            Get
                Return ResourceManager.GetString("str64230", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64239() As String
            Get
                Return ResourceManager.GetString("str64239", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64246() As String
            Get
                Return ResourceManager.GetString("str64246", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64253() As String
            Get
                Return ResourceManager.GetString("str64253", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64260() As String
            Get
                Return ResourceManager.GetString("str64260", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64271() As String
            Get
                Return ResourceManager.GetString("str64271", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64278() As String
            Get
                Return ResourceManager.GetString("str64278", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64291() As String
            Get
                Return ResourceManager.GetString("str64291", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64306() As String
            Get
                Return ResourceManager.GetString("str64306", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str64323() As String
            Get
                Return ResourceManager.GetString("str64323", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67400() As String
            Get
                Return ResourceManager.GetString("str67400", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67427() As String
            Get
                Return ResourceManager.GetString("str67427", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67444() As String
            Get
                Return ResourceManager.GetString("str67444", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67616() As String
            Get
                Return ResourceManager.GetString("str67616", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67735() As String
            Get
                Return ResourceManager.GetString("str67735", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str67979() As String
            Get
                Return ResourceManager.GetString("str67979", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str70548() As String
            Get
                Return ResourceManager.GetString("str70548", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str70816() As String
            Get
                Return ResourceManager.GetString("str70816", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76295() As String
            Get
                Return ResourceManager.GetString("str76295", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76356() As String
            Get
                Return ResourceManager.GetString("str76356", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76443() As String
            Get
                Return ResourceManager.GetString("str76443", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76518() As String
            Get
                Return ResourceManager.GetString("str76518", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76597() As String
            Get
                Return ResourceManager.GetString("str76597", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76668() As String
            Get
                Return ResourceManager.GetString("str76668", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76741() As String
            Get
                Return ResourceManager.GetString("str76741", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76812() As String
            Get
                Return ResourceManager.GetString("str76812", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76853() As String
            Get
                Return ResourceManager.GetString("str76853", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str76928() As String
            Get
                Return ResourceManager.GetString("str76928", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str78523() As String
            Get
                Return ResourceManager.GetString("str78523", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str78608() As String
            Get
                Return ResourceManager.GetString("str78608", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str81() As String
            Get
                Return ResourceManager.GetString("str81", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPan() As String
            Get
                Return ResourceManager.GetString("strPan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strZoomIn() As String
            Get
                Return ResourceManager.GetString("strZoomIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strZoomOut() As String
            Get
                Return ResourceManager.GetString("strZoomOut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay1() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay2() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay3() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay4() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay6() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplay7() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplay7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcDisplayName() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcDisplayName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcMetadataFile() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcMetadataFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName1() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName2() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName3() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName4() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName6() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_ETSRasterCalcName7() As String
            Get
                Return ResourceManager.GetString("tt_GP_ETSRasterCalcName7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tt_GP_HelpFile() As String
            Get
                Return ResourceManager.GetString("tt_GP_HelpFile", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
