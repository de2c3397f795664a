' Exposes a geoprocessing tool that turns a feature layer into a single-band raster, supplying its
' parameter definitions, validation and execution through the IGPFunction interface. ParameterInfo
' builds seven parameters in a fixed order, and both Validate and Execute read values by those
' positions: 0 is the input layer, 1 the output raster, 2 the value field, 3 the pixel size, 4 the
' cell assignment field, 5 an optional raster and 6 a boolean flag. Validate caches the
' definitions in m_parameters on first use, checks each value, and writes a reshaped output
' description back into the output parameter. Execute unpacks the run's values, handles an
' existing output, passes licensing gates, hands the work to ModuleFlags.FeaturesToRaster and then
' builds pyramids on the result. The pInputValue field is shared scratch for both methods and
' holds whichever value was unpacked last.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports RasterTools

#Region "Interface IXLABEXFeaturesToRaster"

Namespace FenlaNia
''' <summary>
''' Implements both the tool contract and background support; the shared IXLABEXTool factory at the
''' bottom of the class returns a fresh instance.
''' </summary>
Public Class IXLABEXFeaturesToRaster
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Scratch holder that Validate and Execute overwrite at every parameter step, so nothing
    ''' should rely on its contents between calls or after either method returns.
    ''' </summary>
    Private pInputValue As IGPValue
    ''' <summary>
    ''' Stays Nothing until the first Validate call fills it from ParameterInfo; after that the same
    ''' definitions are reused on every later validation.
    ''' </summary>
    Private m_parameters As IArray
    ''' <summary>
    ''' One utilities object per instance, used for unpacking and packing values, existence checks,
    ''' deleting an old output, decoding layers and opening datasets.
    ''' </summary>
    Private m_GPUtilities As GPUtilities = New GPUtilitiesClass

#Region "IGPToolBackground Interface"

    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The answer comes entirely from the shared helper; whatever the framework assigns
            ' through the setter below is discarded.
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(value As Boolean)
            ' Not used. Here only to satisfy interface requirements
        End Set
    End Property

#End Region

