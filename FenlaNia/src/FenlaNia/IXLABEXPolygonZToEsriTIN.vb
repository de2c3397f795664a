' Defines a geoprocessing tool that builds a TIN from a feature class whose features carry Z
' values. ParameterInfo declares two parameters by position: the input feature layer at index 0
' and the output TIN at index 1. Validate first lets GPUtilities check the values. It then
' requires Z values and a matching shape type on the input, and copies the input's extent and
' spatial reference onto the output TIN element. Execute decodes both parameters, passes two
' lookup-table gates, and calls ConversionFlags.PolygonFCToTIN. It writes log entries around the
' call.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.datasourcesraster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXPolygonZToEsriTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Shared by Validate and Execute for unpacking, packing and decoding parameter values.
    ''' </summary>
    Dim m_gpUtil As GPUtilities = New GPUtilitiesClass
    ''' <summary>
    ''' Holds the most recently unpacked value; Validate and Execute both overwrite it for each
    ''' parameter they read, so its content depends on which call ran last.
    ''' </summary>
    Private m_gpValue As IGPValue
    ''' <summary>
    ''' Parameter definitions, filled from ParameterInfo on the first Validate call and compared
    ''' index by index against the incoming values.
    ''' </summary>
    Private m_paramvalues As IArray

    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Set(value As Boolean)
        End Set
        Get
            ' The background capability comes from ArcGisHelpers; values assigned through the
            ' setter are not stored.
            Return ArcGisHelpers.CanRunInBackground
        End Get
    End Property


#Region "IGPFunction Interface"
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            IGPFunction_DisplayName = EmbeddedResources.ET_Msg(40504)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim tid As Integer = 76

            Return NameFactory.ET_Info(tid)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            IGPFunction_HelpContext = 150
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            IGPFunction_HelpFile = My.Application.Info.DirectoryPath & EmbeddedResources.ET_Msg(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.ET_Msg(52826)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            IGPFunction_Name = EmbeddedResources.ET_Msg(15907)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ET_IsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' The order of Add calls fixes the indexes that Validate and Execute rely on: 0 is
                ' the input layer, 1 is the output TIN.
                Dim paraArray As IArray = New ArrayClass
                Dim param As IGPParameterEdit = New GPParameterClass
                param.DataType = New GPFeatureLayerTypeClass
                param.Value = New GPFeatureLayerClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.ET_Msg(52881)
                param.Name = EmbeddedResources.ET_Msg(52918)
                param.Enabled = True
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paraArray.Add(param)

                ' The output TIN element is left bare here; Validate later gives it an extent and
                ' spatial reference taken from the input.
                param = New GPParameterClass
                param.DataType = New DETinTypeClass
                param.Value = New DETinClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = EmbeddedResources.ET_Msg(52955)
                param.Enabled = True
                param.Name = EmbeddedResources.ET_Msg(52976)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paraArray.Add(param)

                Return paraArray

            Catch
                ' Any failure while building the definitions yields Nothing instead of a partial
                ' array.
                Return Nothing
            End Try

        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim appFeatLayer As IFeatureClass = Nothing
        Dim outDEGeoDataSet As IDEGeoDataset

        Dim outDETin As IDETin
        Dim deDataset As IDataElement
        Dim gpValue As IGPValue


        Dim gpMsgs As IGPMessages = New GPMessagesClass
        Dim gpMsg As IGPMessage
        Dim gpParam As IGPParameter
        Dim gpParamValue As IGPParameter

        Dim strDatasetName As String = String.Empty

        Dim inputGeoDataset As IGeoDataset = Nothing
        Dim tinExtent As IEnvelope
        tinExtent = Nothing
        Dim tinSpatialRef As ISpatialReference
        tinSpatialRef = Nothing

        Try
            ' Make sure the parameter array has been set up
            If m_paramvalues Is Nothing Then m_paramvalues = IGPFunction_ParameterInfo
            ' Use ArcGIS to initialize the VB parameters
            gpMsgs = m_gpUtil.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            ' Do additional update or validation of the parameter values
            For i As Integer = 0 To m_paramvalues.Count - 1 Step 1
                ' The definition and the user's value share index i, so both arrays must follow
                ' the ParameterInfo order.
                gpParam = m_paramvalues.Element(i)
                gpParamValue = paramvalues.Element(i)

                ' Unpack the GPValue
                m_gpValue = m_gpUtil.UnpackGPValue(gpParamValue)

                ' InternalValidate returns one message per parameter, so ReplaceError(i, 2, ...)
                ' below turns this parameter's message into an error.
                gpMsg = gpMsgs.GetMessage(i)

                ' If the value is empty, no need do anything else.
                If m_gpValue.IsEmpty Then Continue For

                ' Case 0 must run before case 1, because it sets tinExtent and tinSpatialRef for
                ' the output. If the input is empty, missing or rejected, these stay Nothing and
                ' the output gets no extent or reference.
                Select Case i

                    Case 0
                        ' Get and test the existence of the input layer
                        If m_gpUtil.Exists(m_gpValue) = False Then Continue For

                        strDatasetName = m_gpValue.GetAsText()
                        ' If only the workspace is picked as input layer, reduce the
                        ' text to the workspace path so that the dialog does not try
                        ' to open an invalid path.
                        If strDatasetName.Contains(EmbeddedResources.ET_Msg(49799)) Then
                            strDatasetName = WorkspaceTypeResolver.GetFNfromPath(strDatasetName)
                            Call m_gpValue.SetAsText(strDatasetName)
                        End If
                        Dim queryFilter As IQueryFilter = Nothing
                        ' Fills appFeatLayer from the input value; the query filter it returns is
                        ' not used afterwards.
                        Call m_gpUtil.DecodeFeatureLayer(m_gpValue, appFeatLayer, queryFilter)

                        If Not ArcGisHelpers.ET_FCHasZ(appFeatLayer) Then
                            gpMsgs.ReplaceError(i, 2, gpParam.DisplayName & EmbeddedResources.ET_Msg(50903))

                            ' Leaving the loop here means the output parameter is not updated
                            ' while the input is invalid.
                            Exit For
                        End If


                        Dim fcTypeName As String = ArcGisHelpers.ET_GetShapeType(appFeatLayer)

                        ' The shape type text must equal resource entry 3015 exactly; any other
                        ' type marks the input as an error.
                        If fcTypeName <> EmbeddedResources.ET_Msg(3015) Then
                            gpMsgs.ReplaceError(i, 2, gpParam.DisplayName & EmbeddedResources.ET_Msg(52991))
                            Exit For
                        End If

                        ' The feature class is read through IGeoDataset only to take its extent
                        ' and spatial reference.
                        inputGeoDataset = appFeatLayer
                        tinExtent = inputGeoDataset.Extent
                        tinSpatialRef = inputGeoDataset.SpatialReference


                    Case 1
                        ' Get the path of the output file
                        Dim outPath As String
                        outPath = m_gpValue.GetAsText
                        If outPath.Contains(EmbeddedResources.ET_Msg(49799)) Then
                            outPath = WorkspaceTypeResolver.GetFNfromPath(outPath)
                        End If
                        'output pathname; for output
                        Dim deDataName As IClone = m_gpValue
                        ' The output element is cloned and the copy receives the input's extent
                        ' and spatial reference. The TIN therefore covers the same area and
                        ' coordinate system as the input layer.
                        outDEGeoDataSet = deDataName.Clone
                        outDEGeoDataSet.Extent = tinExtent
                        outDEGeoDataSet.SpatialReference = tinSpatialRef

                        outDETin = outDEGeoDataSet
                        deDataset = outDETin
                        gpValue = deDataset
                        ' Packing writes the modified element back into element 1 of the caller's
                        ' paramvalues, which is how the change becomes visible outside this
                        ' method.
                        Call m_gpUtil.PackGPValue(gpValue, gpParamValue)

                End Select

            Next i
            Return gpMsgs
        Catch
            ' Any exception adds one error, with Err.Description between two resource strings, to
            ' the messages gathered so far and returns them.
            gpMsgs.AddError(2, EmbeddedResources.ET_Msg(50258) & Err.Description & EmbeddedResources.ET_Msg(50265))
            Return gpMsgs
        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim appFeatLayer As IFeatureClass = Nothing
        Dim outTin As ITin
        Dim gpParam As IGPParameter
        Dim inPolygonFC As IFeatureClass = Nothing
        Try
            ' Execute reads its parameters from its own paramvalues argument through this local,
            ' not from the field Validate fills.
            Dim m_paramvalues As IArray = paramvalues
            Call ArcGisHelpers.ET_SetUO_Params_Envirner()

            gpParam = m_paramvalues.Element(0)

            m_gpValue = gpParam.Value
            If TypeOf m_gpValue Is IGPVariable Then
                m_gpValue = m_gpUtil.UnpackGPValue(m_gpValue)

            End If

            Dim queryFilter As IQueryFilter = Nothing
            ' Decoding yields the input feature class that is handed to the converter; the query
            ' filter is not applied.
            m_gpUtil.DecodeFeatureLayer(m_gpValue, inPolygonFC, queryFilter)
            gpParam = m_paramvalues.Element(1)
            m_gpValue = gpParam.Value
            Dim gpVariable As IGPVariable = TryCast(m_gpValue, IGPVariable)
            If gpVariable IsNot Nothing Then
                m_gpValue = m_gpUtil.UnpackGPValue(m_gpValue)
            End If

            ' The output value's text is used as the destination path for the new TIN.
            Dim outTinPath As String = m_gpValue.GetAsText

            'params:paramvalue0 = in polygon feature class

            'START the actual TOOL
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' Reached when twice entry 5 plus entries 2 and 9 of SecondaryIndexes do not total
                ' 10. The tool posts a message and returns without converting or logging.
                Call ArcGisHelpers.ET_GPMessages(EmbeddedResources.ET_Msg(137))
                Exit Sub
            End If

            ' Second gate: the product code must pass ET_IsArcView, otherwise the same message is
            ' posted and nothing runs.
            Dim IsSA As Boolean = LookupTables2.ET_IsArcView(LookupTables2.ET_ProductCode())
            If Not IsSA Then

                Call ArcGisHelpers.ET_GPMessages(EmbeddedResources.ET_Msg(137))
                Exit Sub
            End If

            ' msg starts as a resource string and is passed to the converter. Whatever it holds
            ' afterwards is appended to the failure error and log entry.
            Dim msg As String = EmbeddedResources.ET_Msg(50592)
            ' Opening log entry for this run, tagged with the tool's display name.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ET_Msg(50647), IGPFunction_DisplayName, True)

            outTin = ConversionFlags.PolygonFCToTIN(inPolygonFC, outTinPath, msg)

            ' A Nothing result means the conversion failed. An error is added to the tool's
            ' messages, the version string and msg are logged, and the closing entry is written
            ' before returning.
            If outTin Is Nothing Then
                message.AddError(2, EmbeddedResources.ET_Msg(50660) & IGPFunction_DisplayName & msg)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.ET_Msg(50695) & msg, IGPFunction_DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.ET_Msg(50712), EmbeddedResources.ET_Msg(3394), False)
                Exit Sub
            End If


            ' On success the completion entry is followed by the same closing entry as on the
            ' failure path.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ET_Msg(50781), IGPFunction_DisplayName, True)

            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ET_Msg(50712), EmbeddedResources.ET_Msg(3394), False)
        Catch
            ' An exception adds an error with the display name and Err.Description; no closing log
            ' entry is written on this path.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.ET_Msg(7839) & Err.Description)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns a fresh tool instance on each call, so every caller gets its own m_paramvalues and
    ''' m_gpValue state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolygonZToEsriTIN()
    End Function
End Class
End Namespace
