' Builds a geoprocessing tool that reads an input raster (a layer or a dataset) and a numeric
' minimum width, and writes a new stream raster. The framework reads ParameterInfo for three
' parameter definitions (input raster, output raster, minimum width) and calls Validate again and
' again while values are edited. It then calls Execute with the final values. Validate caches the
' definitions in m_params and copies the input's extent and spatial reference onto the output
' dataset element, so parameter 0 must be handled before parameter 1 in the same pass. Execute
' opens the input, deals with an existing output, checks licensing, passes the work to
' ModuleFlags2.ETG_CreateStreamFromDEM, then builds pyramids and writes log entries.
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geoprocessing
Imports System.Math
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXCreateStreamRaster

    Implements IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "Class Constructor"

    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter is being handled; Validate and
    ''' Execute both overwrite it for each parameter, so nothing can rely on its content between
    ''' calls.
    ''' </summary>
    Private m_value As IGPValue
    ''' <summary>
    ''' Parameter definitions, filled from ParameterInfo on the first Validate and reused
    ''' afterwards; Execute declares a local of the same name, so this field only ever holds
    ''' definitions.
    ''' </summary>
    Private m_params As IArray
    ''' <summary>
    ''' One GPUtilities per tool instance, used to unpack and pack values, test existence, open
    ''' datasets and delete an existing output.
    ''' </summary>
    Private m_gpUtilities As GPUtilities

    Public Sub New()

        m_gpUtilities = New GPUtilities

    End Sub

#End Region