#Region "IGPFunction Interface"

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Features To Raster"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            ' The name object comes from the factory by a fixed key, so the tool's identity as the
            ' framework sees it rests on that key staying the same.
            Return CType(NameFactory.GetNameObject(30), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 670
        End Get
    End Property


    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help path is the application folder with resource text appended directly; no
            ' separator is inserted here, so any separator has to come from that resource text.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ET_FeaturesToRaster.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            ' Internal tool name, separate from the display name above and from the metadata file
            ' name.
            Return "ETS_FeaturesToRaster"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework's default dialog in charge of showing the
            ' parameters.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'NOT IMPLEMENTED 
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' The framework sees the tool as licensed only when the surface extension check passes;
        ' Execute still runs its own separate license gates before doing any work.
        Return LookupTables2.CheckSurfaceExtension()
    End Function

    ''' <summary>
    ''' Builds fresh definitions on every read. The order of the Add calls fixes the indexes that
    ''' Validate and Execute rely on, so inserting or reordering an entry shifts every later index
    ''' in both methods.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Dim pParameters As IArray
            Dim [paramArray] As IArray
            Dim pParameter As IGPParameterEdit
            Dim pUID As UID = New UID
            Try
                ' Class id of the custom control attached to both field parameters below.
                pUID.Value = "{7BE0FBBD-EAFC-4092-A500-ED9024781C8C}"

                [paramArray] = New ESRI.ArcGIS.esriSystem.Array
                pParameters = [paramArray]

                ' Input Feature layer
                pParameter = New GPParameter
                pParameter.DataType = New GPFeatureLayerType()
                pParameter.Value = New GPFeatureLayer
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(50849)
                ' This name is also the dependency key used by both field parameters, so it must
                ' stay in step with their AddDependency calls.
                pParameter.Name = EmbeddedResources.GetString(50876)
                pParameter.Enabled = True
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)

                ' Create raster dataset   
                pParameter = New GPParameter
                ' Required output raster; Validate later replaces its value with a clone carrying
                ' the input layer's extent and spatial reference.
                pParameter.DataType = New DERasterDatasetType()
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = EmbeddedResources.GetString(51194)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(51221)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)

                ' Field 
                pParameter = New GPParameter
                pParameter.DataType = New FieldType()
                ' The domain limits the choices to the four numeric field types, so text or date
                ' fields of the input layer are not offered.
                Dim fieldDomain As IGPFieldDomain = New GPFieldDomain()
                fieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                fieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                fieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pParameter.Domain = CType(fieldDomain, IGPDomain)
                pParameter.Value = New Field
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(52222)
                pParameter.Enabled = True
                ' Depending on the input layer's name makes the field list come from whichever
                ' layer is chosen at index 0.
                pParameter.AddDependency(EmbeddedResources.GetString(50876))
                pParameter.Name = EmbeddedResources.GetString(52245)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameter.ControlCLSID = pUID
                pParameters.Add(pParameter)

                'Pixel Size
                pParameter = New GPParameter
                ' Pixel size as a double; Validate also requires its text form to be numeric, and
                ' Execute converts it with CDbl.
                pParameter.DataType = New GPDoubleType()
                pParameter.Value = New GPDouble
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(51242)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(51261)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)

                ' CELL_ASSIGNMENT
                pParameter = New GPParameter
                ' Optional second field with the same numeric domain and the same dependency;
                ' Execute reads it only as text and passes it on as the cell assignment value.
                pParameter.DataType = New FieldType()
                Dim fieldDomain2 As IGPFieldDomain = New GPFieldDomain()
                fieldDomain2.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldDomain2.AddType(esriFieldType.esriFieldTypeInteger)
                fieldDomain2.AddType(esriFieldType.esriFieldTypeSingle)
                fieldDomain2.AddType(esriFieldType.esriFieldTypeDouble)
                pParameter.Domain = CType(fieldDomain2, IGPDomain)
                pParameter.Value = New Field
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(52268)
                pParameter.Enabled = True
                pParameter.AddDependency(EmbeddedResources.GetString(50876))
                pParameter.Name = EmbeddedResources.GetString(52297)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameter.ControlCLSID = pUID
                pParameters.Add(pParameter)

                ' Optional output create constant raster
                pParameter = New GPParameter
                ' Execute accepts either a raster layer or a raster dataset at this index and
                ' branches on the data type name of the supplied value.
                pParameter.DataType = New DERasterDatasetType()
                pParameter.DataType = New GPRasterLayerType()
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(52326)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(52353)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pParameter)

                ' Preserve features
                pParameter = New GPParameter
                ' Optional flag; Execute reads its value into addConstantRaster and passes it
                ' straight to the main routine.
                pParameter.DataType = New GPBooleanType()
                pParameter.Value = New GPBoolean
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(52380)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(52441)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pParameter)

                Return pParameters

            Catch ex As Exception
                ' Any failure while building the definitions returns Nothing instead of a partly
                ' filled array.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's internal validation first and then adds tool-specific checks, walking
    ''' the definitions and the supplied values side by side by index.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim gpMsgs As IGPMessages = New GPMessagesClass
        Dim outRasterName As String = String.Empty
        Dim inputRasterDS As IRasterDataset2 = Nothing
        Dim inputRasterLayer As IRasterLayer = Nothing
        Dim inputRaster As IRaster = Nothing
        Dim dataset As IDataset = Nothing
        Dim geoEnvelope As IEnvelope = Nothing
        Dim spatialRef As ISpatialReference = Nothing
        Dim fc As IFeatureClass = Nothing
        Try
            ' Definitions are built lazily on the first Validate call.
            If m_parameters Is Nothing Then m_parameters = Me.ParameterInfo
            ' Internal validation yields one message per parameter; the checks below replace
            ' individual entries with errors through ReplaceError instead of appending new ones.
            gpMsgs = m_GPUtilities.InternalValidate(m_parameters, paramvalues, updateValues, True, envMgr)
            Dim param As IGPParameter
            Dim paramvar As IGPParameter
            Dim retMsg As IGPMessage

            Dim i As Integer
            ' Indexes are handled in ascending order, which matters because case 1 uses the extent
            ' and spatial reference captured by case 0 earlier in the same pass.
            For i = 0 To m_parameters.Count - 1
                param = CType(m_parameters.Element(i), IGPParameter)
                paramvar = CType(paramvalues.Element(i), IGPParameter)
                pInputValue = m_GPUtilities.UnpackGPValue(paramvar)
                retMsg = gpMsgs.GetMessage(i)
                ' Empty values get no tool-specific checks; whether a required value is missing is
                ' left to the internal validation above.
                If pInputValue.IsEmpty Then
                    Continue For
                End If
                Select Case i
                    Case 0
                        If m_GPUtilities.Exists(pInputValue) Then
                            Dim tmpstring As String = pInputValue.GetAsText
                            ' When the path text contains the resource marker, it is rewritten by
                            ' WorkspaceTypeResolver.StringReplace and stored back into the value,
                            ' so later steps see the rewritten path.
                            If tmpstring.Contains(EmbeddedResources.GetString(49799)) Then
                                tmpstring = WorkspaceTypeResolver.StringReplace(tmpstring)
                                pInputValue.SetAsText(tmpstring)
                            End If
                            Dim filter As IQueryFilter = Nothing
                            ' DecodeFeatureLayer fills fc through its argument; the filter is not
                            ' used further, because only the extent and spatial reference are
                            ' needed here.
                            m_GPUtilities.DecodeFeatureLayer(pInputValue, fc, filter)
                            Dim pGeoDataset As IGeoDataset = CType(fc, IGeoDataset)
                            geoEnvelope = pGeoDataset.Extent
                            spatialRef = pGeoDataset.SpatialReference
                        Else
                            ' For a value that does not exist yet, the extent and spatial
                            ' reference are read from its data element description instead of an
                            ' opened feature class.
                            Dim pDEGeoDataset As IDEGeoDataset = CType(pInputValue, IDEGeoDataset)
                            geoEnvelope = pDEGeoDataset.Extent
                            spatialRef = pDEGeoDataset.SpatialReference
                        End If

                    Case 1
                        Dim ouputRasterName As String = String.Empty
                        Dim ouputPath As String = String.Empty
                        Dim outputWorkspace As String = String.Empty
                        Dim bLabelIsOK As Boolean = False
                        Dim tmpstring As String = pInputValue.GetAsText
                        ' The output path gets the same marker rewrite as the input before its
                        ' name is checked.
                        If tmpstring.Contains(EmbeddedResources.GetString(49799)) Then
                            tmpstring = WorkspaceTypeResolver.StringReplace(tmpstring)
                            pInputValue.SetAsText(tmpstring)
                        End If
                        ' The flag starts True; the name check may change it along with the raster
                        ' name, path, workspace and label flag.
                        Dim bOutIsInMemory As Boolean = True
                        Dim strIsValid As String = TempRasterManager.ETG_IsValidRasterName(tmpstring, ouputRasterName, ouputPath, outputWorkspace, bLabelIsOK, bOutIsInMemory)
                        ' Errors come only when the result differs from the success resource text.
                        ' A bad label reports the check's own message; otherwise an output that is
                        ' not in memory reports a fixed message. Either error ends the loop, so
                        ' later parameters get no tool-specific checks in this pass.
                        If strIsValid <> EmbeddedResources.GetString(51280) Then
                            If bLabelIsOK = False Then
                                gpMsgs.ReplaceError(i, 2, param.DisplayName & strIsValid)
                                Exit For
                            ElseIf bOutIsInMemory = False Then
                                gpMsgs.ReplaceError(i, 2, param.DisplayName & EmbeddedResources.GetString(51285))
                                Exit For
                            End If
                        End If
                        'clone the input and store within the variable
                        Dim cloneSource As IClone = CType(pInputValue, IClone)
                        Dim dgeodataset As IDEGeoDataset = CType(cloneSource.Clone, IDEGeoDataset)
                        dgeodataset.Extent = geoEnvelope
                        dgeodataset.SpatialReference = spatialRef
                        Dim dRaster As IDERasterDataset = CType(dgeodataset, IDERasterDataset)
                        dRaster.BandCount = 1
                        Dim deModify As IDataElement = CType(dRaster, IDataElement)
                        Dim gpVal As IGPValue = CType(deModify, IGPValue)
                        m_GPUtilities.PackGPValue(gpVal, paramvar)
                        Exit Select
                    Case 2
                        Exit Select
                    Case 3
                        ' The pixel size must parse as a number: "12.5" passes, "abc" is replaced
                        ' with an error. The message uses the parameter's internal name rather
                        ' than its display name.
                        If Not IsNumeric(pInputValue.GetAsText) Then
                            gpMsgs.ReplaceError(i, 2, param.Name & EmbeddedResources.GetString(51437))
                        End If
                    Case 4
                        Exit Select
                    Case Else
                        Exit Select
                End Select
            Next

            Return gpMsgs
        Catch ex As Exception
            ' Any exception adds one general error, and the messages gathered so far are still
            ' returned.
            gpMsgs.AddError(2, "Error in Validate method: " & Err.Description & "")
            Return gpMsgs
        End Try
    End Function


    ''' <summary>
    ''' Reads every value by the fixed indexes from ParameterInfo, unwrapping model variables first,
    ''' then runs the license gates and the main routine, and finally builds pyramids on the result.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim boolRange As IGPBoolean
        Dim addConstantRaster As Boolean
        Dim clonefeatureclass As IFeatureClass = Nothing
        Dim wspEnv As IGeoProcessorSettings

        Dim outVectorLayer As IFeatureClass = Nothing
        Dim outRasterDataset As IRasterDataset2 = Nothing
        Dim tempLayer As IGPParameter

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_parameters As IArray = paramvalues
            ArcGisHelpers.CheckForRequiredExtensions()
            ' Get the tool's input and output parameters
            tempLayer = CType(m_parameters.Element(0), IGPParameter)
            pInputValue = tempLayer.Value

            ' A value supplied as a model variable is unwrapped so that the real layer is decoded
            ' below.
            Dim gpvar As IGPVariable = TryCast(pInputValue, IGPVariable)
            If gpvar IsNot Nothing Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If

            '*****************************************************
            ' Get input feature class 
            '*****************************************************
            Dim filter As IQueryFilter = Nothing
            ' DecodeFeatureLayer fills clonefeatureclass, which is the input handed to the main
            ' routine.
            m_GPUtilities.DecodeFeatureLayer(pInputValue, clonefeatureclass, filter)


            '*****************************************************
            'Get output raster
            '*****************************************************
            tempLayer = CType(m_parameters.Element(1), IGPParameter)
            pInputValue = tempLayer.Value

            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            ' The output path is read before any deletion, and the same string is later passed to
            ' the main routine as the output name.
            Dim outputName As String = pInputValue.GetAsText
            wspEnv = CType(envMgr, IGeoProcessorSettings)
            ' When the output already exists, it is deleted with a warning if overwriting is
            ' enabled; otherwise the run ends with an error before any work is done.
            If m_GPUtilities.Exists(pInputValue) Then
                If wspEnv.OverwriteOutput = True Then
                    message.AddWarning(outputName & EmbeddedResources.GetString(50343))
                    m_GPUtilities.Delete(pInputValue)
                Else
                    message.AddError(2, outputName & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            '*****************************************************
            ' Get cellfield
            '*****************************************************
            tempLayer = CType(m_parameters.Element(2), IGPParameter)
            pInputValue = tempLayer.Value
            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            Dim CellField As String = pInputValue.GetAsText

            '*****************************************************
            ' Get cell size 
            '*****************************************************
            tempLayer = CType(m_parameters.Element(3), IGPParameter)
            pInputValue = tempLayer.Value
            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            ' CDbl throws on text that is not numeric, and the outer catch turns that into an
            ' error message; Validate's numeric check normally rejects such text earlier.
            Dim cellSize As Double = CDbl(pInputValue.GetAsText)

            '*****************************************************
            ' Get cell assignment method
            '*****************************************************
            tempLayer = CType(m_parameters.Element(4), IGPParameter)
            pInputValue = tempLayer.Value
            Dim gpvar2 As IGPVariable = TryCast(pInputValue, IGPVariable)
            If gpvar2 IsNot Nothing Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            ' Passed to the main routine as text, with no further checking here.
            Dim cellAssignmentType As String = pInputValue.GetAsText

            '*****************************************************
            ' Get constant raster
            '*****************************************************
            tempLayer = CType(m_parameters.Element(5), IGPParameter)
            ' Both stay Nothing unless the optional raster parameter has a value, in which case
            ' the main routine receives Nothing for that raster.
            Dim outUValRaster As IRaster = Nothing
            Dim constantRasterLayer As IRasterLayer = Nothing
            pInputValue = tempLayer.Value
            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If

            If pInputValue.IsEmpty = False Then
                ' The parameter may carry either a raster layer or a raster dataset, so the branch
                ' is chosen by data type name. Any other type adds an error and ends the run.
                If pInputValue.DataType.Name = "GPRasterLayerType" Then
                    constantRasterLayer = CType(m_GPUtilities.OpenDataset(pInputValue), IRasterLayer)
                    outUValRaster = RasterOperations.ETG_OpenRasterFromLayer(constantRasterLayer)
                ElseIf pInputValue.DataType.Name = "DERasterDatasetType" Then
                    Dim inputRasterDS As IRasterDataset2 = CType(m_GPUtilities.OpenDataset(pInputValue), IRasterDataset2)
                    ' CreateFullRaster gives a raster covering the whole dataset, matching what
                    ' the layer branch opens from a layer.
                    outUValRaster = inputRasterDS.CreateFullRaster
                Else
                    message.AddError(2, tempLayer.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
                End If
            End If

            '*****************************************************
            'Preserve features
            '*****************************************************
            tempLayer = CType(m_parameters.Element(6), IGPParameter)
            pInputValue = tempLayer.Value
            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            ' The value is cast straight to a boolean, so this index has to hold a boolean value.
            boolRange = CType(pInputValue, IGPBoolean)
            addConstantRaster = boolRange.Value

            '*****************************************************
            'Check out extensions
            '*****************************************************
            ArcGisHelpers.CheckForRequiredExtensions()
            Dim bMessageShown As Boolean
            ' The sum of three lookup entries is compared with a fixed total; any other result
            ' shows the license message and ends the run before any output is created.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bMessageShown = ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' Second gate: the product's own extension must be licensed, otherwise the same
            ' message is shown and the run ends.
            If Not LookupTables2.IsExtensionLicensed(LookupTables2.GfenlaNiaExtensionId()) Then
                ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            Dim strVERBOSE As String
            ' strVERBOSE starts from resource text, goes to the main routine, and is appended to
            ' the error message and log entry if the run fails.
            strVERBOSE = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)

            'Call Main Routine to check and Create the output Raster Dataset
            outRasterDataset = ModuleFlags.FeaturesToRaster(clonefeatureclass, outputName, CellField, cellSize, cellAssignmentType, outUValRaster, addConstantRaster, strVERBOSE)
            ' A Nothing result counts as failure: one error message, two log entries, and no
            ' pyramids are built.
            If outRasterDataset Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & strVERBOSE)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strVERBOSE, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            ' Build pyramids for the output raster
            Dim rasterPyramid2 As IRasterPyramid2
            Dim rasterPyramid As IRasterPyramid
            ' The first two characters of the platform version string choose between the two
            ' pyramid interfaces. In both branches pyramids are created only when not already
            ' present, so an output that already has them is left alone.
            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then
                rasterPyramid2 = CType(outRasterDataset, IRasterPyramid2)
                If Not rasterPyramid2.Present Then
                    rasterPyramid2.Create()
                End If
            Else
                rasterPyramid = CType(outRasterDataset, IRasterPyramid)
                If Not rasterPyramid.Present Then
                    rasterPyramid.Create()
                End If
            End If
            ' Success is logged only after pyramid building has finished; an exception there skips
            ' these entries and goes to the catch below.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            ' Any exception ends the run with a single error that combines the display name,
            ' resource text and the error description.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Factory returning a new instance; each instance has its own cached definitions and its own
    ''' utilities object.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFeaturesToRaster()
    End Function
End Class

End Namespace
#End Region
