' Registers a geoprocessing tool that takes a flow direction grid and writes a point feature class
' of extracted outlets, tagged with an integer GRID_CODE field. ParameterInfo defines the two
' parameters: input grid first, output feature class second. Validate runs while the tool is being
' edited; it checks the input's pixel type and passes the input's extent and spatial reference on
' to the output's description. Execute resolves both values again, checks that the grid is D8 or
' D-infinity flow direction, and handles an existing output. It then hands the dataset and output
' path to ModuleFlags2.ETL_ExtractOutlets and logs the outcome.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXExtractOutlets
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "Declarations"
    ''' <summary>
    ''' Shared working slot that Validate and Execute both overwrite at each parameter step, so it
    ''' holds only the most recently unpacked value.
    ''' </summary>
    Private m_inputValue As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Cached parameter definitions, filled lazily by Validate; Execute declares its own local of
    ''' the same name bound to the runtime values instead.
    ''' </summary>
    Private oParams As ESRI.ArcGIS.esriSystem.IArray
    Private gpUtils As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities

#End Region

    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The setter ignores assignments, so this value always comes from the helper.
            Return ArcGisHelpers.GPT_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            DialogCLSID = Nothing
        End Get
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            DisplayName = "Extract Outlets"
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GPT_GetName(86), IName)
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        GetRenderer = Nothing
    End Function

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            HelpContext = 1060
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' Resolved against the running application's directory, so the help page must be
            ' installed in a Help subfolder beside it.
            HelpFile = My.Application.Info.DirectoryPath & "\Help\ETS_Tools_Hydro.html"
        End Get
    End Property

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.GPT_IsDemHydroLicensed()
    End Function

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            MetadataFile = "ETSExtractOutlets.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Name = "ETS_ExtractOutlets"
        End Get
    End Property

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' Any failure while building the parameters yields Nothing rather than a partial
            ' array.
            Try
                Dim pArrayEP As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pParam As IGPParameterEdit
                pParam = New GPParameter

                pParam.DataType = New DERasterDatasetType
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Flow Direction Grid"
                pParam.Enabled = True
                pParam.Name = "InFlowDirectionGrid"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0 is the input grid; Validate and Execute both address parameters by this
                ' position.
                pArrayEP.Add(pParam)

                pParam = New GPParameter
                pParam.DataType = New DEFeatureClassType
                pParam.Value = New DEFeatureClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Extracted Outlets"
                pParam.Enabled = True
                pParam.Name = "OutExtractOutlets"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 1 is the output feature class, which must follow the input because
                ' Validate gives it the input's extent and spatial reference.
                pArrayEP.Add(pParam)

                ParameterInfo = pArrayEP
            Catch
                ParameterInfo = Nothing
            End Try
        End Get
    End Property


    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, _
                      ByVal envMgr As IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages _
                 Implements IGPFunction.Validate
        Dim intIndex As Integer
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pRDS As IRasterDataset2 = Nothing
        Dim pRaster As IRaster = Nothing
        Dim pGDSet As IGeoDataset
        Dim pSR As ISpatialReference = Nothing
        Dim pEnv As IEnvelope = Nothing
        Dim pFC As IFeatureClass = Nothing
        Dim pDEGDSet As IDEGeoDataset
        Dim errString As String = String.Empty
        Dim msg As IGPMessage

        Dim pPixelType As Short
        Dim pixelTypeName As String
        Dim gpMsgs As IGPMessages = New GPMessages

        Dim parameter, qParameter As IGPParameter
        Dim layerPath As String
        Dim pDEFC As IDEFeatureClass
        Dim pDETab As IDETable
        Dim pFields As IFields
        Dim pFieldEdit As IFieldEdit
        Dim pFieldsEdit As IFieldsEdit
        Dim CloneGPDE As IClone
        Dim qGPDE As IGPValue
        Dim lTmp As Long

        Dim fileName As String
        Validate = Nothing
        Try

            ' ParameterInfo is built only on the first call.
            If oParams Is Nothing Then
                oParams = ParameterInfo
            End If
            ' The framework validates each parameter and returns one message per position, which
            ' the loop below reads by the same index; this assumes oParams and paramvalues list
            ' parameters in the same order.
            gpMsgs = gpUtils.InternalValidate(oParams, paramvalues, updateValues, True, envMgr)

            For intIndex = 0 To oParams.Count - 1
                parameter = CType(oParams.Element(intIndex), IGPParameter)
                qParameter = CType(paramvalues.Element(intIndex), IGPParameter)
                m_inputValue = gpUtils.UnpackGPValue(qParameter)
                msg = gpMsgs.GetMessage(intIndex)

                ' Unset parameters are skipped. If the input is empty, pEnv and pSR stay Nothing
                ' and the output description receives no extent or spatial reference.
                If m_inputValue.IsEmpty = True Then
                    Continue For
                End If
                Select Case intIndex
                    Case 0
                        layerPath = m_inputValue.GetAsText()
                        If gpUtils.Exists(m_inputValue) Then
                            ' A workspace token in the path is expanded and written back into the
                            ' value, so later steps see the concrete path.
                            If layerPath.Contains("$(Workspace)") Then
                                layerPath = WorkspaceTypeResolver.GPT_ReplaceWorkspace(layerPath)
                                m_inputValue.SetAsText(layerPath)
                            End If
                            If m_inputValue.DataType.Name = "GPRasterLayerType" Then
                                pRasterLayer = CType(gpUtils.OpenDataset(m_inputValue), IRasterLayer)
                                pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
                            ElseIf m_inputValue.DataType.Name = "DERasterDatasetType" Then
                                pRDS = CType(gpUtils.OpenDataset(m_inputValue), IRasterDataset2)
                                pRaster = pRDS.CreateFullRaster()
                            End If
                            pGDSet = CType(pRaster, IGeoDataset)
                            pEnv = pGDSet.Extent
                            pSR = pGDSet.SpatialReference
                            pixelTypeName = RasterOperations.ETG_GetPixelType(pRaster, pPixelType)
                            ' Pixel type codes outside 4 to 9 produce an error on this parameter;
                            ' for example, a code of 3 or 10 is rejected, while 4 through 9 pass.
                            If pPixelType < 4 Or pPixelType > 9 Then
                                gpMsgs.ReplaceError(intIndex, 2, _
                                                    parameter.Name & " must be integer (8, 16 or 32 bit)")
                            End If
                        Else    'input grid is 'in memory'
                            ' A value that does not exist on disk is treated as an in-memory
                            ' description, and its extent and spatial reference are taken from
                            ' that description.
                            pDEGDSet = CType(m_inputValue, IDEGeoDataset)
                            pEnv = pDEGDSet.Extent
                            pSR = pDEGDSet.SpatialReference
                        End If
                    Case 1
                        layerPath = m_inputValue.GetAsText()
                        ' Here the expanded path is only used locally to get the file name; the
                        ' parameter value itself keeps the token.
                        If layerPath.Contains("$(Workspace)") Then
                            layerPath = WorkspaceTypeResolver.GPT_ReplaceWorkspace(layerPath)
                        End If
                        fileName = WorkspaceTypeResolver.ETG_StripPath(layerPath)
                        ' With no file name there is nothing to describe, so the output schema is
                        ' not built.
                        If fileName = String.Empty Then Exit Select

                        'Create fields array
                        pFieldsEdit = Nothing
                        pFields = New Fields
                        If pFields IsNot Nothing Then pFieldsEdit = CType(pFields, IFieldsEdit)
                        ' GRID_CODE is added only when absent, so the output schema ends up with a
                        ' single integer GRID_CODE field.
                        lTmp = pFieldsEdit.FindField("GRID_CODE")
                        If lTmp = -1 Then
                            pFieldEdit = New Field
                            pFieldEdit.Name_2 = "GRID_CODE"
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeInteger
                            pFieldsEdit.AddField(CType(pFieldEdit, IField))
                        End If

                        ' The cloned description gets the input's extent and spatial reference, a
                        ' point shape type and the field set. It is then packed back into the
                        ' parameter, so downstream model tools can see the output's schema before
                        ' the tool runs.
                        CloneGPDE = CType(m_inputValue, IClone)
                        qGPDE = CType(CloneGPDE.Clone, IGPValue)  'Make a copy of datatype
                        pDEGDSet = CType(qGPDE, IDEGeoDataset)
                        pDEGDSet.Extent = pEnv
                        pDEGDSet.SpatialReference = pSR
                        pDEFC = CType(pDEGDSet, IDEFeatureClass)
                        pDEFC.ShapeType = esriGeometryType.esriGeometryPoint
                        pDETab = CType(pDEFC, IDETable)
                        pDETab.Fields = CType(pFieldsEdit, IFields)

                        qGPDE = CType(pDETab, IGPValue)
                        gpUtils.PackGPValue(qGPDE, qParameter)
                End Select
            Next intIndex
            Return gpMsgs
        Catch
            ' Messages gathered before the exception are returned with this error appended.
            gpMsgs.AddError(2, "Error within validate function: " & Err.Description & ".)")
            Return gpMsgs
        End Try
    End Function

    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
                ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
                ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, _
                ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim parameter As IGPParameter
        Dim pRDS As IRasterDataset2 = Nothing
        Dim pFC As IFeatureClass
        Dim refString As String
        Dim gpRasLayer As IRasterLayer = Nothing
        Dim processEnvironment As IGeoProcessorSettings
        Dim layerPath As String

        Try
            Dim oParams As ESRI.ArcGIS.esriSystem.IArray = paramvalues
            ArcGisHelpers.setETSLicense()

            parameter = CType(oParams.Element(0), IGPParameter)

            m_inputValue = parameter.Value

            ' Model variables wrap the real value, so they are unpacked before the data type is
            ' inspected.
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = gpUtils.UnpackGPValue(m_inputValue)
            End If

            ' Raster layers are reduced to their underlying dataset, so the extraction always
            ' receives an IRasterDataset2 whichever input form was used.
            If m_inputValue.DataType.Name = "GPRasterLayerType" Then
                gpRasLayer = CType(gpUtils.OpenDataset(m_inputValue), IRasterLayer)
                pRDS = RasterOperations.ETG_RasterDatasetFromLayer(gpRasLayer)
            ElseIf m_inputValue.DataType.Name = "DERasterDatasetType" Then
                pRDS = CType(gpUtils.OpenDataset(m_inputValue), IRasterDataset2)
            Else
                message.AddError(2, parameter.Name & " is not or layer.")
                Exit Sub
            End If

            If pRDS Is Nothing Then
            ElseIf Not (GridHelpers.ETG_IsFlowDirD8(pRDS) Or GridHelpers.ETG_IsFlowDirDinf(pRDS)) Then
                message.AddError(2, parameter.Name & " is not a valid flow direction grid.")
                Exit Sub
            End If

            parameter = CType(oParams.Element(1), IGPParameter)
            m_inputValue = parameter.Value
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = gpUtils.UnpackGPValue(m_inputValue)
            End If
            layerPath = m_inputValue.GetAsText()

            processEnvironment = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning when the environment allows
            ' overwriting; otherwise the run stops with an error.
            If gpUtils.Exists(m_inputValue) Then
                If processEnvironment.OverwriteOutput = True Then
                    message.AddWarning(layerPath & " already exists and will be deleted before creating this file")
                    gpUtils.Delete(m_inputValue)
                Else
                    message.AddError(2, layerPath & " already exists.")
                    Exit Sub
                End If
            End If

            ' This weighted sum of three lookup entries must equal 10, or a resource message is
            ' shown and the tool stops without an error message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ETS_ShowMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' The tool also stops with the same resource message when the hydrology license check
            ' fails.
            If Not LookupTables2.ETS_CheckLicense(LookupTables2.ETS_HydrologyLicense()) Then
                ArcGisHelpers.ETS_ShowMessage(EmbeddedResources.GetString(137))
                Return
            End If


            refString = "IXLABEXExtractOutlets"
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)
            ' The extraction writes to layerPath and returns the new feature class; a Nothing
            ' result counts as failure, and refString is appended to the error and log text.
            pFC = ModuleFlags2.ETL_ExtractOutlets(pRDS, layerPath, refString)
            If pFC Is Nothing Then
                message.AddError(2, "Function failed: " & DisplayName & refString)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & " failed with: " & refString, DisplayName, True)
                LogFile.ET_WriteLogEntry(" ", EmbeddedResources.GetString(3394), False)
                Exit Sub
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)

                LogFile.ET_WriteLogEntry(" ", EmbeddedResources.GetString(3394), False)
            End If
        Catch
            ' Any exception is reported as an error message instead of being thrown to the
            ' geoprocessing framework.
            message.AddError(2, DisplayName & " failed: " & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Shared factory that gives callers a new instance of this tool through the IGPFunction
    ''' interface.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXExtractOutlets()
    End Function
End Class
End Namespace