#Region "IGPFunction Members"
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return ETS_Resources.My.Resources.IXLABEXCreateStreamRaster
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.ToolboxGPFullName(87), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1070
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The application directory and the resource path are joined with no separator added,
            ' so the resource string has to begin with one.
            Return MyServicesModule.Application.Info.DirectoryPath & ETS_Resources.HelpPath
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            MetadataFile = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterMetadata
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return ETS_Resources.My.Resources.IXLABEXCreateStreamRasterName
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to show its standard parameter dialog.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is supplied, so outputs are drawn the framework's default way.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed

        ' The framework asks this before letting the tool run; the answer comes entirely from
        ' LookupTables2.
        Return LookupTables2.IsExtensionLicensed()
    End Function

    ''' <summary>
    ''' A new array is built on every read; the order input, output, minimum width fixes the indexes
    ''' 0, 1 and 2 that Validate and Execute use. Any exception yields Nothing, and Validate would
    ''' then throw on m_params.Count.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim [ParamArray] As IArray = New Esri.ArcGIS.esriSystem.Array

                Dim StreamRaster As IGPParameterEdit = New Esri.ArcGIS.Geoprocessing.GPParameter
                StreamRaster.DataType = CType(New Esri.ArcGIS.Geodatabase.DERasterDatasetType, Esri.ArcGIS.Geodatabase.IGPDataType)
                StreamRaster.DataType = CType(New Esri.ArcGIS.Geoprocessing.GPRasterLayerType, Esri.ArcGIS.Geodatabase.IGPDataType)
                ' The value starts as an empty raster dataset element, so the parameter counts as
                ' empty until a raster is chosen, and Validate skips it until then.
                StreamRaster.Value = CType(New Esri.ArcGIS.Geodatabase.DERasterDataset, Esri.ArcGIS.Geodatabase.IGPValue)
                StreamRaster.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                StreamRaster.DisplayName = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterSTRASTER_displayname
                StreamRaster.Enabled = True
                StreamRaster.Name = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterSTRASTER_name
                StreamRaster.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [ParamArray].Add(StreamRaster)

                ' The output parameter; Validate later fills its extent, spatial reference and
                ' band count from the input.
                Dim StreamFlowRaster As IGPParameterEdit = New Esri.ArcGIS.Geoprocessing.GPParameter
                StreamFlowRaster.DataType = CType(New Esri.ArcGIS.Geodatabase.DERasterDatasetType, Esri.ArcGIS.Geodatabase.IGPDataType)
                StreamFlowRaster.Value = CType(New Esri.ArcGIS.Geodatabase.DERasterDataset, Esri.ArcGIS.Geodatabase.IGPValue)
                StreamFlowRaster.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                StreamFlowRaster.DisplayName = ETS_Resources.My.Resources.IXLABEXResultName
                StreamFlowRaster.Enabled = True
                StreamFlowRaster.Name = ETS_Resources.My.Resources.IXLABEXResultParameterName
                StreamFlowRaster.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [ParamArray].Add(StreamFlowRaster)


                ' Validate only checks that this text is numeric; no range is enforced, so a value
                ' such as -3 passes.
                Dim MinimumWidth As IGPParameterEdit = New Esri.ArcGIS.Geoprocessing.GPParameter
                MinimumWidth.DataType = CType(New Esri.ArcGIS.Geoprocessing.GPDoubleType, Esri.ArcGIS.Geodatabase.IGPDataType)
                MinimumWidth.Value = CType(New Esri.ArcGIS.Geoprocessing.GPDouble, Esri.ArcGIS.Geodatabase.IGPValue)
                MinimumWidth.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                MinimumWidth.DisplayName = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterMWIDTH_displayname
                MinimumWidth.Enabled = True
                MinimumWidth.Name = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterMWIDTH_name
                MinimumWidth.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                [ParamArray].Add(MinimumWidth)

                Return [ParamArray]
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's InternalValidate first, then adds per-parameter checks that overwrite
    ''' the message at the parameter's own index with an error. It also rewrites the output
    ''' parameter's value in paramvalues, so each call both reports and updates.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
     ByVal updateValues As Boolean, _
     ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate

        Dim i As Integer
        Dim sCellType As Short

        Dim CheckCornerSnap As Boolean
        Dim cellSizePass As Boolean
        Dim cellSizepresent As Boolean
        Dim CheckCellSize As Boolean
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pDataset As IDataset
        Dim sOutDatasetPath As String = String.Empty
        Dim pFC As IFeatureClass = Nothing
        Dim pEnvelope1, pEnvelope2 As IEnvelope
        Dim pEnvelope3, pEnvelope4, CheckEnvelope As IEnvelope
        Dim pSR1 As ISpatialReference
        Dim pSR2 As ISpatialReference
        Dim CheckSR, CellSizeSR As ISpatialReference
        Dim MPRasterLayer As IRasterLayer
        Dim MPRasterDataset As IRasterDataset2
        Dim MPRaster As IRaster

        '------------------------------------------------------------------------------------------
        'Get the inital geoprocessing message collection from internal validate
        'using the paramvalues array and tool parameter info
        Dim GeoMessages As IGPMessages = New Esri.ArcGIS.Geodatabase.GPMessages
        ' pEnvelope1 and pSR1 start as Nothing, so if parameter 0 is empty in this pass, case 1
        ' copies Nothing extent and spatial reference onto the output element.
        MPRasterDataset = Nothing
        MPRasterLayer = Nothing
        MPRaster = Nothing
        pDataset = Nothing
        pEnvelope1 = Nothing
        pEnvelope2 = Nothing
        pEnvelope3 = Nothing
        pEnvelope4 = Nothing
        pSR1 = Nothing
        pSR2 = Nothing
        CheckSR = Nothing
        CellSizeSR = Nothing
        cellSizePass = False
        cellSizepresent = False
        CheckCellSize = False
        CheckCornerSnap = False
        CheckEnvelope = Nothing

        Try
            ' Cached once because InternalValidate needs the definitions to check paramvalues
            ' against their types and required flags.
            If m_params Is Nothing Then m_params = Me.ParameterInfo
            ' The returned collection holds one message per parameter in the same order as
            ' m_params, which is why every ReplaceError below uses i.
            GeoMessages = m_gpUtilities.InternalValidate(m_params, paramvalues, updateValues, True, envMgr)


            'Use the local GPUtilities to unpack the datasets
            For i = 0 To m_params.Count - 1

                Dim pGPParam As IGPParameter = CType(m_params.Element(i), IGPParameter)
                Dim pEditGPParam As IGPParameter = CType(paramvalues.Element(i), IGPParameter)

                ' Unpacking turns a model variable into its underlying value, so the data type
                ' name and text tested below describe the real data.
                m_value = (m_gpUtilities.UnpackGPValue(pEditGPParam))
                Dim GeoMessage As IGPMessage = GeoMessages.GetMessage(i)

                'Dont try to validate a param that has no value
                If m_value.IsEmpty Then
                    ' Empty parameters are left with whatever InternalValidate reported, for
                    ' example a required-value message.
                    GoTo ContinueLoop
                End If

                Select Case i

                    Case 0

                        '-----------------------------------------------------------------------
                        'Check existing raster layers Element value to see it exsists and
                        'that it is a valid type of Datset. If valid store the
                        'IGeoDataSet in a GeoProcessor Variant type GPVal
                        '-----------------------------------------------------------------------
                        Dim EntryValue As String = m_value.GetAsText
                        If (m_gpUtilities.Exists(m_value) = True) Then

                            'Clean up geodatabase path containing backslash escape characters
                            If EntryValue.Contains("\\") Then
                                ' The cleaned text is written back into the value so that
                                ' OpenDataset below uses the corrected path.
                                EntryValue = WorkspaceTypeResolver.StringReplace(EntryValue)
                                Dim TempGPValue As IGPMessage = m_value.SetAsText(EntryValue)
                            End If

                            '------------------------------------------------------------------------
                            'Have to convert RasterLayer or RasterDataset to a Raster 
                            'then set the extent
                            '------------------------------------------------------------------------
                            Dim MPGeoDataset As IGeoDataset

                            ' Layers and datasets are opened differently, but both paths end with
                            ' an IRaster, so extent and spatial reference are read the same way.
                            ' For any other type name MPRaster stays Nothing, reading Extent
                            ' throws, and the Catch block reports it.
                            If m_value.DataType.Name = "GPRasterLayerType" Then
                                MPRasterLayer = CType(CType(m_gpUtilities.OpenDataset(m_value), IRasterLayer), IRasterLayer)
                                MPRaster = RasterOperations.ETG_OpenRasterFromLayer(MPRasterLayer)
                            ElseIf m_value.DataType.Name = "DERasterDatasetType" Then
                                MPRasterDataset = CType(m_gpUtilities.OpenDataset(m_value), IRasterDataset2)
                                MPRaster = CType(MPRasterDataset.CreateFullRaster, IRaster)
                            End If

                            MPGeoDataset = MPRaster
                            pEnvelope1 = MPGeoDataset.Extent
                            pSR1 = MPGeoDataset.SpatialReference

                            'StreamLayer Object can only be Integer
                            Dim OutDataType As String = RasterOperations.ETG_GetPixelType(MPRaster, sCellType)
                            ' ETG_GetPixelType fills sCellType by reference; only the value 99
                            ' produces an error here, and every other pixel type is accepted.
                            Select Case sCellType

                                Case 99
                                    GeoMessages.ReplaceError(i, 2, CStr(pGPParam.Name & ETS_Resources.My.Resources.IXLABEXCheckStreamRasterErrorFov))
                            End Select

                        Else
                            'If Raster was not exist in drive, then it should in the memory. Only one case.
                            'a band of Raster is selected
                            Dim p_DEGeoDataset As IDEGeoDataset
                            ' The value is converted straight to IDEGeoDataset; if it does not
                            ' support that interface the conversion throws and the Catch block
                            ' reports the error on parameter 0.
                            p_DEGeoDataset = m_value
                            pEnvelope1 = p_DEGeoDataset.Extent
                            pSR1 = p_DEGeoDataset.SpatialReference
                        End If


                        cellSizePass = True

                        ' A missing or empty extent ends the whole validation at once through
                        ' FinallyExit, so the output parameter gets no extent copied in this pass
                        ' and the width is not checked.
                        If pEnvelope1 Is Nothing Then
                            GeoMessages.ReplaceError(i, 2, CStr(pGPParam.Name & ETS_Resources.My.Resources.IXLABEXNoExtentError))
                            Validate = GeoMessages
                            GoTo FinallyExit
                        End If

                        If pEnvelope1.IsEmpty = True Then
                            GeoMessages.ReplaceError(i, 2, CStr(pGPParam.Name & ETS_Resources.My.Resources.IXLABEXNoExtentError))
                            Validate = GeoMessages
                            GoTo FinallyExit
                        Else
                            CheckEnvelope = pEnvelope1
                        End If

                        '----------------------------------------------------------------------------------------
                    Case 1

                        Dim pDEDatasetValue As IDataElement
                        Dim pVariant As IGPValue
                        Dim pDERaster As IDERasterDataset
                        Dim pClone As IClone
                        Dim DSFolderPath As String = String.Empty
                        Dim rsName As String = String.Empty
                        Dim rsFolderPath As String = String.Empty
                        Dim FolderExist As Boolean = False
                        Dim EntryValue As String = m_value.GetAsText
                        '-----------------------------------------------------------------------
                        'Check that the text value entered or assigned to the parameter 
                        'is a valid raster name and path.
                        'It needs to be converted to a IGPValue and stored in a IGPMessages
                        '-----------------------------------------------------------------------
                        'Clean up geodatabase path containing backslash escape characters
                        If EntryValue.Contains("\\") Then
                            EntryValue = WorkspaceTypeResolver.StringReplace(EntryValue)
                            m_value.SetAsText(EntryValue)
                        End If
                        Dim CheckName As Boolean = True

                        ' ETG_IsValidRasterName fills DSFolderPath, rsName, rsFolderPath,
                        ' FolderExist and CheckName by reference and returns g_strSuccess when the
                        ' path is acceptable; otherwise the return value is the error text.
                        Dim pResult = TempRasterManager.ETG_IsValidRasterName(EntryValue, DSFolderPath, rsName, rsFolderPath, _
                             FolderExist, CheckName)

                        ' Three outcomes: success goes on to InvalidCheck1; failure with an
                        ' existing folder and CheckName still True also goes there; every other
                        ' failure sets an error and leaves the loop, so the minimum width is not
                        ' checked in this pass.
                        If pResult <> g_strSuccess Then
                            If FolderExist = True Then
                                If (CheckName = True) Then
                                    'This case is only for Workspace is File
                                    GoTo InvalidCheck1
                                End If
                                ' Folder exists but the name was rejected: a fixed text from
                                ' EmbeddedResources is used; folder missing: the validator's own
                                ' text is appended instead.
                                GeoMessages.ReplaceError(i, 2, pGPParam.DisplayName & EmbeddedResources.GetString(51285))
                                Exit For
                            Else
                                GeoMessages.ReplaceError(i, 2, pGPParam.DisplayName & pResult)
                                Exit For
                            End If
                        End If
