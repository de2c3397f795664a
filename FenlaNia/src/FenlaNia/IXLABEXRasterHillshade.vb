' Defines a Spatial Analyst hillshade geoprocessing tool that turns a raster surface into a
' shaded-relief raster using an azimuth and an altitude. ParameterInfo fixes four parameters in
' order: input surface, output raster, azimuth and altitude. Validate and Execute both read the
' parameters by those positions. Validate checks the input, then builds the output's description
' from the input's extent and spatial reference. Execute opens the input, clears or refuses an
' existing output, applies default angles, passes two gating checks, creates the hillshade through
' ModuleFlags.ETG_CreateHillshade and then builds pyramids on the result.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXRasterHillshade
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch field that Validate and Execute share. Each parameter step overwrites it with the
    ''' current unpacked value, so it only holds meaning inside the step that just set it.
    ''' </summary>
    Dim pHillshadeVar As IGPValue
    ''' <summary>
    ''' Validate fills this from ParameterInfo only while it is Nothing.
    ''' </summary>
    Dim [paramArray] As IArray
    ''' <summary>
    ''' One utilities instance per tool object, used to unpack, pack, test existence, open and
    ''' delete parameter values.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New GPUtilitiesClass

#Region "IGPFunction Members"
#Region "Functionality"
    ''' <summary>
    ''' The setter discards any assigned value, so the answer always comes from
    ''' ArcGisHelpers.ETS_ToolBackground.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETS_ToolBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region
#Region "Properties"

    Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Hillshade (Spatial Analyst)"
        End Get
    End Property
    Public ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The name object comes from NameFactory by a fixed index and is not built here.
            Return CType(NameFactory.GetNameObject(51), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property
    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 730
        End Get
    End Property
    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file is looked for in the folder of the running application, so it must be
            ' installed next to it.
            Return My.Application.Info.DirectoryPath & "\FenlaNia-ArcGIS9.chm"
        End Get
    End Property
    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "Hillshade_metadata"
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_Hillshade_sa"
        End Get
    End Property
    Public ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
#End Region

    Public Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' Licensing depends only on LookupTables2.ETS_ExtensionCheckOut. Execute separately checks out
    ''' the Spatial Analyst extension before it does any work.
    ''' </summary>
    Public Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ETS_ExtensionCheckOut()
    End Function
    ''' <summary>
    ''' Builds a new array on every read. The positions 0 to 3 are a contract, because Validate and
    ''' Execute index into the values by them. Any exception while building gives Nothing.
    ''' </summary>
    Public ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try

                'Parameter Order
                'raster surface
                'output raster
                'azimuth
                'altitude

                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                Dim parameter As IGPParameterEdit
                'inputsurface
                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetTypeClass
                ' The raster layer type is the data type that remains on this parameter. Validate
                ' and Execute branch on the type names "GPRasterLayerType" and
                ' "DERasterDatasetType" of the value they receive.
                parameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerTypeClass
                parameter.Value = New ESRI.ArcGIS.Geodatabase.DERasterDatasetClass
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Surface,raster"
                parameter.Enabled = True
                parameter.Name = "inputsurface"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter)
                'output raster
                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetTypeClass
                parameter.Value = New ESRI.ArcGIS.Geodatabase.DERasterDatasetClass
                ' This is the output parameter. Validate replaces its value with a single-band
                ' description carrying the input's extent and spatial reference.
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter.DisplayName = "Output TIN"
                parameter.Enabled = True
                parameter.Name = "location\outputtin"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter)
                'azimuth
                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass
                parameter.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Azimuth (0 - 360)"
                parameter.Enabled = True
                parameter.Name = "azimuth"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Both ends are inclusive and empty is allowed, so 0 and 360 pass, 361 is rejected
                ' by the framework check, and a blank falls back to the default in Execute.
                Dim azimuthDomain As IGPNumericDomain = New ESRI.ArcGIS.Geoprocessing.GPNumericDomainClass
                azimuthDomain.AllowEmpty = True
                azimuthDomain.LowLimit = 0
                azimuthDomain.LowLimitInclusive = True
                azimuthDomain.SetHighLimit(True, 360)
                parameter.Domain = azimuthDomain
                parameterArray.Add(parameter)
                'altitude
                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass
                parameter.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Altitude (0 - 90)"
                parameter.Enabled = True
                parameter.Name = "altitude"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Same pattern as the azimuth domain: 0 to 90 inclusive, and empty is allowed so
                ' Execute can apply its default.
                Dim altitudeDomain As IGPNumericDomain = New ESRI.ArcGIS.Geoprocessing.GPNumericDomainClass
                altitudeDomain.AllowEmpty = True
                altitudeDomain.LowLimit = 0
                altitudeDomain.LowLimitInclusive = True
                altitudeDomain.SetHighLimit(True, 90)
                parameter.Domain = altitudeDomain
                parameterArray.Add(parameter)

                Return parameterArray

            Catch
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Validation runs the framework's InternalValidate first and then adds tool-specific checks.
    ''' It reads each value against the cached definitions and replaces messages at the same index
    ''' p. For the output it writes a rebuilt value back into paramvalues.
    ''' </summary>
    Public Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim p As Integer
        Dim pParam As IGPParameter
        Dim pParamValue As IGPParameter
        Dim pMessage As IGPMessage
        Dim myExtent As IEnvelope
        Dim myPjcs As ISpatialReference
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim gpMessages As IGPMessages = New GPMessagesClass
        Dim pGeoDataset As IGeoDataset
        Dim pDataset As IDataset
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pRaster As IRaster
        Dim pRasterDataset As IRasterDataset2
        Dim pRasterLayer As IRasterLayer
        Dim pDERasterDataset As IDERasterDataset
        Dim pClone As IClone
        Dim pDataElement As IDataElement
        Dim pOutValue As IGPValue
        Dim sName As String = String.Empty
        pRasterDataset = Nothing
        pRasterLayer = Nothing
        pRaster = Nothing
        pDataset = Nothing
        myExtent = Nothing
        myPjcs = Nothing

        Dim sPixelType As String
        Dim eType As Short

        Try
            'Make a new array
            If [paramArray] Is Nothing Then
                [paramArray] = ParameterInfo
            End If

            ' InternalValidate checks types, required values and numeric domains. The per-index
            ' ReplaceError calls below rely on its messages array having one entry per parameter.
            gpMessages = m_gpUtilities.InternalValidate([paramArray], paramvalues, updateValues, True, envMgr)
            ' Index 0 must be handled before index 1, because the output description is built from
            ' myExtent and myPjcs set by the input branch. Indexes 2 and 3 only get the
            ' framework's domain check.
            For p = 0 To [paramArray].Count - 1
                pParam = [paramArray].Element(p)
                pParamValue = paramvalues.Element(p)

                pHillshadeVar = m_gpUtilities.UnpackGPValue(pParamValue)
                pMessage = gpMessages.GetMessage(p)
                ' An empty input leaves myExtent and myPjcs as Nothing, so an output named later
                ' gets a description with no extent or spatial reference.
                If pHillshadeVar.IsEmpty Then
                    Continue For
                End If
                'input raster
                If p = 0 Then
                    Dim sPath As String = pHillshadeVar.GetAsText
                    If m_gpUtilities.Exists(pHillshadeVar) Then
                        ' Paths with spaces are rewritten and stored back into the value, so every
                        ' later GetAsText sees the rewritten path. The returned message is
                        ' ignored.
                        If sPath.Contains(" ") Then
                            sPath = WorkspaceTypeResolver.ETS_RemoveSpaces(sPath)
                            Dim pTradGPVarString As IGPMessage = pHillshadeVar.SetAsText(sPath)
                        End If

                        ' A layer is resolved through the layer helper to an IRaster. A dataset is
                        ' turned into a full raster. Either way the same extent, spatial reference
                        ' and pixel-type reads follow.
                        If pHillshadeVar.DataType.Name = "GPRasterLayerType" Then

                            pRasterLayer = m_gpUtilities.OpenDataset(pHillshadeVar)
                            pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                        ElseIf pHillshadeVar.DataType.Name = "DERasterDatasetType" Then
                            pRasterDataset = m_gpUtilities.OpenDataset(pHillshadeVar)
                            pRaster = pRasterDataset.CreateFullRaster
                        End If
                        pGeoDataset = pRaster
                        myExtent = pGeoDataset.Extent
                        myPjcs = pGeoDataset.SpatialReference
                        ' ETG_GetPixelType fills eType by reference. Any code above
                        ' rstPixelType.PT_DOUBLE, or the value 99, replaces the message for this
                        ' index with an error but does not stop the loop.
                        sPixelType = RasterOperations.ETG_GetPixelType(pRaster, eType)
                        If eType > rstPixelType.PT_DOUBLE Or eType = 99 Then
                            gpMessages.ReplaceError(p, 2, pParam.Name & " (Input Raster Surface)Invalid input for slope must be of type integer or float")
                        End If

                    Else
                        ' When the input does not exist on disk, extent and spatial reference are
                        ' read from its data element description instead of opening data.
                        pDEGeoDataset = pHillshadeVar
                        myExtent = pDEGeoDataset.Extent
                        myPjcs = pDEGeoDataset.SpatialReference
                    End If
                ElseIf p = 1 Then
                    Dim sWorkspace As String = String.Empty
                    Dim sPath As String = String.Empty
                    Dim sRasterName As String = String.Empty
                    Dim bShort As Boolean = False
                    Dim sStringValidation As String
                    Dim sgpPath As String = pHillshadeVar.GetAsText
                    If sgpPath.Contains(" ") Then
                        sgpPath = WorkspaceTypeResolver.ETS_RemoveSpaces(sgpPath)
                        Dim pTradGPVarString As IGPMessage = pHillshadeVar.SetAsText(sgpPath)
                    End If
                    ' bToShort starts True and, with bShort, is set by reference by
                    ' ETG_IsValidRasterName, which also returns the status text compared below.
                    Dim bToShort As Boolean = True
                    'Validate string is acceptable and set params
                    sStringValidation = TempRasterManager.ETG_IsValidRasterName(sgpPath, sWorkspace, sPath, sRasterName, bShort, bToShort)
                    If sStringValidation = ETG_VALID_RASTER Then
                        'Create the output description from the input extent and spatial reference
                        pClone = pHillshadeVar
                        pDEGeoDataset = pClone.Clone
                        pDEGeoDataset.Extent = myExtent
                        pDEGeoDataset.SpatialReference = myPjcs
                        pDERasterDataset = pDEGeoDataset
                        pDERasterDataset.BandCount = 1
                        pDataElement = pDERasterDataset
                        pOutValue = pDataElement
                        m_gpUtilities.PackGPValue(pOutValue, pParamValue)
                    Else
                        ' A name that is not fully valid is still accepted when both bShort and
                        ' bToShort come back True. bShort with bToShort False gives a generic name
                        ' error. Any other result appends the validation text to the display name.
                        If bShort Then
                            If bToShort Then
                                pClone = pHillshadeVar
                                pDEGeoDataset = pClone.Clone
                                pDEGeoDataset.Extent = myExtent
                                pDEGeoDataset.SpatialReference = myPjcs
                                pDERasterDataset = pDEGeoDataset
                                pDERasterDataset.BandCount = 1
                                pDataElement = pDERasterDataset
                                pOutValue = pDataElement
                                m_gpUtilities.PackGPValue(pOutValue, pParamValue)
                            Else
                                gpMessages.ReplaceError(p, 2, pParam.DisplayName & " Invalid output raster name")
                                ' Both error paths return at once, so parameters after the output
                                ' are not examined in this pass.
                                Return gpMessages
                            End If
                        Else
                            gpMessages.ReplaceError(p, 2, pParam.DisplayName & sStringValidation)
                            Return gpMessages
                        End If
                    End If

                End If
            Next
            'Success
            Return gpMessages
        Catch
            ' Any exception, such as a failed open or cast, becomes one general error carrying
            ' Err.Description instead of escaping to the framework.
            gpMessages.AddError(2, "Error in GP Validate template function " & Err.Description & ".")
            Return gpMessages
        End Try
    End Function
    ''' <summary>
    ''' Execute reads the values by the same indices as ParameterInfo. It returns early, with or
    ''' without an error message, at each failed step, so the output is only created when every
    ''' earlier step succeeds.
    ''' </summary>
    Public Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim dAlt As Double
        Dim dAz As Double
        Dim pHillshadeOut As IRasterDataset2
        Dim pGPParam As IGPParameter
        Dim pRasterDataset As IRasterDataset2
        Dim pRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer = Nothing
        pRasterDataset = Nothing
        Try
            ' This local array shadows the cached field, so Execute works only on the values
            ' passed in, not on the definitions.
            Dim [paramArray] As IArray = paramvalues
            ArcGisHelpers.ETS_SetToolStart()

            'validate inputsurface
            pGPParam = [paramArray].Element(0)
            pHillshadeVar = pGPParam.Value
            ' Wrapped variables are unpacked so that DataType and GetAsText describe the
            ' underlying value.
            If TypeOf (pHillshadeVar) Is IGPVariable Then
                pHillshadeVar = m_gpUtilities.UnpackGPValue(pHillshadeVar)
            End If
            If pHillshadeVar.DataType.Name = "GPRasterLayerType" Then
                pRasterLayer = m_gpUtilities.OpenDataset(pHillshadeVar)
                pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)

            ElseIf pHillshadeVar.DataType.Name = "DERasterDatasetType" Then
                pRasterDataset = m_gpUtilities.OpenDataset(pHillshadeVar)

            Else
                ' An input of any other type stops the run before the output path is checked or
                ' deleted.
                message.AddError(2, pGPParam.Name + " Invalid input for Hillshade input must be of type raster")
                Exit Sub

            End If

            'Get output
            pGPParam = [paramArray].Element(1)
            pHillshadeVar = pGPParam.Value
            If TypeOf pHillshadeVar Is IGPVariable Then
                pHillshadeVar = m_gpUtilities.UnpackGPValue(pHillshadeVar)
            End If

            'validate and set if the output exists

            Dim sOutput As String = pHillshadeVar.GetAsText
            Dim pGPEnv As IGeoProcessorSettings
            pGPEnv = envMgr
            ' An existing output is deleted when OverwriteOutput is on, before the hillshade is
            ' attempted, so a later failure leaves nothing at that path. With overwrite off, the
            ' run stops with an error.
            If m_gpUtilities.Exists(pHillshadeVar) Then
                If pGPEnv.OverwriteOutput = True Then
                    message.AddWarning(sOutput + " will be overwritten")
                    m_gpUtilities.Delete(pHillshadeVar)
                Else
                    message.AddError(2, sOutput + " Already Exists and can not be overwritten because overwrite output enviroment is set to false")
                    Exit Sub
                End If
            End If

            'azimuth
            pGPParam = [paramArray].Element(2)
            pHillshadeVar = pGPParam.Value
            If TypeOf pHillshadeVar Is IGPVariable Then
                pHillshadeVar = m_gpUtilities.UnpackGPValue(pHillshadeVar)

            End If

            ' A blank azimuth becomes 315 and, below, a blank altitude becomes 45. With azimuth
            ' blank and altitude 30, ETG_CreateHillshade receives 315 and 30.
            If pHillshadeVar.IsEmpty() Then
                dAz = 315
            Else
                If IsNumeric(CDbl(pHillshadeVar.GetAsText)) Then
                    dAz = CDbl(pHillshadeVar.GetAsText)
                Else
                    dAz = 315
                End If
            End If


            'altitude
            pGPParam = [paramArray].Element(3)
            pHillshadeVar = pGPParam.Value
            If TypeOf pHillshadeVar Is IGPVariable Then
                pHillshadeVar = m_gpUtilities.UnpackGPValue(pHillshadeVar)

            End If

            If pHillshadeVar.IsEmpty() Then
                dAlt = 45
            Else
                If IsNumeric(CDbl(pHillshadeVar.GetAsText)) Then
                    dAlt = CDbl(pHillshadeVar.GetAsText)
                Else
                    dAlt = 45
                End If
            End If


            ' The run continues only when twice index 5 plus indexes 2 and 9 equals 10. For values
            ' 3, 2 and 2 that is 6 + 2 + 2 = 10. Any other sum ends the tool with
            ' ETS_SetToolFinished("T") and adds no message.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

                Case 10

                Case Else
                    ArcGisHelpers.ETS_SetToolFinished("T")
                    Exit Sub

            End Select
            ' Failing to check out the Spatial Analyst extension ends the tool the same silent way
            ' as the gate above.
            If Not LookupTables2.ETS_CheckOutExtension(LookupTables2.SpatialAnalystExtension()) Then
                ArcGisHelpers.ETS_SetToolFinished("T")
                Exit Sub
            End If
            Dim sMessageOutput As String
            ' If ETG_CreateHillshade fails without changing this text, the user still gets this
            ' generic reason.
            sMessageOutput = "Output could not be created" 'used for messages both available by reference
            LogFile.ET_WriteLogEntry("Generating hillshade", DisplayName, True)
            pHillshadeOut = ModuleFlags.ETG_CreateHillshade(pRasterDataset, sOutput, dAz, dAlt, sMessageOutput)
            ' A Nothing result adds an error, writes the version string and the reason to the log,
            ' and closes the process-time entry. Pyramids are then skipped.
            If pHillshadeOut Is Nothing Then
                message.AddError(2, "Error generating Hillshade. " & DisplayName & sMessageOutput)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & " Error generating hillshade. " & sMessageOutput, DisplayName, True)
                LogFile.ET_WriteLogEntry("PROCESS TIME", "PROCESS TIME", False)
                Exit Sub
            End If
            ' Versions whose text starts with "10" use IRasterPyramid2, and others use the older
            ' IRasterPyramid. Both create pyramids only when none are present, so existing ones
            ' are kept.
            If Left(ArcGisHelpers.ETS_GetArcGISVersion, 2) = "10" Then
                Dim pRasterPyramid As IRasterPyramid2
                pRasterPyramid = pHillshadeOut
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            Else
                Dim pOldRasterPyramid As IRasterPyramid
                pOldRasterPyramid = pHillshadeOut
                If Not pOldRasterPyramid.Present Then
                    pOldRasterPyramid.Create()
                End If
            End If

            LogFile.ET_WriteLogEntry("Building raster statistics", DisplayName, True)
            ' The closing process-time entry is written on success as well, matching the failure
            ' path.
            LogFile.ET_WriteLogEntry("PROCESS TIME", "PROCESS TIME", False)

        Catch
            ' Exceptions become an error with DisplayName and Err.Description. A deletion of an
            ' existing output that already happened is not undone.
            message.AddError(2, DisplayName & " Error - " & Err.Description)

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Shared factory that returns a new instance, each with its own cached parameter array and
    ''' utilities object.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterHillshade()
    End Function
End Class
End Namespace
