' Implements a geoprocessing tool that takes polygon features, a delta surface raster, an output
' raster path and a numeric Z field, and hands them to ModuleFlags.RasterCutFill to write a new
' raster, then builds pyramids on it. ParameterInfo fixes the order of the four parameters, and
' both Validate and Execute read parameters by those positions. Validate caches that definition in
' m_paramarray and walks the parameters in order. The extent and spatial reference read at
' position 1 are reused at position 2 to shape the output's derived schema, so that order matters.
' m_value is shared scratch state that each step overwrites.
Imports System.Text
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXRasterCutFill
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Scratch holder for the parameter value being worked on. It is reassigned per parameter in
    ''' Validate and per step in Execute, so it carries no meaning between calls.
    ''' </summary>
    Private m_value As IGPValue
    ''' <summary>
    ''' Parameter definitions cached by Validate on first use; ParameterInfo builds a fresh array
    ''' each time it is read.
    ''' </summary>
    Private m_paramarray As IArray
    ''' <summary>
    ''' One utilities object per tool instance, used for unpacking, existence checks, opening,
    ''' decoding and packing values in both Validate and Execute.
    ''' </summary>
    Private m_gputils As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass

#Region "IGPToolBackground Members"
    ''' <summary>
    ''' The getter delegates to ArcGisHelpers, and the setter discards any assigned value, so the
    ''' answer cannot be changed from outside.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.RasterCutFillBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
#End Region

    Private ReadOnly Property LocalizedDisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(32052)
        End Get
    End Property
    ''' <summary>
    ''' Resource ID 54 is resolved by NameFactory into the localized name object for the tool.
    ''' </summary>
    Private ReadOnly Property LocalizedFullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim nResStringID As Integer = 54
            Return NameFactory.GetLocalizedName(nResStringID)
        End Get
    End Property
    Private ReadOnly Property LocalizedHelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 720
        End Get
    End Property
    Private ReadOnly Property LocalizedHelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file path is the application directory concatenated directly with a
            ' resource string, so any separator must come from that resource.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(63119)
        End Get
    End Property