InvalidCheck1:
                        ' The clone is changed and then packed back, so the framework sees an
                        ' output element whose extent and spatial reference match the input and
                        ' which has one band. For example, an input extent of 0,0 to 1000,500 in a
                        ' projected system becomes exactly the output element's extent.
                        pClone = CType(m_value, IClone)
                        pDEGeoDataset = CType(pClone.Clone, IDEGeoDataset)
                        ' pEnvelope1 and pSR1 come from case 0 earlier in the same loop pass.
                        pDEGeoDataset.Extent = pEnvelope1
                        pDEGeoDataset.SpatialReference = pSR1
                        pDERaster = CType(pDEGeoDataset, IDERasterDataset)
                        pDERaster.BandCount = 1

                        pDEDatasetValue = pDERaster
                        pVariant = pDEDatasetValue
                        ' PackGPValue writes into pEditGPParam, an element of paramvalues, so the
                        ' updated output description is what the framework holds after Validate
                        ' returns.
                        m_gpUtilities.PackGPValue(pVariant, pEditGPParam)
                        '-------------------------------------------------------------------

                    Case 2

                        'check if the cellsize is numerical and valid
                        If Not IsNumeric(m_value.GetAsText) Then
                            GeoMessages.ReplaceError(i, 2, CStr(pGPParam.Name & ETS_Resources.My.Resources.IXLABEXCheckStreamRasterErrorCellSize))
                        End If

                End Select

