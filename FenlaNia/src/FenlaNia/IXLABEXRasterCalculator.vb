Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports muParser
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing function that computes one raster from up to four input rasters and a typed
''' expression. Parameter positions are fixed: 0-3 are inputs, 4 is the output and 5 is the
''' expression. Validate and Execute both read the parameters by these positions.
''' </summary>
Public Class IXLABEXRasterCalculator
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    Dim paramInfoArray As IArray
    Dim gpUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass
    ''' <summary>
    ''' Created only in IsLicensed. Validate passes it to the expression parser, so IsLicensed has
    ''' to run before any expression is checked.
    ''' </summary>
    Dim m_parser As Parser


#Region "IGPToolBackground Members"
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' Background support is decided by the helper alone, and the setter ignores any value
            ' it is given.
            Return ArcGisHelpers.BackgroundGPSupported()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#End Region
#Region "IGPFunction members"
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return My.Resources.tt_GP_ETSRasterCalcDisplayName
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            'QI for the name object from this object
            Dim toolId As Integer = 66
            Return NameFactory.XQ_GetName(toolId)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 820
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The two strings are joined directly, so any path separator has to come from the
            ' resource string.
            Return My.Application.Info.DirectoryPath & My.Resources.tt_GP_HelpFile
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return My.Resources.tt_GP_ETSRasterCalcMetadataFile
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return My.Resources.tt_GP_ETSRasterCalcName 'name of the function 
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The parser is built with the current culture's decimal sign, so numbers typed in the
        ' expression are read in the user's own format.
        Dim cultureDecimalSign As String = ArcGisHelpers.ET_GetDecimalSign()
        m_parser = FormulaFunctions.ET_InitParser(cultureDecimalSign)
        ' Starting the parser here is a side effect of the licence query, and the query result
        ' does not depend on it.
        Return LookupTables2.XT_IsLicensed()

    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            'Provide the information for the parameters for this tool

            Try
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass()

                'First parameter (input 1)
                Dim Param1 As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                Param1.DataType = New DERasterDatasetTypeClass()
                ' This assignment replaces the dataset type set on the line above, so each input
                ' takes the raster layer type. Its value still starts as an empty raster dataset.
                Param1.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerTypeClass
                Param1.Value = New DERasterDatasetClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay1
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName1
                ' Only the first input is required. Inputs 2-4 are optional, and Validate tells
                ' the parser which of them are filled in.
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(Param1)

                'Second parameter (input 2)
                Param1 = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                Param1.DataType = New DERasterDatasetTypeClass()
                Param1.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerTypeClass
                Param1.Value = New DERasterDatasetClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay2
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName2
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(Param1)

                'Third parameter (input 3)
                Param1 = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                Param1.DataType = New DERasterDatasetTypeClass()
                Param1.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerTypeClass
                Param1.Value = New DERasterDatasetClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay3
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName3
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(Param1)

                'Fourth parameter (input 4)
                Param1 = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                Param1.DataType = New DERasterDatasetTypeClass()
                Param1.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerTypeClass
                Param1.Value = New DERasterDatasetClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay4
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName4
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(Param1)

                'Fifth parameter (output 1)
                Param1 = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                ' The output accepts only the raster dataset type; unlike the inputs, no layer
                ' type is set.
                Param1.DataType = New DERasterDatasetTypeClass()
                Param1.Value = New DERasterDatasetClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay6
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName6
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(Param1)

                'Sixth parameter (expression)
                Param1 = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                Param1.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringTypeClass()
                Param1.Value = New ESRI.ArcGIS.Geoprocessing.GPStringClass
                Param1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                Param1.DisplayName = My.Resources.tt_GP_ETSRasterCalcDisplay7
                Param1.Enabled = True
                Param1.Name = My.Resources.tt_GP_ETSRasterCalcName7
                Param1.ParameterType() = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(Param1)

                ' The order of the Add calls sets the indices used by Select Case i in Validate
                ' and by Element(n) in Execute. Reordering them breaks both methods.
                Return parameterArray

            Catch ex As Exception
                ' Any failure while building the parameters returns Nothing, not a partial array.
                Return Nothing
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Shared by Validate and Execute. It holds whichever parameter value was unpacked last.
    ''' </summary>
    Private gpValue As ESRI.ArcGIS.Geodatabase.IGPValue

    ''' <summary>
    ''' The internal validation runs first and fills one message per parameter. After that, only
    ''' non-empty parameters get the extra checks. Each check overwrites that parameter's message
    ''' with an error of severity 2.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim result As IGPMessages = New GPMessagesClass
        Dim inputRaster As IRaster = Nothing
        Dim inputRasterDataset2 As IRasterDataset2 = Nothing

        Dim resExtent1 As IEnvelope = Nothing
        Dim resExtent2 As IEnvelope = Nothing
        Dim resExtent3 As IEnvelope = Nothing
        Dim resExtent4 As IEnvelope = Nothing

        Dim rasBandCount As Short
        Dim rasterLayer As IRasterLayer = Nothing
        Dim spatRef1 As ISpatialReference = Nothing
        Dim spatRef2 As ISpatialReference = Nothing
        Dim spatRef3 As ISpatialReference = Nothing
        Dim spatRef4 As ISpatialReference = Nothing
        Dim pDEDataset As IDEGeoDataset
        Dim rasterPrefix As String
        ' These flags record which of the four inputs are filled in. The expression check uses
        ' them, so they must be set before index 5 is reached.
        Dim hasSpatRef1, hasSpatRef2, hasSpatRef3, hasSpatRef4 As Boolean

        'set flags
        hasSpatRef1 = False
        hasSpatRef2 = False
        hasSpatRef3 = False
        hasSpatRef4 = False
        Dim errMsg As String
        Dim i As Integer
        Try
            ' The parameter description is built on first use and then reused on later calls.
            If paramInfoArray Is Nothing Then
                'Get default info on params
                paramInfoArray = ParameterInfo
            End If

            'validate the environments
            result = gpUtilities.InternalValidate(paramInfoArray, paramvalues, updateValues, True, envMgr)

            ' The order matters here. The output (4) is handled after the inputs so that
            ' resExtent1 and spatRef1 are already set, and the expression (5) comes last so that
            ' every hasSpatRef flag is known.
            For i = 0 To paramInfoArray.Count - 1

                Dim gpParam As IGPParameter = paramInfoArray.Element(i)
                Dim param As IGPParameter = paramvalues.Element(i)


                gpValue = gpUtilities.UnpackGPValue(param)
                Dim paramMsg As IGPMessage = result.GetMessage(i)

                'test if whether the parameter was even requested for input
                If gpValue.IsEmpty Then
                    'the current paramter is not mandatory and wasn't requested so skip validation
                Else

                    Select Case i
                        Case 0 'first input dataset
                            ' Despite its name, errMsg holds the parameter's text value, not an
                            ' error message.
                            errMsg = gpValue.GetAsText
                            'test if whether it exists or not, (may have been typed in and doesn't exist)
                            If gpUtilities.Exists(gpValue) Then
                                ' The state marker is stripped and the cleaned text is written
                                ' back before the dataset is opened by that text.
                                If errMsg.Contains(basET_Const.ET_GP_AppStateMarker) Then
                                    errMsg = WorkspaceTypeResolver.ET_GP_RemoveStateMarkerFromString(errMsg)
                                    paramMsg = gpValue.SetAsText(errMsg)
                                End If

                                'we need to qualify whether it is a raster layer or a rasterdataset since the gpUtilities functions are not
                                'handling rasterlayers yet (9.1 shipping)
                                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then 'raster layers
                                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = RasterOperations.ETG_OpenRasterFromLayer(rasterLayer)
                                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                                    inputRasterDataset2 = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = inputRasterDataset2.CreateFullRaster
                                End If

                                ' The extent and spatial reference are read from the opened
                                ' raster. For the first input they later describe the output.
                                Dim pGeoDataset As IGeoDataset = inputRaster
                                resExtent1 = pGeoDataset.Extent
                                spatRef1 = pGeoDataset.SpatialReference

                                'we could also check the pixeltype here in addition to setting the extent, any errors are returned to the user immediately
                                '
                                rasterPrefix = RasterOperations.ETG_GetPixelType(inputRaster, rasBandCount)
                                'at the moment if you have more than 99 bands in your raster it doesn't highlight which one is incorrect
                                'we need to change the first band to error mode intentionally to catch what is probably a wrong file format
                                If rasBandCount = 99 Then
                                    ' A band count of exactly 99 turns this parameter's message
                                    ' into an error.
                                    result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_Error99Bands)
                                End If
                            Else 'assume dataset
                                ' When the dataset cannot be found, the extent and spatial
                                ' reference come from the data element itself. The presence flag
                                ' below is set either way.
                                pDEDataset = gpValue
                                resExtent1 = pDEDataset.Extent
                                spatRef1 = pDEDataset.SpatialReference
                            End If
                            ' The flag is set whether or not the dataset exists, so the expression
                            ' may refer to an input that is typed in but not yet created.
                            hasSpatRef1 = True

                        ' Cases 1-3 repeat case 0 for the second, third and fourth input slots.
                        Case 1 'second input dataset
                            errMsg = gpValue.GetAsText
                            'test if whether it exists or not, (may have been typed in and doesn't exist)
                            If gpUtilities.Exists(gpValue) Then
                                If errMsg.Contains(basET_Const.ET_GP_AppStateMarker) Then
                                    errMsg = WorkspaceTypeResolver.ET_GP_RemoveStateMarkerFromString(errMsg)
                                    gpValue.SetAsText(errMsg)
                                End If

                                'we need to qualify whether it is a raster layer or a rasterdataset since the gpUtilities functions are not
                                'handling rasterlayers yet (9.1 shipping)
                                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then 'raster layers
                                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = RasterOperations.ETG_OpenRasterFromLayer(rasterLayer)
                                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                                    inputRasterDataset2 = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = inputRasterDataset2.CreateFullRaster
                                End If

                                Dim pGeoDataset As IGeoDataset = inputRaster
                                resExtent2 = pGeoDataset.Extent
                                spatRef2 = pGeoDataset.SpatialReference

                                'we could also check the pixeltype here in addition to setting the extent, any errors are returned to the user immediately
                                '
                                rasterPrefix = RasterOperations.ETG_GetPixelType(inputRaster, rasBandCount)
                                'at the moment if you have more than 99 bands in your raster it doesn't highlight which one is incorrect
                                'we need to change the first band to error mode intentionally to catch what is probably a wrong file format
                                If rasBandCount = 99 Then
                                    result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_Error99Bands)
                                End If
                            Else 'assume dataset
                                pDEDataset = gpValue
                                resExtent2 = pDEDataset.Extent
                                spatRef2 = pDEDataset.SpatialReference
                            End If

                            hasSpatRef2 = True

                        Case 2 'third input dataset
                            errMsg = gpValue.GetAsText
                            'test if whether it exists or not, (may have been typed in and doesn't exist)
                            If gpUtilities.Exists(gpValue) Then
                                If errMsg.Contains(basET_Const.ET_GP_AppStateMarker) Then
                                    errMsg = WorkspaceTypeResolver.ET_GP_RemoveStateMarkerFromString(errMsg)
                                    gpValue.SetAsText(errMsg)
                                End If

                                'we need to qualify whether it is a raster layer or a rasterdataset since the gpUtilities functions are not
                                'handling rasterlayers yet (9.1 shipping)
                                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then 'raster layers
                                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = RasterOperations.ETG_OpenRasterFromLayer(rasterLayer)
                                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                                    inputRasterDataset2 = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = inputRasterDataset2.CreateFullRaster
                                End If

                                Dim pGeoDataset As IGeoDataset = inputRaster
                                resExtent3 = pGeoDataset.Extent
                                spatRef3 = pGeoDataset.SpatialReference

                                'we could also check the pixeltype here in addition to setting the extent, any errors are returned to the user immediately
                                '
                                rasterPrefix = RasterOperations.ETG_GetPixelType(inputRaster, rasBandCount)
                                'at the moment if you have more than 99 bands in your raster it doesn't highlight which one is incorrect
                                'we need to change the first band to error mode intentionally to catch what is probably a wrong file format
                                If rasBandCount = 99 Then
                                    result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_Error99Bands)
                                End If
                            Else 'assume dataset
                                pDEDataset = gpValue
                                resExtent3 = pDEDataset.Extent
                                spatRef3 = pDEDataset.SpatialReference
                            End If
                            hasSpatRef3 = True

                        Case 3 'fourth input dataset
                            errMsg = gpValue.GetAsText
                            'test if whether it exists or not, (may have been typed in and doesn't exist)
                            If gpUtilities.Exists(gpValue) Then
                                If errMsg.Contains(basET_Const.ET_GP_AppStateMarker) Then
                                    errMsg = WorkspaceTypeResolver.ET_GP_RemoveStateMarkerFromString(errMsg)
                                    gpValue.SetAsText(errMsg)
                                End If

                                'we need to qualify whether it is a raster layer or a rasterdataset since the gpUtilities functions are not
                                'handling rasterlayers yet (9.1 shipping)
                                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then 'raster layers
                                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = RasterOperations.ETG_OpenRasterFromLayer(rasterLayer)
                                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                                    inputRasterDataset2 = gpUtilities.OpenDataset(gpValue)
                                    inputRaster = inputRasterDataset2.CreateFullRaster
                                End If

                                Dim pGeoDataset As IGeoDataset = inputRaster
                                resExtent4 = pGeoDataset.Extent
                                spatRef4 = pGeoDataset.SpatialReference

                                'we could also check the pixeltype here in addition to setting the extent, any errors are returned to the user immediately
                                '
                                rasterPrefix = RasterOperations.ETG_GetPixelType(inputRaster, rasBandCount)
                                'at the moment if you have more than 99 bands in your raster it doesn't highlight which one is incorrect
                                'we need to change the first band to error mode intentionally to catch what is probably a wrong file format
                                If rasBandCount = 99 Then
                                    result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_Error99Bands)
                                End If
                            Else 'assume dataset
                                pDEDataset = gpValue
                                resExtent4 = pDEDataset.Extent
                                spatRef4 = pDEDataset.SpatialReference
                            End If
                            hasSpatRef4 = True

                        Case 4 'output dataset
                            Dim rasName As String = String.Empty
                            Dim dsName As String = String.Empty
                            Dim wsName As String = String.Empty
                            Dim hasint As Boolean = False
                            Dim msgParamName As String = gpValue.GetAsText
                            If msgParamName.Contains(basET_Const.ET_GP_AppStateMarker) Then
                                msgParamName = WorkspaceTypeResolver.ET_GP_RemoveStateMarkerFromString(msgParamName)
                                paramMsg = gpValue.SetAsText(msgParamName)
                            End If
                            Dim isOut As Boolean = True
                            Dim errString As String
                            ' ETG_IsValidRasterName splits the name into raster, dataset and
                            ' workspace parts and sets hasint and isOut through its ByRef
                            ' arguments. The result is OK only when it equals ET_GP_OK.
                            errString = TempRasterManager.ETG_IsValidRasterName(msgParamName, rasName, dsName, wsName, hasint, isOut)
                            If errString <> basET_Const.ET_GP_OK Then
                                ' An error is reported only when hasint or isOut is False. A
                                ' non-OK result with both flags True is let through without a
                                ' message.
                                If Not hasint Then
                                    result.ReplaceError(i, 2, gpParam.DisplayName & errString)
                                    ' Exit For ends the whole loop, so the expression (index 5) is
                                    ' not checked in this pass.
                                    Exit For
                                End If
                                If Not isOut Then
                                    result.ReplaceError(i, 2, gpParam.DisplayName & My.Resources.GPMsg_Error4)
                                    Exit For
                                End If
                            End If

                            'this is the output dataset, so get the attributes of add geometry at
                            'least, so we can test for compatibility
                            Dim pTmp As IClone = gpValue
                            ' The value is cloned before being changed, and the copy is written
                            ' back below. The output is described as a single-band raster with the
                            ' extent and spatial reference of the first input.
                            pDEDataset = pTmp.Clone
                            pDEDataset.Extent = resExtent1
                            pDEDataset.SpatialReference = spatRef1
                            Dim intpoutDS As IDERasterDataset = pDEDataset
                            intpoutDS.BandCount = 1
                            Dim pDEBaseDataset As IDataElement = intpoutDS
                            Dim pVal As IGPValue = pDEBaseDataset
                            ' Packing the edited element into the parameter makes the output's
                            ' geometry visible to anything that reads the parameter after
                            ' validation.
                            gpUtilities.PackGPValue(pVal, param)
                            Exit Select

                        Case 5 'expression string
                            Dim expStr As String = gpValue.GetAsText
                            Dim retValue As String = ""
                            Dim varName As String = ""
                            Dim thirdName As String = ""
                            Dim fourthName As String = ""

                            ' The parser returns a string. Text that is not numeric means the
                            ' expression failed, and varName is added to the message. A numeric
                            ' result passes unless it is one of the two codes below.
                            Dim returnStr As String = FormulaFunctions.ET_ParseExpression(m_parser, hasSpatRef1, hasSpatRef2, hasSpatRef3, hasSpatRef4, expStr, retValue, varName, thirdName, fourthName)
                            'if not a number then there should be an error
                            If Not IsNumeric(returnStr) Then
                                'an error has occurred
                                result.ReplaceError(i, 2, gpParam.Name & My.Resources.AF_ErrorString3 & varName)
                            Else

                                'number
                                Select Case returnStr
                                    ' The c_OKZero and c_NoOperands results are both reported as
                                    ' errors, each with its own message.
                                    Case muParser.c_OKZero
                                        result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_ErrorRC3)
                                    Case muParser.c_NoOperands
                                        'there are no operands paramter in error
                                        result.ReplaceError(i, 2, gpParam.Name & My.Resources.GPMsg_ErrorRC2)
                                End Select

                            End If
                            Exit Select
                    End Select
                End If
            Next

        Catch ex As Exception
            ' i still holds the index being processed when the exception was raised, so the error
            ' lands on that parameter. An exception before the loop reports against index 0.
            result.ReplaceError(i, 2, My.Resources.GPMsg_UnexpectedValidateError & Err.Description & My.Resources.EXMsg_EndBracket)
            Return result
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Reads the parameters by position and opens up to four inputs. It handles an existing output,
    ''' checks the licence and registration, runs the calculation, and then logs the run and builds
    ''' pyramids.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        'define object for use with the dialog value(s)
        Dim inputRasterLayer1 As IRasterDataset2
        ' The names are shifted by one: inputRasterLayer1 is parameter 0, and inputRaster1 to
        ' inputRaster3 are parameters 1 to 3.
        Dim inputRaster1 As IRasterDataset2
        Dim inputRaster2 As IRasterDataset2
        Dim inputRaster3 As IRasterDataset2
        Dim gpParam As IGPParameter
        Dim rasterLayer As IRasterLayer = Nothing

        inputRasterLayer1 = Nothing
        inputRaster1 = Nothing
        inputRaster2 = Nothing
        inputRaster3 = Nothing

        Try

            ' A local holds the run's parameter values; the field keeps the cached description.
            Dim paramInfoArray As IArray = paramvalues

            'Validate the AppState info
            ArcGisHelpers.ValidateAppState()
            '*** MUST BE THE FIRST PARAMETER ***'

            'Get the first parameter
            gpParam = paramInfoArray.Element(0)

            'Utility object to unpack the value
            Dim gpVariable As IGPVariable
            gpValue = gpParam.Value

            gpVariable = TryCast(gpValue, IGPVariable)
            If gpVariable IsNot Nothing Then
                ' Model variables wrap the real value, so they are unpacked before the data type
                ' is tested.
                gpValue = gpUtilities.UnpackGPValue(gpValue)
            End If

            If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then 'raster layers
                rasterLayer = gpUtilities.OpenDataset(gpValue)
                inputRasterLayer1 = RasterOperations.ETG_RasterDatasetFromLayer(rasterLayer)
            ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then 'rasterdatasets
                inputRasterLayer1 = gpUtilities.OpenDataset(gpValue)
            Else
                'raise an error
                message.AddError(2, gpParam.Name & My.Resources.GPMsg_BadInputLayer)
                Exit Sub
            End If

            'Get the next parameter
            gpParam = paramInfoArray.Element(1)

            'Utility object to unpack the value
            gpValue = gpParam.Value

            ' An empty optional input stays Nothing and is passed to the calculator as Nothing.
            If gpValue.IsEmpty = False Then
                gpVariable = TryCast(gpValue, IGPVariable)
                If gpVariable IsNot Nothing Then
                    gpValue = gpUtilities.UnpackGPValue(gpValue)
                End If

                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then
                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                    inputRaster1 = RasterOperations.ETG_RasterDatasetFromLayer(rasterLayer)
                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                    inputRaster1 = gpUtilities.OpenDataset(gpValue)
                Else
                    'raise an error
                    message.AddError(2, gpParam.Name & My.Resources.GPMsg_BadInputLayer)
                    Exit Sub
                End If
            End If

            'Get the next parameter
            gpParam = paramInfoArray.Element(2)
            gpValue = gpParam.Value

            If gpValue.IsEmpty = False Then
                'Utility object to unpack the value
                If TypeOf gpValue Is IGPVariable Then
                    gpValue = gpUtilities.UnpackGPValue(gpValue)
                End If

                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then
                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                    inputRaster2 = RasterOperations.ETG_RasterDatasetFromLayer(rasterLayer)
                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                    inputRaster2 = gpUtilities.OpenDataset(gpValue)
                Else
                    'raise an error
                    message.AddError(2, gpParam.Name & My.Resources.GPMsg_BadInputLayer)
                    Exit Sub
                End If
            End If

            'Get the next parameter
            gpParam = paramInfoArray.Element(3)
            gpValue = gpParam.Value

            If gpValue.IsEmpty = False Then
                'Utility object to unpack the value
                If TypeOf gpValue Is IGPVariable Then
                    gpValue = gpUtilities.UnpackGPValue(gpValue)
                End If

                If gpValue.DataType.Name = basET_Const.ET_GP_RasterLayerType Then
                    rasterLayer = gpUtilities.OpenDataset(gpValue)
                    inputRaster3 = RasterOperations.ETG_RasterDatasetFromLayer(rasterLayer)
                ElseIf gpValue.DataType.Name = basET_Const.ET_GP_RasterDatasetType Then
                    inputRaster3 = gpUtilities.OpenDataset(gpValue)
                Else
                    'raise an error
                    message.AddError(2, gpParam.Name & My.Resources.GPMsg_BadInputLayer)
                    Exit Sub
                End If
            End If

            'get output location
            gpParam = paramInfoArray.Element(4)
            gpValue = gpParam.Value

            'Utility object to unpack the value
            gpVariable = TryCast(gpValue, IGPVariable)
            If gpVariable IsNot Nothing Then
                gpValue = gpUtilities.UnpackGPValue(gpValue)
            End If

            Dim rasterDataset As String = gpValue.GetAsText

            'Get some environment variables needed by tool
            Dim gpEnvMgr As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted only when the overwrite environment is on, with a
            ' warning logged first. Otherwise an error is added.
            If gpUtilities.Exists(gpValue) Then
                If gpEnvMgr.OverwriteOutput Then
                    message.AddWarning(rasterDataset & My.Resources.GPMsg_OverWrite)
                    gpUtilities.Delete(gpValue)
                Else
                    message.AddError(2, rasterDataset & My.Resources.GPMsg_OutputExists)
                    Exit Sub
                End If
            End If

            'get equation from textbox 
            gpParam = paramInfoArray.Element(5)
            gpValue = gpParam.Value

            Dim eqnStr As String = gpValue.GetAsText

            Dim checkSum As Integer
            ' This adds three lookup-table entries, counting the first one twice. Any total other
            ' than 10 shows the licence message and leaves before any log entry or output is
            ' written.
            checkSum = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
            If checkSum <> 10 Then
                ArcGisHelpers.ShowLicenseMessage(My.Resources.LicenseMessage)
                Exit Sub
            End If

            'test for registered
            If Not LookupTables2.XT_UnlockDemoIsRegistered(LookupTables2.XT_GetRegistrationInfo()) Then
                ArcGisHelpers.ShowLicenseMessage(My.Resources.LicenseMessage)
                Exit Sub
            End If

            Dim sSource As String = My.Resources.LogEntryDisplay6
            Dim sAction As String = DisplayName
            Dim bError As Boolean = True

            ' An entry is logged before the calculation starts, so it is written even when the
            ' calculation then fails.
            LogFile.ET_WriteLogEntry(sSource, sAction, bError)

            Dim outputRaster As IRasterDataset2 = Nothing

            'Do the analysis
            outputRaster = ModuleFlags.IXLABEX_RasterCalculator(rasterDataset, inputRasterLayer1, inputRaster1, inputRaster2, inputRaster3, eqnStr, True, False, False)

            'problems
            If outputRaster Is Nothing Then
                ' A Nothing result adds the error and writes two log entries. The second entry,
                ' with empty source and action and False, is written at the end of both branches.
                message.AddError(2, My.Resources.GPMsg_ProductInputErrors & DisplayName & My.Resources.GPMsg_ProductInputErrorsEnd)

                sSource = ArcGisHelpers.ET_GetVerString() & My.Resources.LogInstanceString
                sAction = DisplayName
                bError = True
                LogFile.ET_WriteLogEntry(sSource, sAction, bError)

                sSource = ""
                sAction = ""
                bError = False
                LogFile.ET_WriteLogEntry(sSource, sAction, bError)
            Else
                'we should pass an IGeoProcessor interface into this function for the app class and use it instead of
                'this ugly bit of code
                If Left(ArcGisHelpers.XT_GetApplicationName(), 2) = My.Resources.ET_XT_GP Then
                    ' The first two characters of the application name choose between the
                    ' IRasterPyramid2 and IRasterPyramid paths. In both cases pyramids are built
                    ' only when none are present.
                    Dim pyramidGP As IRasterPyramid2 = outputRaster
                    If Not pyramidGP.Present Then
                        pyramidGP.Create()
                    End If
                Else
                    Dim pyramid As IRasterPyramid = outputRaster
                    If Not pyramid.Present Then
                        pyramid.Create()
                    End If
                End If

                sSource = My.Resources.LogEntryDisplay5
                sAction = DisplayName
                bError = True
                LogFile.ET_WriteLogEntry(sSource, sAction, bError)

                'general end of function error handling
                sSource = ""
                sAction = ""
                bError = False
                LogFile.ET_WriteLogEntry(sSource, sAction, bError)

            End If
        Catch

            ' This path adds an error with Err.Description and writes no log entry.
            message.AddError(2, DisplayName & My.Resources.GPMsg_UnexpectedError & Err.Description)
        End Try

    End Sub

#End Region

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterCalculator()
    End Function
End Class
End Namespace