#Region "Internal GP properties and objects"

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(15011)
        End Get
    End Property
    ''' <summary>
    ''' No custom dialog class is supplied.
    ''' </summary>
    Private ReadOnly Property LocalizedDialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' No custom renderer is supplied for any parameter.
    ''' </summary>
    Private Function Renderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' Licensing is decided entirely by LookupTables2.LicenseStatus; Execute runs its own separate
    ''' checks as well.
    ''' </summary>
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.LicenseStatus()
    End Function

    ''' <summary>
    ''' The position of each parameter here (0 features, 1 delta raster, 2 output raster, 3 Z field)
    ''' is the contract Validate and Execute index by. Reordering them breaks both. Any exception
    ''' during construction makes the property return Nothing.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim [paramarray] As IArray
            Dim param As IGPParameterEdit
            Dim inputFeaturesDomain As IGPFeatureClassDomain
            Dim pUID As UID

            pUID = New UIDClass
            Try
                ' The resource string is a class ID that is later attached to parameter 3 as its
                ' custom control.
                pUID.Value = EmbeddedResources.GetString(52145)

                [paramarray] = New ArrayClass
                '0
                param = New GPParameter
                inputFeaturesDomain = New GPFeatureClassDomain
                ' Only polygon feature classes are accepted for the input layer.
                inputFeaturesDomain.AddType(esriGeometryType.esriGeometryPolygon)
                param.DataType = New GPFeatureLayerType
                param.Domain = inputFeaturesDomain
                param.Value = New GPFeatureLayer
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(50849)
                param.Name = EmbeddedResources.GetString(50876)
                param.Enabled = True
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramarray].Add(param)

                '1
                param = New GPParameter
                ' The data type is assigned twice; only the raster layer type set next remains in
                ' effect.
                param.DataType = New DERasterDatasetType
                param.DataType = New GPRasterLayerType
                param.Value = New DERasterDataset
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(51863)
                param.Enabled = True
                param.Name = EmbeddedResources.GetString(51888)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramarray].Add(param)

                '2
                param = New GPParameter
                param.DataType = New DERasterDatasetType
                param.Value = New DERasterDataset
                ' Marked as output so the framework treats it as the tool's result. Its schema is
                ' filled in during Validate.
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = EmbeddedResources.GetString(51194)
                param.Enabled = True
                param.Name = EmbeddedResources.GetString(51221)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramarray].Add(param)

                '3
                param = New GPParameter
                param.DataType = New FieldType
                ' The Z field domain admits only the four numeric field types: small integer,
                ' integer, single and double.
                Dim pFieldDomain3 As IGPFieldDomain = New GPFieldDomain
                pFieldDomain3.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain3.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldDomain3.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldDomain3.AddType(esriFieldType.esriFieldTypeDouble)
                param.Domain = pFieldDomain3
                param.Value = New Field
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(63166)
                param.Enabled = True
                ' The dependency names parameter 0, so the field choices are drawn from the
                ' selected input features.
                param.AddDependency(EmbeddedResources.GetString(50876))
                param.Name = EmbeddedResources.GetString(63189)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                param.ControlCLSID = pUID
                [paramarray].Add(param)


                Return [paramarray]
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim intI As Integer
        Dim pInputRaster As IRaster
        Dim pInputRasterDs As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pInputDEGeoDs As IDEGeoDataset
        Dim pInputGeoDs As IGeoDataset
        Dim pExtent As IEnvelope = Nothing
        Dim pDs As IDataset = Nothing
        Dim pSpRef As ISpatialReference = Nothing
        Dim pMessage As IGPMessage
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim pGPParam As IGPParameter
        Dim pGPValue As IGPValue
        Dim strInGPValue As String
        Dim res As String
        Dim pDataElement As IDataElement
        Dim folderPath As String = String.Empty
        Dim bExist As Boolean
        Dim nBitDepth As Short
        Dim pRasterDEDs As IDERasterDataset
        Dim pCloneable As IClone
        Dim PixelType As String

        pRasterDEDs = Nothing
        pRasterLayer = Nothing
        pInputRaster = Nothing
        pDs = Nothing
        pExtent = Nothing
        pSpRef = Nothing
        Try
            'Get the parameter information.
            If m_paramarray Is Nothing Then m_paramarray = ParameterInfo
            'Call the utility object's validate method and force a
            'check on the schema.
            pGPMessages = m_gputils.InternalValidate(m_paramarray, paramvalues, updateValues, True, envMgr)

            '0 Input Feature Class 
            '1. Delta Surface Raster
            '2. Output Fill Raster
            '3. Z Field

            'Process the individual parameters in the parameter array
            'and set any derived parameters as necessary.
            For intI = 0 To m_paramarray.Count - 1
                ' Definitions come from the cached array, while the current values come from
                ' paramvalues at the same index.
                pGPParam = DirectCast(m_paramarray.Element(intI), IGPParameter)
                ' Unpacking resolves variables so the checks below work on the underlying value.
                m_value = m_gputils.UnpackGPValue(paramvalues.Element(intI))
                ' Existing validation messages are indexed by parameter position and come from
                ' InternalValidate above.
                pMessage = pGPMessages.GetMessage(intI)

                'Check that parameters contain values before attempting to apply a schema.
                If Not m_value.IsEmpty Then

                    ' Only positions 0, 1 and 2 get extra checks; the Z field relies on
                    ' InternalValidate and its domain and dependency.
                    Select Case intI
                        Case 0
                            If m_gputils.Exists(m_value) = True Then
                                strInGPValue = m_value.GetAsText
                                ' When the text contains the marker resource, it is swapped for
                                ' the layer's source path and written back into the value.
                                If strInGPValue.Contains(EmbeddedResources.GetString(49799)) Then
                                    strInGPValue = WorkspaceTypeResolver.GetLayerSource(strInGPValue)
                                    pMessage = m_value.SetAsText(strInGPValue)
                                End If

                                ' Decoding opens the feature class, so an unreadable layer raises
                                ' an exception and reaches the catch block.
                                Call m_gputils.DecodeFeatureLayer(m_value, pFeatureClass, Nothing)
                            End If
                        Case 1
                            strInGPValue = m_value.GetAsText
                            If m_gputils.Exists(m_value) Then

                                If strInGPValue.Contains(EmbeddedResources.GetString(49799)) Then
                                    strInGPValue = WorkspaceTypeResolver.GetLayerSource(strInGPValue)
                                    pMessage = m_value.SetAsText(strInGPValue)
                                End If

                                ' The data type name decides the path: a raster layer is opened
                                ' through its layer, and a raster dataset through a full raster.
                                If m_value.DataType.Name = EmbeddedResources.GetString(51975) Then
                                    pRasterLayer = DirectCast(m_gputils.OpenDataset(m_value), IRasterLayer)
                                    pInputRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
                                ElseIf m_value.DataType.Name = EmbeddedResources.GetString(52002) Then
                                    pInputRasterDs = DirectCast(m_gputils.OpenDataset(m_value), IRasterDataset2)
                                    pInputRaster = pInputRasterDs.CreateFullRaster()
                                End If

                                ' Extent and spatial reference are kept in local variables for
                                ' position 2, which runs later in the same loop.
                                pInputGeoDs = DirectCast(pInputRaster, IGeoDataset)
                                pExtent = pInputGeoDs.Extent

                                pSpRef = pInputGeoDs.SpatialReference

                                ' The helper returns the pixel type and reports the bit depth. For
                                ' example, depth 8 passes, depth 16 replaces the message with an
                                ' error, and 99 is let through.
                                PixelType = RasterOperations.ETG_GetPixelType(pInputRaster, nBitDepth)
                                If nBitDepth > 9 And nBitDepth <> 99 Then
                                    pGPMessages.ReplaceError(intI, 2, pGPParam.Name & EmbeddedResources.GetString(59665))

                                    ' Exit Select leaves only this case, so the loop still goes on
                                    ' to the output parameter.
                                    Exit Select
                                End If
                            Else
                                ' When the raster does not exist yet, extent and spatial reference
                                ' are read from the data element itself.
                                pInputDEGeoDs = DirectCast(m_value, IDEGeoDataset)
                                pExtent = pInputDEGeoDs.Extent

                                pSpRef = pInputDEGeoDs.SpatialReference
                            End If

                        Case 2
                            Dim strFullPath As String = String.Empty
                            Dim strFolderPath As String = String.Empty
                            Dim strFVRasterName As String = String.Empty
                            Dim bVroot As Boolean = False

                            strInGPValue = m_value.GetAsText
                            If strInGPValue.Contains(EmbeddedResources.GetString(49799)) Then
                                strInGPValue = WorkspaceTypeResolver.GetLayerSource(strInGPValue)
                                pMessage = m_value.SetAsText(strInGPValue)
                            End If

                            ' bExist is preset to True before the call; the helper fills the path
                            ' parts and the flags.
                            bExist = True
                            res = TempRasterManager.ETG_IsValidRasterName(strInGPValue, strFullPath, strFolderPath, strFVRasterName, bVroot, bExist)

                            ' A result equal to the resource string counts as a valid name. Any
                            ' other result is the error text shown to the user.
                            If res <> EmbeddedResources.GetString(51280) Then
                                ' The message depends on bVroot: when set, an existing target
                                ' reports res and a missing one reports a separate resource
                                ' message; otherwise res is reported. Each branch ends the loop,
                                ' which skips only position 3, and that position has no case here.
                                If bVroot = True Then
                                    If bExist = True Then
                                        pGPMessages.ReplaceError(intI, 2, pGPParam.DisplayName & res)
                                        Exit For
                                    Else
                                        pGPMessages.ReplaceError(intI, 2, pGPParam.DisplayName & EmbeddedResources.GetString(51285))
                                        Exit For
                                    End If
                                Else
                                    pGPMessages.ReplaceError(intI, 2, pGPParam.DisplayName & res)
                                    Exit For
                                End If
                            Else
                                'Deplicate delta raster
                                pCloneable = DirectCast(m_value, IClone)
                                ' The output value is cloned and given the delta raster's extent
                                ' and spatial reference with a single band. It is then packed back
                                ' into paramvalues so the output's derived schema matches the
                                ' input surface.
                                pInputDEGeoDs = DirectCast(pCloneable.Clone, IDEGeoDataset)
                                pInputDEGeoDs.Extent = pExtent
                                pInputDEGeoDs.SpatialReference = pSpRef
                                pRasterDEDs = DirectCast(pInputDEGeoDs, IDERasterDataset)
                                pRasterDEDs.BandCount = 1
                                pDataElement = DirectCast(pRasterDEDs, IDataElement)
                                pGPValue = DirectCast(pDataElement, IGPValue)
                                m_gputils.PackGPValue(pGPValue, paramvalues.Element(intI))
                            End If
                    End Select
                End If
            Next intI
            ' Messages from InternalValidate plus any replacements made above are returned.
            Validate = pGPMessages
        Catch

            ' Any failure becomes one error built from resource text around the runtime error
            ' description.
            pGPMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pGPMessages
        End Try
    End Function

    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pNewRasterDS As IRasterDataset2
        Dim pInputParameter As IGPParameter
        Dim pInputRasterDS As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim bResult As Boolean
        Dim strError As String
        Dim nLicense As Integer
        Dim strOutputRaster As String
        Dim pGeoProcessorSettings As IGeoProcessorSettings
        Dim strZField As String

        Try

            'Read the input parameters
            Dim m_paramarray As IArray = paramvalues
            ' A sub-operation is started before any parameter is read. The license failures below
            ' close it through EndSubOperation before leaving.
            ArcGisHelpers.BeginSubOperation()

            'Get input feature class 
            pInputParameter = DirectCast(m_paramarray.Element(0), IGPParameter)
            m_value = pInputParameter.Value
            Dim pVariable As IGPVariable = TryCast(m_value, IGPVariable)
            ' Values may arrive as variables; unpacking gives the real data before decoding.
            If pVariable IsNot Nothing Then m_value = m_gputils.UnpackGPValue(m_value)

            Call m_gputils.DecodeFeatureLayer(m_value, pFeatureClass, Nothing)

            'Get Delta Surface Raster
            pInputParameter = DirectCast(m_paramarray.Element(1), IGPParameter)
            m_value = pInputParameter.Value
            pVariable = TryCast(m_value, IGPVariable)
            If pVariable IsNot Nothing Then m_value = m_gputils.UnpackGPValue(m_value)

            ' Uses the same data-type-name test as Validate. A layer is turned into its dataset,
            ' and any other type ends with an error before anything is written.
            If m_value.DataType.Name = EmbeddedResources.GetString(51975) Then

                pRasterLayer = DirectCast(m_gputils.OpenDataset(m_value), IRasterLayer)
                pInputRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
            ElseIf m_value.DataType.Name = EmbeddedResources.GetString(52002) Then
                pInputRasterDS = DirectCast(m_gputils.OpenDataset(m_value), IRasterDataset2)
            Else
                message.AddError(2, pInputParameter.Name & EmbeddedResources.GetString(50284))
                Exit Sub
            End If

            pInputParameter = DirectCast(m_paramarray.Element(2), IGPParameter)
            m_value = pInputParameter.Value
            ' The output text is captured before unpacking, so strOutputRaster holds the path as
            ' entered and is what RasterCutFill receives.
            strOutputRaster = m_value.GetAsText
            If TypeOf m_value Is IGPVariable Then m_value = m_gputils.UnpackGPValue(m_value)

            pGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning only when overwriting is enabled.
            ' Otherwise the tool stops with an error and leaves the existing data untouched.
            If m_gputils.Exists(m_value) Then
                If pGeoProcessorSettings.OverwriteOutput Then
                    message.AddWarning(strOutputRaster & EmbeddedResources.GetString(50343))
                    m_gputils.Delete(m_value)
                Else
                    message.AddError(2, strOutputRaster & EmbeddedResources.GetString(50406))

                    Exit Sub
                End If
            End If

            pInputParameter = DirectCast(m_paramarray.Element(3), IGPParameter)
            m_value = pInputParameter.Value
            pVariable = TryCast(m_value, IGPVariable)
            If pVariable IsNot Nothing Then m_value = m_gputils.UnpackGPValue(m_value)

            ' The Z field is passed on by its text only.
            strZField = m_value.GetAsText

            ' The combination weights one entry double. For example, entries 4, 1 and 1 give
            ' 2*4+1+1 = 10, which continues, while 4, 1 and 2 give 11, which ends the run.
            nLicense = (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9))

            Select Case nLicense
                Case 10
                Case Else

                    bResult = ArcGisHelpers.EndSubOperation(EmbeddedResources.GetString(137))
                    Exit Sub

            End Select

            ' A second, independent check runs against LookupTables2 with the value from
            ' Get3DXLicense, and a failure ends the run the same way.
            If Not LookupTables2.CheckLicense(LookupTables2.Get3DXLicense()) Then
                ArcGisHelpers.EndSubOperation(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' strError starts with a default text and is passed to RasterCutFill. Whatever it
            ' holds afterward is appended to the failure message.
            strError = EmbeddedResources.GetString(50592)

            ' A start entry is logged under the tool's display name before the long-running work.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.LocalizedDisplayName, True)
            pNewRasterDS = ModuleFlags.RasterCutFill(pFeatureClass, pInputRasterDS, strOutputRaster, strZField, strError)

            ' A Nothing result means RasterCutFill failed. The error goes to the messages and the
            ' log, and a closing log entry is written before returning.
            If pNewRasterDS Is Nothing Then

                message.AddError(2, EmbeddedResources.GetString(50660) & Me.LocalizedDisplayName & strError)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strError, Me.LocalizedDisplayName, True)
                bResult = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Exit Sub
            End If

            ' The first two characters of the current compression type pick the pyramid interface.
            ' In both branches, pyramids are built only when none are present, so existing ones
            ' are kept.
            If Left(ArcGisHelpers.GetCurrentCompressionType(), 2) = EmbeddedResources.GetString(51486) Then
                Dim pRasterPyramid2 As IRasterPyramid2
                pRasterPyramid2 = DirectCast(pNewRasterDS, IRasterPyramid2)
                If pRasterPyramid2.Present = False Then
                    pRasterPyramid2.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid
                pRasterPyramid = DirectCast(pNewRasterDS, IRasterPyramid)
                If pRasterPyramid.Present = False Then
                    pRasterPyramid.Create()
                End If
            End If

            ' Success is logged, followed by the same closing entry used on the failure path.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.LocalizedDisplayName, True)
            bResult = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception in Execute becomes one error of display name, resource text and
            ' runtime error description.
            message.AddError(2, Me.LocalizedDisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Shared factory that returns a new tool instance, each with its own utilities object and
    ''' scratch state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterCutFill()
    End Function
End Class
End Namespace
