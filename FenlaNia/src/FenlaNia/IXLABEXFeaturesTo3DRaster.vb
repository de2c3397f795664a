' Defines a geoprocessing tool that takes a feature layer and a raster and writes an output
' feature class built by ModuleFlags.ETG_FeaturesTo3DRaster, with an optional numeric default
' value. ParameterInfo fixes four parameters in a set order: input layer, raster, output and
' default. Validate and Execute both read them by that position. Validate runs the framework's
' standard checks against a template built once from ParameterInfo, then checks the raster's pixel
' type and rewrites the output parameter's schema as a Z-enabled copy of the input's fields.
' Execute reopens each value, deals with an existing output according to the overwrite setting,
' checks licensing and tool state, then calls the conversion routine and logs the outcome.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem

Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.CatalogUIUtilities
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports System.IO
Imports ETSCommonApp.ET
Imports FenlaNia
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ETSCommonApp.ETBarrier
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXFeaturesTo3DRaster
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Scratch slot for the most recently unpacked parameter value; Validate and Execute overwrite
    ''' it before each read, so it carries nothing from one call to the next.
    ''' </summary>
    Dim m_gpParam As IGPValue
    ''' <summary>
    ''' Holds the parameter template in Validate.
    ''' </summary>
    Private m_paramvalues As IArray
    ''' <summary>
    ''' One utilities instance serves every unpack, decode, open, delete and pack call in Validate
    ''' and Execute.
    ''' </summary>
    Private m_GPUtilities As GPUtilities = New GPUtilities
    ''' <summary>
    ''' Reports the shared background-run setting from ArcGisHelpers; assigned values are accepted
    ''' and discarded, so the framework cannot change it.
    ''' </summary>
    Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETS_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return ETTargetName
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.ETTargetFullName(29), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 160
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' Plain string concatenation with no separator added, so ETHelpFile must carry
            ' whatever separator the path needs after the application directory.
            Return My.Application.Info.DirectoryPath + ETHelpFile
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_FeaturesTo3DRaster_metadata.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get

            Return ET_Const.ETS_3DRasterCreateToolName
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework's default dialog in place.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer

        ' No custom renderer; Nothing lets the framework draw every parameter its default way.
        Return Nothing

    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed


        ' The tool counts as licensed only when the extension checkout in LookupTables2 succeeds.
        Return LookupTables2.ETS_CheckOutExtensions()
    End Function
    ''' <summary>
    ''' Builds a fresh array of the four parameter definitions on each call. The add order sets the
    ''' element indexes 0 to 3 that Validate and Execute read by position. Any exception yields
    ''' Nothing rather than a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                'Set up variables
                Dim [paramArray] As IArray
                [paramArray] = New ArrayClass

                Dim param_ContourLayer As IGPParameterEdit
                param_ContourLayer = New GPParameter

                With param_ContourLayer
                    .DataType = New GPFeatureLayerType
                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = ET_Const.ETTarget3DLayer
                    .Name = "in_ContourLayer"
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    [paramArray].Add(param_ContourLayer)

                End With


                Dim param_rasterToExtrapolation As IGPParameterEdit = New GPParameter
                With param_rasterToExtrapolation
                    .DataType = New DERasterDatasetType
                    ' This second assignment replaces the dataset type, so the parameter is
                    ' declared as a raster layer while its initial value is an empty raster
                    ' dataset. Validate and Execute accept either kind by checking the value's
                    ' data type name.
                    .DataType = New GPRasterLayerType

                    .Value = New DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = ETSRasterTo3DLayerTo3DRaster
                    .Enabled = True
                    .Name = "in_RasterToExtrapolation"

                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired


                    [paramArray].Add(param_rasterToExtrapolation)

                End With

                'raster to create
                Dim param_rasterLayer As IGPParameterEdit = New GPParameter
                With param_rasterLayer
                    ' The output is declared as a feature class. Validate later replaces its
                    ' schema with the input's fields plus Z support.
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass

                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput

                    .DisplayName = ETTargetLayer
                    .Enabled = True
                    .Name = "out_Features"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                    [paramArray].Add(param_rasterLayer)
                End With


                Dim param_DefaultValue As IGPParameterEdit = New GPParameter
                With param_DefaultValue
                    .DataType = New GPDoubleType
                    .Value = New GPDouble

                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput

                    .DisplayName = ETDefaultValue
                    .Enabled = True
                    .Name = "defaultValue"
                    ' Optional: when left blank or non-numeric, Execute falls back to 0.0.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional


                    [paramArray].Add(param_DefaultValue)
                End With


                Return [paramArray]
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's standard validation first, then walks the parameters by index to clean
    ''' quoted paths, check the raster's pixel type and derive the output schema. Errors go into the
    ''' message slot of the parameter at fault. An unsupported output type ends the walk early, so
    ''' later parameters get no custom checks. Any exception becomes a single general error.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim inputFeatureClass As IFeatureClass = Nothing
        Dim pGpMessages As IGPMessages = New GPMessages
        Dim paramx As IGPParameter
        Dim param As IGPParameter
        Dim inputDataset As IDataset
        Dim extent As IEnvelope
        Dim spatialRef As ISpatialReference
        Dim pgpMessage As IGPMessage
        Dim inputField As String = String.Empty
        Dim pRaster As IRaster
        Dim pRasterDs As IRasterDataset2 = Nothing
        Dim layer As IRasterLayer = Nothing
        Dim pixelType As Short
        Dim ext As String
        pRaster = Nothing
        Dim outDataset As IGPParameter
        Try
            inputDataset = Nothing
            extent = Nothing
            spatialRef = Nothing
            Dim gpUtil As IGPUtilities = m_GPUtilities

            ' The template is built on the first validation and kept for every later call, since
            ' InternalValidate compares incoming values against these definitions.
            If m_paramvalues Is Nothing Then
                m_paramvalues = Me.ParameterInfo

            End If

            'Do standard Validation
            pGpMessages = gpUtil.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)


            ' Bounded by the template's count, so paramvalues must hold at least as many elements;
            ' index 3 has no case here and only gets the standard checks.
            For i As Integer = 0 To m_paramvalues.Count - 1
                paramx = CType(m_paramvalues.Element(i), IGPParameter)
                param = CType(paramvalues.Element(i), IGPParameter)
                m_gpParam = gpUtil.UnpackGPValue(param)
                pgpMessage = pGpMessages.GetMessage(i)
                ' Empty values get no custom checks.
                If m_gpParam.IsEmpty Then Continue For
                Select Case i
                    Case 0 'input feature class
                        ' A layer that does not resolve to existing data is skipped here.
                        If gpUtil.Exists(m_gpParam) = False Then Continue For

                        inputField = m_gpParam.GetAsText

                        ' A path containing a single quote is cleaned and written back into the
                        ' unpacked value.
                        If inputField.Contains(ET_Const.ETS_SingleQuote) Then
                            inputField = WorkspaceTypeResolver.ETS_CleanString(inputField)
                            m_gpParam.SetAsText(inputField)
                        End If
                        Dim queryFilter As IQueryFilter = Nothing
                        ' The decoded class only lands in a local. The output schema in case 2
                        ' reads parameter 0 again on its own.
                        gpUtil.DecodeFeatureLayer(m_gpParam, inputFeatureClass, queryFilter)
                        Continue For
                    Case 1 'in_RasterToExtrapolation



                        inputField = m_gpParam.GetAsText
                        If gpUtil.Exists(m_gpParam) Then


                            If inputField.Contains(ET_Const.ETS_SingleQuote) Then
                                inputField = WorkspaceTypeResolver.ETS_CleanString(inputField)
                                m_gpParam.SetAsText(inputField)
                            End If

                            'check that the datasettype is Iraster
                            Select Case m_gpParam.DataType.Name
                                Case ET_Const.ETS_RasterLayer
                                    layer = gpUtil.OpenDataset(m_gpParam)

                                    pRaster = RasterOperations.ETG_OpenRasterFromLayer(layer)

                                Case ET_Const.ETS_RasterDataset
                                    pRasterDs = gpUtil.OpenDataset(m_gpParam)

                                    pRaster = pRasterDs.CreateFullRaster


                            End Select
                            ' The pixel type read back after this call decides the error below;
                            ' the returned text is not used.
                            ext = RasterOperations.ETG_GetPixelType(pRaster, pixelType)
                            Select Case pixelType
                                ' A pixel type of 99 is reported as an incorrect-type error on
                                ' parameter 1.
                                Case 99
                                    pGpMessages.ReplaceError(i, 2, paramx.Name & ET_Messages.Parameter_Is_Incorrect_Type_Function_Features)
                            End Select


                        Else 'go through grab the non-datasets

                            ' For a raster that does not exist, only its extent and spatial
                            ' reference are read, and both stay in locals. A value that is not a
                            ' geodataset description fails this cast and lands in the general
                            ' error handler.
                            Dim inputExtent As IDEGeoDataset
                            inputExtent = m_gpParam
                            extent = inputExtent.Extent
                            spatialRef = inputExtent.SpatialReference


                        End If
                        Continue For
                    Case 2 'raster to create
                        ' The cleaned text is used only for the workspace lookup and the shapefile
                        ' check; here it is not written back into the value.
                        Dim rasterFile As String = m_gpParam.GetAsText
                        If rasterFile.Contains(ET_Const.ETS_SingleQuote) Then
                            rasterFile = WorkspaceTypeResolver.ETS_CleanString(rasterFile)
                        End If

                        Dim path As String = ""
                        ' ETG_GetWorkspace maps the output path to a kind string. Only "Feature
                        ' Class" and "Shapefile" are handled below, and an empty result skips the
                        ' schema step.
                        path = WorkspaceTypeResolver.ETG_GetWorkspace(rasterFile)
                        If path = String.Empty Then Continue For

                        ' The output schema is derived from the input feature layer at index 0,
                        ' not from the output value.
                        outDataset = paramvalues.Element(0)
                        Dim avar As IGPValue = gpUtil.UnpackGPValue(outDataset)
                        If avar.IsEmpty Then Continue For
                        Dim inputTable As IDETable = gpUtil.DecodeDETable(avar)
                        Dim inputAdelete As IDEFeatureClass = CType(inputTable, IDEFeatureClass)
                        Dim fieldsEdit As IFieldsEdit = inputTable.Fields
                        Dim pClone As IClone = fieldsEdit
                        ' Working on a clone leaves the input's own field set untouched when Z
                        ' fields are added.
                        Dim clone As IFieldsEdit = CType(pClone.Clone, IFieldsEdit)

                        Dim modifiedFieldArray As IFields

                        modifiedFieldArray = Nothing
                        ' Example: an output resolving to "Shapefile" whose existing file reports
                        ' no Z values stops validation with an error. One that reports Z values,
                        ' or whose setting cannot be read (flag False), goes on to addZFields.
                        Select Case path
                            Case "Feature Class"
                                modifiedFieldArray = WorkspaceTypeResolver.addZField(clone)
                            Case "Shapefile"

                                Dim hasZ As Boolean = True

                                Dim bFlag As Boolean = FieldConverter.Shapefile_TryGetHasZ(rasterFile, hasZ)
                                If (bFlag = True) Then
                                    If (hasZ = False) Then
                                        pGpMessages.ReplaceError(i, 2, paramx.DisplayName & ET_Messages.Paramter_Shape_Not_Supported_SHP)
                                        Exit For
                                    End If
                                End If
                                modifiedFieldArray = WorkspaceTypeResolver.addZFields(clone)


                            Case Else
                                'We will not deal with other types of layers currently supported
                                pGpMessages.ReplaceError(i, 2, paramx.DisplayName & ET_Messages.Parameter_Not_Supported_Layer_Type)
                                Exit For
                        End Select
                        ' If the helpers return Nothing, the unmodified clone of the input fields
                        ' is used.
                        If IsNothing(modifiedFieldArray) = False Then
                            clone = modifiedFieldArray
                        End If
                        ' A clone of the output value is edited so the parameter receives a new
                        ' object with the input's shape type, HasZ set and the adjusted fields.
                        ' Packing it back lets the caller see the output schema before Execute
                        ' runs.
                        pClone = m_gpParam
                        Dim cloneValue As IGPValue = pClone.Clone
                        Dim cloneFeature As IDEFeatureClass = CType(cloneValue, IDEFeatureClass)
                        cloneFeature.ShapeType = inputAdelete.ShapeType
                        cloneFeature.HasZ = True
                        inputTable = cloneFeature
                        inputTable.Fields = clone
                        cloneValue = inputTable

                        gpUtil.PackGPValue(cloneValue, param)
                        Continue For
                End Select

            Next




        Catch
            ' Err.Description carries the text of the exception caught here.
            pGpMessages.AddError(2, ET_Messages.Edit_Function_Validate + Err.Description + ET_Messages.Edit_Function_General_Error_Messsage)
            Return pGpMessages
        End Try
        Return pGpMessages
    End Function

    ''' <summary>
    ''' Reads the four parameters in order, unwrapping variables into their values, then opens the
    ''' input layer and raster, clears or rejects an existing output, and parses the default value.
    ''' After a second license check and a tool-state check it calls the conversion routine. Each
    ''' failure is reported through message and ends the run without throwing.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim inputFeature As IFeatureClass = Nothing
        Dim pGPParam As IGPParameter
        Dim outputFName As String
        Dim pRasterDs As IRasterDataset2
        Dim pRasterLayer As IRasterLayer
        Dim outputFClass As IFeatureClass
        Dim tin As ITin = Nothing
        Dim defaultValue As Double

        Dim inputRaster As IFeatureClass = Nothing
        pRasterDs = Nothing
        pRasterLayer = Nothing
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_paramvalues As IArray = paramvalues
            ArcGisHelpers.ETS_LicenseCheck()
            pGPParam = m_paramvalues.Element(0) 'IGPParameter

            m_gpParam = pGPParam.Value
            ' Inside a model a parameter can hold a variable rather than a value; unpacking gives
            ' the underlying value, so the type and text checks below see real data.
            If TypeOf (m_gpParam) Is IGPVariable Then m_gpParam = CType(m_GPUtilities, IGPUtilities).UnpackGPValue(m_gpParam)


            Dim queryFilter As IQueryFilter = Nothing
            CType(m_GPUtilities, IGPUtilities).DecodeFeatureLayer(m_gpParam, inputFeature, queryFilter)

            'get the dataset that represents the surface

            pGPParam = m_paramvalues.Element(1) 'IGPParameter

            m_gpParam = pGPParam.Value
            If TypeOf (m_gpParam) Is IGPVariable Then m_gpParam = CType(m_GPUtilities, IGPUtilities).UnpackGPValue(m_gpParam)

            'check if it is a raster

            If m_gpParam.DataType.Name = ET_Const.ETS_RasterLayer Then
                pRasterLayer = CType(m_GPUtilities, IGPUtilities).OpenDataset(m_gpParam)
                pRasterDs = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)


            ElseIf m_gpParam.DataType.Name = ET_Const.ETS_RasterDataset Then

                pRasterDs = CType(m_GPUtilities, IGPUtilities).OpenDataset(m_gpParam)
            Else
                message.AddError(2, pGPParam.Name + ET_Messages.Parameter_Is_Incorrect_Type_End_Function)
                Exit Sub
            End If

            pGPParam = m_paramvalues.Element(2) '
            m_gpParam = pGPParam.Value
            If TypeOf (m_gpParam) Is IGPVariable Then m_gpParam = CType(m_GPUtilities, IGPUtilities).UnpackGPValue(m_gpParam)

            outputFName = m_gpParam.GetAsText
            Dim pGpEnvironment As IGeoProcessorSettings
            pGpEnvironment = envMgr
            ' An existing output is deleted only when the environment's overwrite setting is on;
            ' otherwise the run stops before any work is done.
            If CType(m_GPUtilities, IGPUtilities).Exists(m_gpParam) Then
                If pGpEnvironment.OverwriteOutput Then
                    message.AddWarning(outputFName + ET_Messages.Dataset_Already_Exists_Will_Be_Deleted)
                    CType(m_GPUtilities, IGPUtilities).Delete(m_gpParam)
                Else
                    message.AddError(2, outputFName + ET_Messages.Dataset_Already_Exists)
                    Exit Sub
                End If
            End If
            pGPParam = m_paramvalues.Element(3) '
            m_gpParam = pGPParam.Value
            If TypeOf (m_gpParam) Is IGPVariable Then m_gpParam = CType(m_GPUtilities, IGPUtilities).UnpackGPValue(m_gpParam)


            ' Non-numeric or empty text falls back to 0.0; for example "12.5" becomes 12.5, while
            ' a blank optional value gives 0.0. CDbl parses with the current culture.
            If (IsNumeric(m_gpParam.GetAsText) = True) Then
                defaultValue = CDbl(m_gpParam.GetAsText)
            Else
                defaultValue = 0.0
            End If
            ' Licensing is checked again just before the work. A disabled tool state releases the
            ' extension and ends the run with no message.
            ArcGisHelpers.ETS_LicenseCheck()
            If (LookupTables2.ETS_IsToolEnabled(LookupTables2.ETS_GetToolState()) = False) Then
                Dim blag As Boolean = ArcGisHelpers.ETS_clearextensions(ET_Const.ETS_ExtensionCode)
                Exit Sub
            End If


            ' errorMessage starts with a generic failure text and is passed to the conversion
            ' routine; whatever it holds afterwards ends the failure message.
            Dim errorMessage As String = ET_Messages.Interpolation_Did_Not_Complete_IDW

            Dim msgInfo As String = ET_Messages.Function_Started_And_Working
            Dim TargetName As String = Me.DisplayName
            Dim bIsJeoNeeded As Boolean = True
            ' The start entry is written before the conversion; its status result is not checked.
            Dim bLogStatus As Boolean = LogFile.ET_WriteLogEntry(msgInfo, TargetName, bIsJeoNeeded)
            outputFClass = ModuleFlags.ETG_FeaturesTo3DRaster(inputFeature, pRasterDs, outputFName, defaultValue, errorMessage)

            ' A Nothing result is the failure signal; the returned class is not used beyond this
            ' check.
            If outputFClass Is Nothing Then
                message.AddError(2, ET_Messages.Spatial_Analyst_Need_To_Extrapolate + Me.DisplayName + errorMessage)
                bLogStatus = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ET_Messages.Logging_Failed + errorMessage, Me.DisplayName, True)
                bLogStatus = LogFile.ET_WriteLogEntry(ET_Messages.Interpolation_Did_Not_Complete_IDW, ET_Messages.Logging_Spatial_Analyst, False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry(ET_Messages.Logging_Completed, Me.DisplayName, True)
            ' The success path writes the same second log entry as the failure path.
            bLogStatus = LogFile.ET_WriteLogEntry(ET_Messages.Interpolation_Did_Not_Complete_IDW, ET_Messages.Logging_Spatial_Analyst, False)



        Catch
            ' Any exception above, including failed casts or opens, becomes one error that
            ' includes Err.Description.
            message.AddError(2, DisplayName + ET_Messages.Function_Error + Err.Description)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a new instance of the tool.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFeaturesTo3DRaster()
    End Function
End Class
End Namespace
