' Defines a geoprocessing tool that turns a point feature layer into a single-band cost allocation
' raster. ParameterInfo describes six parameters in a fixed order. Validate caches that
' description in m_parameters, runs the framework's internal checks against the user's values,
' then adds checks per index and fills in the output raster's extent and spatial reference from
' the source layer. Execute reads the same six values by index and unpacks any variables. It then
' handles an existing output according to the overwrite setting, checks licensing, and hands
' raster creation to ModuleFlags.CreateNewRaster before building pyramids and writing log entries.
' Validate and Execute both use the m_gpValue field as scratch, assigning it before each read.
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ETWizard
Imports ETSCommon
Imports ETSCommonApp
Imports FenlaNia.DerivedGrids
Imports FenlaNia.SurfaceCreator
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Each instance keeps its own parameter cache, scratch value and utilities object, and the shared
''' IXLABEXTool factory creates a fresh instance on every call.
''' </summary>
Public Class IXLABEXCostAllocationSource
  Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements IGPToolBackground


#Region " Override Functions "
#Region " Class Level Variable Declarations "

    ''' <summary>
    ''' Scratch slot for the parameter value currently being read. Validate and Execute overwrite it
    ''' for each parameter index before reading it, so whatever it holds between calls carries no
    ''' meaning.
    ''' </summary>
    Private m_gpValue As IGPValue
    ''' <summary>
    ''' Validate builds this from ParameterInfo only when it is Nothing.
    ''' </summary>
    Private m_parameters As IArray
	' Cost Allocation Parameters
	' 0 - Input Source Data (Feature Layer, Class)
	' 1 - Output Raster Grid
	' 2 - Source Value Field Name
	' 3 - Source Cost Field Name
	' 4 - Search Radius
	' 5 - Data Area

#End Region

#Region "Constructor"

    ''' <summary>
    ''' One utilities object per tool instance. Validate uses it for unpacking, packing, existence
    ''' checks and layer decoding, and Execute uses the same object through an IGPUtilities view.
    ''' </summary>
    Private m_gpUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities

