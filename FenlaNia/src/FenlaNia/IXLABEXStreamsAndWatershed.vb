Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that derives streams from a DEM, with their drainage areas: a stream feature
''' class, optionally a node feature class and a watershed raster. Parameter order: 0 DEM, 1 flow
''' direction method, 2 threshold, 3 output streams, 4 output nodes, 5 output watershed raster.
''' </summary>
Public Class IXLABEXStreamsAndWatershed
    Implements IGPFunction
    Implements IGPToolBackground

    Private m_pValue As IGPValue
    Private m_pInputParams As IArray
    Private m_pGPUtilities As GPUtilities

    Public Sub New()
        m_pGPUtilities = New GPUtilitiesClass
    End Sub

#Region "IGPTool Interface Implementation"
    ' A layer value opens as its layer and a dataset value as the dataset itself.
    Private Function OpenRaster(ByVal pValue As IGPValue) As IRasterDataset2
        Dim pObj As Object = m_pGPUtilities.OpenDataset(pValue)
        If TypeOf pObj Is IRasterLayer Then Return RasterOperations.ETG_RasterDatasetFromLayer(pObj)
        Return TryCast(pObj, IRasterDataset2)
    End Function

    Private Function ParamValue(ByVal iIdx As Integer) As IGPValue
        Dim pGPParam As IGPParameter = m_pInputParams.Element(iIdx)
        Dim pValue As IGPValue = pGPParam.Value
        If TypeOf pValue Is IGPVariable Then pValue = m_pGPUtilities.UnpackGPValue(pValue)
        Return pValue
    End Function

    ' Text of an output (empty when not given); an existing one is deleted when the environment
    ' allows it, else bBlocked is set.
    Private Function OutputName(ByVal iIdx As Integer, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages, ByRef bBlocked As Boolean) As String
        m_pValue = ParamValue(iIdx)
        If m_pValue.IsEmpty Then Return String.Empty
        Dim sName As String = m_pValue.GetAsText
        If m_pGPUtilities.Exists(m_pValue) Then
            Dim pGPSetting As IGeoProcessorSettings = envMgr
            If pGPSetting.OverwriteOutput Then
                message.AddWarning(sName & g_msgSkipOverwrite)
                m_pGPUtilities.Delete(m_pValue)
            Else
                message.AddError(2, sName & g_msgOverwriteFail)
                bBlocked = True
            End If
        End If
        Return sName
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pStreamFeatureClass As IFeatureClass
        Dim strProcessOutput As String
        Dim bBlocked As Boolean = False
        Try
            m_pInputParams = paramvalues
            ArcGisHelpers.ETSExtensionCheckOut()

            ' Input DEM
            Dim pDemDataset As IRasterDataset2 = OpenRaster(ParamValue(0))
            If pDemDataset Is Nothing Then
                message.AddError(2, CType(m_pInputParams.Element(0), IGPParameter).Name & g_msgInvalidInputType)
                Exit Sub
            End If

            ' Flow direction method and threshold
            Dim strMethod As String = ParamValue(1).GetAsText
            Dim dblThreshhold As Double = CDbl(ParamValue(2).GetAsText)

            ' Outputs: streams (required), nodes and watershed raster (optional)
            Dim strStreamOutput As String = OutputName(3, envMgr, message, bBlocked)
            Dim strNodeOutput As String = OutputName(4, envMgr, message, bBlocked)
            Dim strWatershedOutput As String = OutputName(5, envMgr, message, bBlocked)
            If bBlocked Then Exit Sub

            ' Check the license before doing anything...
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not LookupTables2.ETSHasProductLicense(LookupTables2.ETSGetProductCode()) Then
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim strProgDetail As String = String.Empty
            LogFile.ET_WriteLogEntry("Creating streams and watersheds", Me.IGPFunction_DisplayName, True)
            pStreamFeatureClass = ModuleFlags2.ETG_DrainageBasin(pDemDataset, strStreamOutput, strMethod, dblThreshhold, strNodeOutput, strWatershedOutput, strProgDetail)

            If pStreamFeatureClass Is Nothing Then
                message.AddError(2, "Unable to create the outputs of " & Me.IGPFunction_DisplayName & strProgDetail)
                strProcessOutput = ArcGisHelpers.ET_GetVerString() & "Unable to create the outputs: " & strProgDetail
                LogFile.ET_WriteLogEntry(strProcessOutput, Me.IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(g_msgErrorExitMessage, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry("The streams and watersheds were created.", Me.IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry(g_msgProcessComplete, EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            message.AddError(2, Me.IGPFunction_DisplayName + g_msgProcessTerminated & Err.Description)
        End Try
    End Sub

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        IGPFunction_IsLicensed = LookupTables2.ETSExtension_IsLicensed()
    End Function

    Private Function NewParam(ByVal pType As IGPDataType, ByVal pValue As IGPValue, ByVal bOutput As Boolean, _
                              ByVal sDisplay As String, ByVal sName As String, ByVal bRequired As Boolean) As IGPParameterEdit
        Dim pParam As IGPParameterEdit = New GPParameter
        pParam.DataType = pType
        pParam.Value = pValue
        If bOutput Then
            pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        Else
            pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        End If
        pParam.DisplayName = sDisplay
        pParam.Enabled = True
        pParam.Name = sName
        If bRequired Then
            pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        Else
            pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        End If
        Return pParam
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParams As IArray = New ESRI.ArcGIS.esriSystem.Array
                pParams.Add(NewParam(New GPRasterLayerType, New DERasterDataset, False, "Input DEM Raster", "in_dem", True))
                ' The method is handed on as its code: eight-direction or infinity flow.
                Dim pParam As IGPParameterEdit = NewParam(New GPStringType, New GPString, False, "Flow Direction Method", "flow_method", True)
                Dim pCDomain As IGPCodedValueDomain = New GPCodedValueDomain
                pCDomain.AddStringCode(EightDirection, "Eight direction (D-8)")
                pCDomain.AddStringCode(INFINITY, "Infinity (D-infi)")
                pParam.Domain = pCDomain
                pParams.Add(pParam)
                pParams.Add(NewParam(New GPDoubleType, New GPDouble, False, "Stream Threshold", "threshold", True))
                pParams.Add(NewParam(New DEFeatureClassType, New DEFeatureClass, True, "Output Stream Features", "out_stream_features", True))
                pParams.Add(NewParam(New DEFeatureClassType, New DEFeatureClass, True, "Output Node Features (optional)", "out_node_features", False))
                pParams.Add(NewParam(New DERasterDatasetType, New DERasterDataset, True, "Output Watershed Raster (optional)", "out_watershed_raster", False))
                Return pParams
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim pDEDataset As IDEGeoDataset
        Dim pEnv As IEnvelope = Nothing
        Dim pSR As ISpatialReference = Nothing
        Try
            m_pInputParams = IGPFunction_ParameterInfo
            pGPMessages = m_pGPUtilities.InternalValidate(m_pInputParams, paramvalues, updateValues, True, envMgr)

            For iIdx = 0 To m_pInputParams.Count - 1
                Dim pGPParam As IGPParameter = m_pInputParams.Element(iIdx)
                Dim pValueParam As IGPParameter = paramvalues.Element(iIdx)
                m_pValue = m_pGPUtilities.UnpackGPValue(pValueParam)
                If m_pValue.IsEmpty Then Continue For

                Dim strText As String = m_pValue.GetAsText
                Select Case iIdx
                    Case 0
                        ' The watershed raster takes the extent and spatial reference of the DEM.
                        If strText.Contains(g_strNonMemTag) Then m_pValue.SetAsText(WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strText))
                        If m_pGPUtilities.Exists(m_pValue) Then
                            Dim pGeoDataset As IGeoDataset = OpenRaster(m_pValue)
                            pEnv = pGeoDataset.Extent
                            pSR = pGeoDataset.SpatialReference
                        Else
                            pDEDataset = m_pValue
                            pEnv = pDEDataset.Extent
                            pSR = pDEDataset.SpatialReference
                        End If
                    Case 2
                        If Not IsNumeric(strText) OrElse CDbl(strText) <= 0 Then
                            pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & " must be a positive number.")
                        End If
                    Case 3, 4
                        ' Streams are polylines and nodes are points; the described schema is packed back.
                        Dim pDEFeatureClass As IDEFeatureClass = CType(m_pValue, IClone).Clone
                        If iIdx = 3 Then
                            pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline
                        Else
                            pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPoint
                        End If
                        m_pGPUtilities.PackGPValue(pDEFeatureClass, pValueParam)
                    Case 5
                        Dim strPath As String = String.Empty, strName As String = String.Empty, strExt As String = String.Empty
                        Dim bException As Boolean = False
                        Dim bAcceptAllFormats As Boolean = True
                        If strText.Contains(g_strNonMemTag) Then strText = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strText)
                        Dim strExstRaster As String = TempRasterManager.ETG_IsValidRasterName(strText, strPath, strName, strExt, bException, bAcceptAllFormats)
                        If strExstRaster <> g_strSuccess Then
                            If Not bException Then
                                pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & strExstRaster)
                                Exit For
                            ElseIf Not bAcceptAllFormats Then
                                pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & g_msgInvalidRasterType)
                                Exit For
                            End If
                        End If
                        Dim pInRD As IClone = m_pValue
                        pDEDataset = pInRD.Clone
                        pDEDataset.Extent = pEnv
                        pDEDataset.SpatialReference = pSR
                        Dim pDERD As IDERasterDataset = pDEDataset
                        pDERD.BandCount = 1
                        m_pGPUtilities.PackGPValue(pDERD, pValueParam)
                End Select
            Next iIdx
            IGPFunction_Validate = pGPMessages
        Catch
            pGPMessages.AddError(2, g_msgCatchAllError & Err.Description & ")")
            IGPFunction_Validate = pGPMessages
        End Try
    End Function

#End Region

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Create Streams and Watershed"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return NameFactory.GetNameObject(93)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1130
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & msgGPHelpDoc
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_StreamsAndWatershed.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_StreamsAndWatershed"
        End Get
    End Property

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETSBackgroundGP()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXStreamsAndWatershed()
    End Function
End Class
End Namespace