ContinueLoop:
            Next i

            Validate = GeoMessages

        Catch ex As Exception
            ' i still holds the loop index at the moment of failure, so the error is attached to
            ' that parameter; an exception thrown by InternalValidate before the loop lands on
            ' index 0.
            GeoMessages.ReplaceError(i, 2, "Error Validating Stream Raster: " & Err.Description & " !")
            Return GeoMessages
        End Try
' Reached only by the early exits in case 0, where Validate has already been assigned.
FinallyExit:

    End Function

    ''' <summary>
    ''' Reads the three values by index from paramvalues, rejects unsupported inputs or a protected
    ''' existing output, checks licensing, then creates the stream raster and its pyramids. Every
    ''' failure is reported through message, and the method returns without raising.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
     ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
     ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, _
     ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Try
            Dim RasterLayer As IRasterLayer = Nothing
            Dim SRDataset As IRasterDataset2 = Nothing
            Dim OutMinimumWidth As Double
            Dim StreamRasterDataset As IRasterDataset2 = Nothing
            Dim pOutStreamRaster As IRasterDataset2

            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_params As IArray = paramvalues

            ArcGisHelpers.SetLocalErrorHandler()
            '------------------------------------------------------------------
            Dim GPParam As IGPParameter
            GPParam = CType(m_params.Element(0), IGPParameter)
            m_value = GPParam.Value
            ' Values may arrive as model variables; unpacking gives the underlying dataset before
            ' its type name is tested.
            If TypeOf m_value Is IGPVariable Then m_value = (m_gpUtilities.UnpackGPValue(m_value))

            ' Both accepted types end as an IRasterDataset2 passed to the creation routine; any
            ' other type stops with an error before any output is touched.
            If m_value.DataType.Name = "GPRasterLayerType" Then
                RasterLayer = CType(m_gpUtilities.OpenDataset(m_value), IRasterLayer)
                StreamRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(RasterLayer)

            ElseIf m_value.DataType.Name = "DERasterDatasetType" Then
                StreamRasterDataset = CType(m_gpUtilities.OpenDataset(m_value), IRasterDataset2)

            Else
                message.AddError(2, GPParam.Name & ETS_Resources.My.Resources.IXLABEXCheckInputRasterDataset)
                Exit Sub
            End If

            ' Get the output stream raster
            GPParam = CType(m_params.Element(1), IGPParameter)
            m_value = GPParam.Value
            Dim VariableValue As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(m_value, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If VariableValue IsNot Nothing Then
                m_value = (m_gpUtilities.UnpackGPValue(m_value))
            End If
            Dim sPathStremRaster As String = m_value.GetAsText()
            Dim PrjSettings As ESRI.ArcGIS.Geoprocessing.IGeoProcessorSettings = envMgr
            ' When the output already exists, the environment's overwrite setting decides: it is
            ' deleted after a warning, or the tool stops with an error before doing any work.
            If m_gpUtilities.Exists(m_value) = True Then
                If PrjSettings.OverwriteOutput = True Then
                    message.AddWarning(sPathStremRaster & ETS_Resources.My.Resources.IXLABEXMessageIsExist)
                    m_gpUtilities.Delete(m_value)
                Else
                    message.AddError(2, sPathStremRaster & ETS_Resources.My.Resources.IXLABEXMessageIsExistAndCheckOverWriteOption)
                    Exit Sub
                End If
            End If

            'Get the value for the minimum width
            GPParam = CType(m_params.Element(2), IGPParameter)
            m_value = GPParam.Value
            VariableValue = TryCast(m_value, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If VariableValue IsNot Nothing Then
                m_value = (m_gpUtilities.UnpackGPValue(m_value))
            End If
            ' The text is converted with the current culture; text that cannot be parsed throws
            ' and is reported by the Catch block as an execution error.
            OutMinimumWidth = CType(m_value.GetAsText, Double)


            ' Only a total of 10 from the three SecondaryIndexes entries goes on to the extension
            ' check; any other total stops the run with the message from resource 137, and no
            ' output is created.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10 'v.>6.0

                    ' Even when the total matches, the run stops with the same message unless the
                    ' extension check passes.
                    If LookupTables2.CheckExtension(LookupTables2.GetLicenseAvailableFlag()) <> True Then
                        ArcGisHelpers.SaveAsExtensionAvailable(EmbeddedResources.GetString(137))
                        Exit Sub
                    End If

                Case Else

                    ArcGisHelpers.SaveAsExtensionAvailable(EmbeddedResources.GetString(137))
                    Exit Sub

            End Select

            '------------------------------------------------------------------

            '------------------------------------------------------------------
            Dim ErrorOut As String = "Error Creating Output Stream Poly Line Feature Class"
            Dim ET_Logfilepath As String
            Dim isNull As Boolean
            Dim pRPyramid As IRasterPyramid2
            Dim oRPyramid As IRasterPyramid
            ' The start entry is written before creation, so the log shows the attempt even if
            ' creation fails or throws.
            isNull = LogFile.ET_WriteLogEntry(ETS_Resources.My.Resources.IXLABEXCreateStreamRasterRUN, _
                  DisplayName, True)

            ' Receives the opened input, the output path text and the width, with ErrorOut holding
            ' a default text; a Nothing result is the only failure signal tested below.
            pOutStreamRaster = ModuleFlags2.ETG_CreateStreamFromDEM(StreamRasterDataset, sPathStremRaster, OutMinimumWidth, ErrorOut)

            ' On failure an error is added, the version string and the log lines are written, and
            ' the method returns without touching pyramids.
            If pOutStreamRaster Is Nothing Then
                message.AddError(2, ETS_Resources.My.Resources.ETS_BuildErrorMessage & Me.DisplayName & ETS_Resources.My.Resources.IXLABEXCreateStreamRasterErrorCreatingOutput)

                ET_Logfilepath = ArcGisHelpers.ET_GetVerString() & ETS_Resources.My.Resources.IXLABEXPleaseSendErrorFile
                LogFile.ET_WriteLogEntry(ET_Logfilepath, Me.DisplayName, True)
                ET_Logfilepath = ETS_Resources.My.Resources.ETS_GPMESSAGEHEAD
                isNull = LogFile.ET_WriteLogEntry(ET_Logfilepath, ETS_Resources.My.Resources.IXLABEXPathFileText, False)

                Exit Sub
            End If

            ' The first two characters of the local version are compared with a resource string; a
            ' match uses IRasterPyramid2 and anything else uses IRasterPyramid, and both create
            ' pyramids only when none are present.
            If Left(ArcGisHelpers.GetLocalVersion(), 2) = ETS_Resources.My.Resources.IXLABEXArcGIS_10 Then
                pRPyramid = CType(pOutStreamRaster, IRasterPyramid2)
                If pRPyramid.Present = False Then
                    pRPyramid.Create()
                End If
            Else
                oRPyramid = CType(pOutStreamRaster, IRasterPyramid)
                If oRPyramid.Present = False Then
                    oRPyramid.Create()
                End If
            End If


            ' These completion entries match the pair written on the failure path, so a successful
            ' run ends the log the same way.
            ET_Logfilepath = ETS_Resources.My.Resources.IXLABEXCreateStreamRasterDone
            isNull = LogFile.ET_WriteLogEntry(ET_Logfilepath, DisplayName, True)
            ET_Logfilepath = ETS_Resources.My.Resources.ETS_GPMESSAGEHEAD
            isNull = LogFile.ET_WriteLogEntry(ET_Logfilepath, ETS_Resources.My.Resources.IXLABEXPathFileText, False)
            '------------------------------------------------------------------

        Catch ex As Exception
            ' Any exception during the run becomes one error carrying Err.Description; output
            ' already written by that point is left in place.
            message.AddError(2, Me.DisplayName & ETS_Resources.My.Resources.ETS_ExecuteExceptionError & Err.Description)
        End Try
    End Sub

#End Region

#Region "IGPToolBackground Members"

    ''' <summary>
    ''' The getter defers to ArcGisHelpers; the setter discards the assigned value, so the reported
    ''' value never changes through this property.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region
    ''' <summary>
    ''' Each call returns a new instance with its own GPUtilities and its own empty parameter cache.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCreateStreamRaster()
    End Function
End Class
End Namespace