#End Region


    ' This function can run in the background if it is a model (only tools/functions in models can)
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The getter defers entirely to the helper, and the setter below discards any assigned
            ' value, so a caller cannot change the answer.
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

	''' <summary>
	''' Execute also uses this text as the tool name in its log entries and error messages.
	''' </summary>
	Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
		Get
			Return "Create Cost Allocation Source Grid"
		End Get
	End Property
	Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
		Get
			Return NameFactory.GetToolName(60)
		End Get
	End Property
	Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
		Get
			Return 600
		End Get
	End Property
	Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
		Get
			' The help page path is built from the running application's directory on each read,
			' so the Documentation folder must sit beside the installed assembly.
			Return My.Application.Info.DirectoryPath & "\Documentation\FenlaNia_CostAllocationSource.htm"
		End Get
	End Property
	Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
		Get
			Return "ETS_AreaWAvg.xml"
		End Get
	End Property
	''' <summary>
	''' This is the name the tool is exposed under, and it differs from the class name.
	''' </summary>
	Private ReadOnly Property FunctionName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
		Get
            Return "CostAllocationSource"
		End Get
	End Property
	Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
		Get
			Return Nothing
		End Get
	End Property

    Private Function GetRenderer(pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' The tool reports itself as licensed only when the helper finds the extension checked
        ' out. Execute separately checks out Spatial Analyst before doing any work.
        Return LookupTables2.IsExtensionCheckedOut()
    End Function

    ''' <summary>
    ''' Builds a new array on every read, so a caller that needs a stable set should cache it, as
    ''' Validate does. The order in which parameters are added here is the index contract that
    ''' Validate's Select Case and Execute's Element(n) calls rely on.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' First, create an IArray to hold the paramters
            Dim parameters As IArray
            Dim featureClassDomain As IGPFeatureClassDomain
            Dim tmpParameter As IGPParameterEdit

            'Create a UID for a feature value file.
            Dim tmpFeatureValueFile As UID = New UID
            ' Any exception while building the parameters makes the getter return Nothing.
            ' Validate then stores Nothing, its Count call throws, and its Catch reports an error;
            ' because Validate tests for Nothing, its next call tries to build the parameters
            ' again.
            Try
                tmpFeatureValueFile.Value = ET_ControlIDs.FeatureVAllocationFileControlID

                'Second, create the parameters and add them to the array
                parameters = New ESRI.ArcGIS.esriSystem.Array

                '0 Parameter (Source Data)
                tmpParameter = New GPParameter
                ' Restricting the domain to point geometry means line or polygon layers fail
                ' internal validation before the custom checks run.
                featureClassDomain = New GPFeatureClassDomain
                featureClassDomain.AddType(esriGeometryType.esriGeometryPoint)
                tmpParameter.DataType = New GPFeatureLayerType
                tmpParameter.Domain = featureClassDomain
                tmpParameter.Value = New GPFeatureLayer
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                tmpParameter.DisplayName = ET_ParamProperties.SourceLayer
                tmpParameter.Name = ET_ParamNames.SourceLayer
                tmpParameter.Enabled = True
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(tmpParameter)

                ' 1 Parameter (Output Raster)
                tmpParameter = New GPParameter
                tmpParameter.DataType = New DERasterDatasetType
                tmpParameter.Value = New DERasterDataset
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                tmpParameter.DisplayName = ET_ParamProperties.OutAllocationGrid
                tmpParameter.Enabled = True
                tmpParameter.Name = ET_ParamNames.OutAllocationGrid
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(tmpParameter)

                ' 2 Parameter (Source Value Field Name)
                tmpParameter = New GPParameter
                tmpParameter.DataType = New FieldType
                ' The value field accepts small integer, integer and double fields, while the cost
                ' field below accepts only the two integer types.
                Dim gpFieldDomain As IGPFieldDomain = New GPFieldDomain
                gpFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                gpFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                gpFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                tmpParameter.Domain = gpFieldDomain
                tmpParameter.Value = New Field
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                tmpParameter.DisplayName = ET_ParamProperties.ZField
                tmpParameter.Enabled = True
                ' The dependency on the source layer lets the framework offer that layer's fields
                ' as choices, so changing the source layer can leave a previously chosen field
                ' invalid.
                tmpParameter.AddDependency(ET_ParamNames.SourceLayer)
                tmpParameter.Name = ET_ParamNames.SourceAllocationField
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Both field parameters share this same custom control UID object.
                tmpParameter.ControlCLSID = tmpFeatureValueFile
                parameters.Add(tmpParameter)

                ' 3 Parameter (Source Cost Field Name)
                tmpParameter = New GPParameter
                tmpParameter.DataType = New FieldType
                gpFieldDomain = New GPFieldDomain
                gpFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                gpFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                tmpParameter.Domain = gpFieldDomain
                tmpParameter.Value = New Field
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                tmpParameter.DisplayName = ET_ParamProperties.CostField
                tmpParameter.Enabled = True
                tmpParameter.AddDependency(ET_ParamNames.SourceLayer)
                tmpParameter.Name = ET_ParamNames.SourceCostField
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                tmpParameter.ControlCLSID = tmpFeatureValueFile
                parameters.Add(tmpParameter)

                ' 4 Parameter (Search Radius)
                tmpParameter = New GPParameter
                tmpParameter.DataType = New GPDoubleType
                tmpParameter.Value = New GPDouble
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                tmpParameter.DisplayName = ET_ParamProperties.SearchRadius
                tmpParameter.Enabled = True
                tmpParameter.Name = ET_ParamNames.SearchRadius
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(tmpParameter)

                ' 5 Parameter (Data Area)
                tmpParameter = New GPParameter
                tmpParameter.DataType = New GPDoubleType
                tmpParameter.Value = New GPDouble
                tmpParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                tmpParameter.DisplayName = ET_ParamProperties.DataArea
                tmpParameter.Enabled = True
                tmpParameter.Name = ET_ParamNames.DataArea
                ' The data area is the only optional parameter. An empty value skips Validate's
                ' numeric check, and Execute treats it as 0.
                tmpParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameters.Add(tmpParameter)

                Return parameters

            Catch
                Return Nothing
            End Try
        End Get
    End Property
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim sourceDataEl As Integer

        Dim errors As IGPMessages = New GPMessages
        Dim param As IGPParameter
        Dim paramvar As IGPParameter
        Dim gpElement As IGPValue
        Dim message As IGPMessage
        Dim orgRaster As IRaster
        Dim inRasterDataset As IRasterDataset2
        Dim outputName As String = String.Empty
        Dim rngLayer As IRasterLayer
        Dim extent As IEnvelope
        Dim gpDEGeoDataset As IDEGeoDataset
        Dim spRef As ISpatialReference
        Dim sourceGeodataset As IGeoDataset
        Dim sourceFClass As IFeatureClass
        Dim sourceDataset As IDataset
        inRasterDataset = Nothing
        rngLayer = Nothing
        orgRaster = Nothing
        sourceDataset = Nothing
        extent = Nothing
        spRef = Nothing
        sourceFClass = Nothing
        Try
            ' The definitions are built once per instance and reused. paramvalues holds the user's
            ' current values in the same index order.
            If m_parameters Is Nothing Then m_parameters = Me.ParameterInfo

            '   Internal Validation
            errors = m_gpUtilities.InternalValidate(m_parameters, paramvalues, updateValues, True, envMgr)

            ' Ascending index order matters here. Case 1 uses the extent and spRef set by case 0
            ' earlier in the same pass; if the source is empty, both stay Nothing and are applied
            ' to the output that way.
            For sourceDataEl = 0 To m_parameters.Count - 1
                ' For each parameter modify the value that is returned in the output array (paramvalues)

                ' Get each parameter.
                param = m_parameters.Element(sourceDataEl)
                ' paramvar is the live element of paramvalues, so packing into it in case 1
                ' changes what the caller sees.
                paramvar = paramvalues.Element(sourceDataEl)
                ' Get the corresponding GP value.
                m_gpValue = m_gpUtilities.UnpackGPValue(paramvar)


                ' Our validation logic will be specific to each parameter.
                message = errors.GetMessage(sourceDataEl)
                gpElement = m_gpValue


                ' Empty values get no extra checks here, so a required parameter left empty is
                ' reported only through the messages from InternalValidate.
                If Not gpElement.IsEmpty Then
                    ' Handle each parameter differently.
                    Select Case sourceDataEl
                        Case 0 ' Source Layer
                            If m_gpUtilities.Exists(gpElement) Then
                                Dim tmpFeatLayerName As String = gpElement.GetAsText
                                ' A value containing TOC_Connection is replaced by the layer name
                                ' extracted from it, and the shortened text is stored back into
                                ' the value before it is decoded.
                                If tmpFeatLayerName.Contains(TOC_Connection) Then
                                    tmpFeatLayerName = WorkspaceTypeResolver.ExtractLayerNameFromDataSource(tmpFeatLayerName)
                                    message = gpElement.SetAsText(tmpFeatLayerName)
                                End If
                                Dim sourceQueryFilter As IQueryFilter = Nothing
                                ' Decoding yields the underlying feature class, whose extent and
                                ' spatial reference are kept for the output raster handled at
                                ' index 1.
                                m_gpUtilities.DecodeFeatureLayer(gpElement, sourceFClass, sourceQueryFilter)
                                sourceGeodataset = sourceFClass
                                extent = sourceGeodataset.Extent
                                spRef = sourceGeodataset.SpatialReference
                                Exit Select
                            Else
                                ' When the source does not exist, the value is read as a data
                                ' element that carries its own extent and spatial reference.
                                gpDEGeoDataset = gpElement
                                extent = gpDEGeoDataset.Extent
                                spRef = gpDEGeoDataset.SpatialReference
                                Exit Select
                            End If

                        Case 1 ' Output Raster Dataset
                            Dim folder As String = String.Empty
                            Dim name As String = String.Empty
                            Dim extension As String = String.Empty
                            Dim rasterHasExtension As Boolean = False
                            Dim validImageExtension As Boolean = True

                            Dim rasName As String = gpElement.GetAsText
                            If (rasName.Contains(TOC_Connection)) Then
                                rasName = WorkspaceTypeResolver.ExtractLayerNameFromDataSource(rasName)
                                message = gpElement.SetAsText(rasName)
                            End If

                            Dim validateString As String = TempRasterManager.ETG_IsValidRasterName(rasName, _
                                                                                    folder, _
                                                                                    name, _
                                                                                    extension, _
                                                                                    rasterHasExtension, _
                                                                                    validImageExtension)

                            ' There are three outcomes. A valid name passes. An invalid name with
                            ' an unrecognised image extension, or with no extension, records an
                            ' error and returns at once, skipping the remaining parameters. An
                            ' invalid name whose extension is a recognised image type falls
                            ' through without an error.
                            If validateString <> ETG_VALID_RASTER Then
                                If rasterHasExtension Then
                                    If validImageExtension = False Then
                                        errors.ReplaceError(sourceDataEl, 2, _
                                                           param.DisplayName & " is not a valid image file name.")
                                        Return errors
                                    End If
                                Else
                                    errors.ReplaceError(sourceDataEl, 2, _
                                                        param.DisplayName & validateString)
                                    Return errors
                                End If
                            End If

                            Dim tmpDERasterDataset As IDERasterDataset
                            ' Works on a clone so the unpacked value is not changed in place. The
                            ' clone receives the source extent, spatial reference and a band count
                            ' of one, then is packed back into paramvar so the output parameter
                            ' describes a raster shaped like the source.
                            gpDEGeoDataset = CType(gpElement, IClone).Clone
                            gpDEGeoDataset.Extent = extent
                            gpDEGeoDataset.SpatialReference = spRef
                            tmpDERasterDataset = gpDEGeoDataset
                            tmpDERasterDataset.BandCount = 1
                            Dim tmpDataElement As IDataElement = tmpDERasterDataset
                            Dim tmpGPValue As IGPValue = tmpDataElement
                            m_gpUtilities.PackGPValue(tmpGPValue, paramvar)

                        ' The field parameters rely only on the domain and dependency set in
                        ' ParameterInfo.
                        Case 2, 3 ' Source value and cost fields

                        Case 4 ' Search Radius
                            ' default data is number (or no data).
                            If Not IsNumeric(gpElement.GetAsText) Then
                                ' Text such as "12.5" passes IsNumeric, while text like "abc"
                                ' replaces this index's message with an error. Unlike case 1, the
                                ' loop then goes on to later parameters.
                                errors.ReplaceError(sourceDataEl, 2, _
                                    param.Name & " parameter is not specified correctly.")
                            End If

                        Case 5 ' Data Area
                            ' default data is number (or no data).
                            If Not IsNumeric(gpElement.GetAsText) Then
                                errors.ReplaceError(sourceDataEl, 2, _
                                    param.Name & " parameter is not specified correctly.")
                            End If
                    End Select
                End If
            Next
            Return errors
        Catch
            ' Any exception inside the loop adds one general error carrying Err.Description, which
            ' is returned together with the messages gathered so far.
            errors.AddError(2, _
                    "Error: " & Err.Description & " (Unable to verify parameters)")
            Return errors
        End Try

    End Function
    ''' <summary>
    ''' Reads values directly from paramvalues, so it depends on the index order set in
    ''' ParameterInfo. Any exception from reading, conversion or raster creation ends in the single
    ''' Catch at the bottom, which adds an error built from DisplayName and Err.Description.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim outputRaster As IRasterDataset2

        Dim gpUtilities As IGPUtilities = m_gpUtilities
        Dim param As IGPParameter

        Dim sourceDataset As IFeatureClass = Nothing
        Dim sourceFClass As IFeatureClass = Nothing
        outputRaster = Nothing
        Try

            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_parameters As IArray = paramvalues

            ArcGisHelpers.GP_Log_Tool_Info()
            param = m_parameters.Element(0)
            m_gpValue = param.Value

            ' Handle the situation of passing in a variable, not the value
            Dim gpVariable As IGPVariable = TryCast(m_gpValue, IGPVariable)
            ' A model variable wraps the real value, and unpacking it yields the layer itself
            ' before it is decoded into sourceDataset.
            If Not gpVariable Is Nothing Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If

            ' Passing Nothing for the query filter means only the feature class is obtained, and
            ' that alone goes on to CreateNewRaster.
            gpUtilities.DecodeFeatureLayer(m_gpValue, sourceDataset, Nothing)

            param = m_parameters.Element(1)
            m_gpValue = param.Value

            ' Handle the situation of passing in a variable, not the value
            If TypeOf m_gpValue Is IGPVariable Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If

            Dim newAllocationGrid As String = m_gpValue.GetAsText
            Dim gpEnvironment As IGeoProcessorSettings = envMgr


            ' An existing output is deleted only when the overwrite setting is on, with a warning
            ' recorded first. Otherwise an error is added and nothing is created.
            If m_gpUtilities.Exists(m_gpValue) Then
                If gpEnvironment.OverwriteOutput = True Then
                    message.AddWarning(newAllocationGrid & sCannotDeleteSourceData)
                    m_gpUtilities.Delete(m_gpValue)
                Else
                    message.AddError(2, (newAllocationGrid & sCannotDeleteData))
                    Exit Sub
                End If

            End If

            param = m_parameters.Element(2)
            m_gpValue = param.Value
            ' Handle the situation of passing in a variable, not the value
            gpVariable = TryCast(m_gpValue, IGPVariable)
            If Not gpVariable Is Nothing Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim Zfield As String = m_gpValue.GetAsText

            param = m_parameters.Element(3)
            m_gpValue = param.Value
            ' Handle the situation of passing in a variable, not the value
            gpVariable = TryCast(m_gpValue, IGPVariable)
            If Not gpVariable Is Nothing Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim costField As String = m_gpValue.GetAsText

            param = m_parameters.Element(4)
            m_gpValue = param.Value
            ' Handle the situation of passing in a variable, not the value
            gpVariable = TryCast(m_gpValue, IGPVariable)
            If Not gpVariable Is Nothing Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If
            ' CDbl throws on non-numeric text, so an invalid radius reaches the Catch below rather
            ' than producing a specific message. Validate's numeric check normally rejects that
            ' case first.
            Dim searchRadius As Double = CDbl(m_gpValue.GetAsText)

            param = m_parameters.Element(5)
            m_gpValue = param.Value
            ' Handle the situation of passing in a variable, not the value
            gpVariable = TryCast(m_gpValue, IGPVariable)
            If Not gpVariable Is Nothing Then
                m_gpValue = gpUtilities.UnpackGPValue(m_gpValue)
            End If
            ' default data is number (or no data).
            Dim dataArea As Double
            ' Empty or non-numeric data area text becomes 0; for example, a blank value gives
            ' dataArea = 0, while "250" gives 250.
            If IsNumeric(m_gpValue.GetAsText) Then
                dataArea = CDbl(m_gpValue.GetAsText)
            Else
                dataArea = 0
            End If

            Dim cancelChecked As Boolean
            ' If either check fails, the sub leaves quietly: no error message is added, only the
            ' cancel tracker lookup runs, and it returns before any log entry or raster is
            ' written.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                cancelChecked = ArcGisHelpers.FindCalledCancelTracker(CAN_CNCLD_Str)
                Exit Sub
            ElseIf LookupTables2.CheckOutSAExt(LookupTables2.GetSAExtensionCode()) = False Then
                '   Checkout Spatial Analyst Extension failed
                cancelChecked = ArcGisHelpers.FindCalledCancelTracker(CAN_CNCLD_Str)
                Exit Sub
            End If

            ' summary starts as CostAllocationGridText and is passed into CreateNewRaster. It is
            ' then appended to the failure message and to the failure log line.
            Dim summary As String = CostAllocationGridText

            ' Logs the start of the run under DisplayName before the raster is created. Both later
            ' paths, failure and success, write an executed entry to close it.
            Dim success As Boolean = LogFile.ET_WriteLogEntry(CSProcessExecuting, _
                                                                   DisplayName, True)

            ' First create the new output grid.
            outputRaster = ModuleFlags.CreateNewRaster(sourceDataset, newAllocationGrid, _
                                                        Zfield, costField, searchRadius, dataArea, _
                                                        summary)

            ' A Nothing result counts as failure: an error naming the tool and the summary is
            ' added, closing log entries are written, and no pyramids are built.
            If outputRaster Is Nothing Then
                message.AddError(2, _
                                        "Error in creating raster grid " & DisplayName & summary)

                success = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                                                        CSProcessExecuted & summary, DisplayName, True)
                success = LogFile.ET_WriteLogEntry(printSpace, myBoundary, False)
                Exit Sub
            End If

            ' The first two characters of the resolution setting decide which pyramid interface is
            ' used. In both branches pyramids are built only when absent, so an existing set is
            ' left as it is.
            If Left(ArcGisHelpers.GetSaRasterResolution(), 2) = "Ig" Then
                Dim rasPyr As IRasterPyramid2 = outputRaster
                If rasPyr.Present = False Then
                    rasPyr.Create()
                End If
            Else
                Dim rasPyr As IRasterPyramid = outputRaster
                If rasPyr.Present = False Then
                    rasPyr.Create()
                End If
            End If

            ' Closing log entries for the success path, written after pyramid creation.
            success = LogFile.ET_WriteLogEntry(CSProcessExecuted, DisplayName, True)
            success = LogFile.ET_WriteLogEntry(printSpace, myBoundary, False)

        Catch
            message.AddError(2, (Me.DisplayName & "Error: " & Err.Description))
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Shared factory. Each call returns a new instance with its own cached parameters and
    ''' utilities object.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCostAllocationSource()
    End Function
End Class
End Namespace
