' Defines a geoprocessing tool that takes a feature layer, an output raster dataset and a required
' number, and writes a raster from the feature class and that number through
' ModuleFlags.ETG_CreateTempRaster, then adds pyramids. ParameterInfo fixes the three parameters
' at indexes 0, 1 and 2, and both Validate and Execute read values by those indexes. Validate
' checks each value, converts path separators, and fills the output descriptor with the input's
' extent and spatial reference, so the input must be handled before the output in its loop.
' Execute unpacks the same three values, handles an existing output, checks the extension
' permission, creates the raster and logs progress.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia
Imports ETSCommonApp
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' One instance serves both the IGPFunction members and background support; IXLABEXTool at the end
''' is the factory that creates it.
''' </summary>
Public Class ETS_GPEUCDistance : Implements IGPFunction, IGPToolBackground

#Region "Variables"
''' <summary>
''' Scratch holder for the value being unpacked; Validate and Execute each overwrite it for every
''' parameter, so it carries nothing meaningful from one call to the next.
''' </summary>
Private m_InVar As IGPValue
''' <summary>
''' Parameter definitions cached by Validate on its first call; Execute works from a local of the
''' same name instead.
''' </summary>
Private m_paramvarray As IArray
''' <summary>
''' Shared helper for unpacking, packing, existence checks, deletion and feature layer decoding,
''' created in the constructor so every method can use it directly.
''' </summary>
Private m_GPUtilities As IGPUtilities
#End Region

#Region "Constructor"
Sub New()
    MyBase.New()
    m_GPUtilities = New GPUtilities
End Sub
#End Region


#Region "Code"

''' <summary>
''' The setter discards its value, so the property always reports the current extension permission
''' rather than anything the host assigns.
''' </summary>
Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
    Get
        Return ArcGisHelpers.ET_GPGetExtensionPermission()
    End Get
    Set(ByVal value As Boolean)

    End Set
End Property


#End Region

#Region "IGPFunction Implementation"

  Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(33189)
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateFunctionName(56), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 660
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(59986)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(15079)
        End Get
    End Property

    ''' <remarks>Always return Nothing </remarks>
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.IsExtensionLicensed()
    End Function

    ''' <summary>
    ''' Builds a new array on each read: index 0 is the input feature layer, index 1 the output
    ''' raster dataset, index 2 a double, and all three are required. Any exception yields Nothing
    ''' instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Dim nmSpace As New UIDClass
            Dim pPVarray As IArray
            Dim pGPPar As IGPParameterEdit
            Try

                nmSpace.Value = EmbeddedResources.GetString(52145)
                pPVarray = New ESRI.ArcGIS.esriSystem.Array

                'First Parameter
                pGPPar = New GPParameter

                pGPPar.DataType = New GPFeatureLayerType
                pGPPar.Value = New GPFeatureLayer
                pGPPar.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPPar.DisplayName = EmbeddedResources.GetString(50849)
                pGPPar.Name = EmbeddedResources.GetString(50876)
                pGPPar.Enabled = True
                pGPPar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pPVarray.Add(pGPPar)


                'Second parameter
                pGPPar = New GPParameter

                pGPPar.DataType = New DERasterDatasetType
                pGPPar.Value = New DERasterDataset
                pGPPar.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGPPar.DisplayName = EmbeddedResources.GetString(51194)
                pGPPar.Enabled = True
                pGPPar.Name = EmbeddedResources.GetString(51221)
                pGPPar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pPVarray.Add(pGPPar)

                'Third Parameter
                pGPPar = New GPParameter

                pGPPar.DataType = New GPDoubleType
                pGPPar.Value = New GPDouble
                pGPPar.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPPar.DisplayName = EmbeddedResources.GetString(51242)
                pGPPar.Enabled = True
                pGPPar.Name = EmbeddedResources.GetString(51261)
                pGPPar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pPVarray.Add(pGPPar)

                Return pPVarray
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's internal validation first, then applies per-index checks and rewrites;
    ''' on an unexpected exception it appends one error built around Err.Description and returns the
    ''' messages gathered so far.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, _
                              ByVal updateValues As Boolean, _
                              ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pMessages As IGPMessages = New GPMessages, pMessage As IGPMessage
        Dim pGPParam As IGPParameter, pParamvalues As IGPParameter
        Dim pErrMessage As String = String.Empty
        Dim orgRasterDataset As IRasterDataset2 = Nothing
        Dim ClonedRasterLayer As IRasterLayer = Nothing
        Dim orgRaster As IRaster = Nothing
        Dim orgRasterDataFilename As String
        Dim orgDEGeoDataset As IDEGeoDataset = Nothing
        Dim orgRasterDataset1 As IDERasterDataset = Nothing
        Dim orgEnvelope As IEnvelope = Nothing
        Dim orgFeatureClass As IFeatureClass = Nothing
        Dim orgGeoDataset As IGeoDataset, pSpatialRef As ISpatialReference = Nothing

        Try
            ' ParameterInfo builds a new array on every call, so the definitions are cached once
            ' here.
            If m_paramvarray Is Nothing Then
                m_paramvarray = Me.ParameterInfo
            End If

            ' InternalValidate returns messages indexed like the parameter arrays, which is why
            ' the loop can fetch and replace each message by i.
            pMessages = m_GPUtilities.InternalValidate(m_paramvarray, paramvalues, _
                                                       updateValues, True, envMgr)
            For i = 0 To m_paramvarray.Count - 1
                pGPParam = m_paramvarray.Element(i)
                pParamvalues = paramvalues.Element(i)
                m_InVar = m_GPUtilities.UnpackGPValue(pParamvalues)
                pMessage = pMessages.GetMessage(i)

                ' Empty values are skipped, so an empty input leaves orgEnvelope and pSpatialRef
                ' as Nothing when the output step copies them.
                If m_InVar.IsEmpty Then Continue For

                Select Case i
                    Case 0
                        ' A value that exists is decoded as a feature layer; otherwise it is cast
                        ' straight to IDEGeoDataset, and a value that is neither throws and ends
                        ' in the Catch.
                        If m_GPUtilities.Exists(m_InVar) Then
                            orgRasterDataFilename = m_InVar.GetAsText
                            ' Text containing the resource-defined separator is converted to the
                            ' system separator and written back, so later steps and the host see
                            ' the converted path.
                            If orgRasterDataFilename.Contains(EmbeddedResources.GetString(49799)) Then
                                orgRasterDataFilename = WorkspaceTypeResolver.ET_TranslateSepCharToSystemSepChar(orgRasterDataFilename)
                                m_InVar.SetAsText(orgRasterDataFilename)
                            End If

                            m_GPUtilities.DecodeFeatureLayer(m_InVar, orgFeatureClass, Nothing)

                            orgGeoDataset = orgFeatureClass
                            orgEnvelope = orgGeoDataset.Extent
                            pSpatialRef = orgGeoDataset.SpatialReference
                        Else
                            'OrgDEGeodataset is used in case a raster layer is used as input!!!
                            orgDEGeoDataset = CType(m_InVar, IDEGeoDataset)
                            orgEnvelope = orgDEGeoDataset.Extent
                            pSpatialRef = orgDEGeoDataset.SpatialReference
                        End If
                    Case 1
                        Dim nLen As String = String.Empty, orgFileName As String = String.Empty, pSpaceString As String = String.Empty
                        Dim IsFilePath As Boolean = False
                        Dim otherChars As Boolean = True
                        Dim OFileName As String = m_InVar.GetAsText

                        If OFileName.Contains(EmbeddedResources.GetString(49799)) Then
                            OFileName = WorkspaceTypeResolver.ET_TranslateSepCharToSystemSepChar(OFileName)
                            m_InVar.SetAsText(OFileName)
                        End If

                        ' ETG_IsValidRasterName fills orgFileName, pSpaceString, nLen, IsFilePath
                        ' and otherChars by reference. A result other than the resource success
                        ' text is an error only when the name is not a file path, or is a file
                        ' path with otherChars False.
                        Dim RetMsg As String = TempRasterManager.ETG_IsValidRasterName(OFileName, orgFileName, pSpaceString, nLen, IsFilePath, otherChars)
                        If RetMsg <> EmbeddedResources.GetString(51280) Then
                            If IsFilePath = True Then
                                If Not otherChars Then
                                    pMessages.ReplaceError(i, 2, pGPParam.DisplayName _
                                                       & EmbeddedResources.GetString(51285))
                                    ' Exit For stops checking the remaining parameters, so the
                                    ' numeric parameter is not checked in this pass.
                                    Exit For
                                End If
                            Else
                                pMessages.ReplaceError(i, 2, pGPParam.DisplayName & RetMsg)
                                Exit For
                            End If
                        End If

                        ' The output value is cloned before editing, then packed back into the
                        ' parameter values so the host sees the derived extent, spatial reference
                        ' and single band.
                        Dim pClone As IClone = CType(m_InVar, IClone)
                        orgDEGeoDataset = CType(pClone.Clone, IDEGeoDataset)

                        ' Relies on case 0 having run earlier in the same loop; the extent and
                        ' spatial reference come from the input feature class or dataset.
                        orgDEGeoDataset.Extent = orgEnvelope
                        orgDEGeoDataset.SpatialReference = pSpatialRef

                        'Setting band count to 1 - no multi-band processing 
                        orgRasterDataset1 = CType(orgDEGeoDataset, IDERasterDataset)
                        orgRasterDataset1.BandCount = 1
                        Dim outDEval As IDataElement = CType(orgRasterDataset1, IDataElement)
                        Dim pGPOutput As IGPValue = CType(outDEval, IGPValue)
                        m_GPUtilities.PackGPValue(pGPOutput, pParamvalues)

                    Case 2
                        ' IsNumeric accepts text such as 25.5 or -3, which moves on; text such as
                        ' abc replaces this parameter's message with an error.
                        If IsNumeric(m_InVar.GetAsText) Then Continue For
                        pMessages.ReplaceError(i, 2, pGPParam.Name & EmbeddedResources.GetString(51437))
                End Select
            Next

            Return pMessages
        Catch
            pMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pMessages
        End Try
    End Function


    ''' <summary>
    ''' Reads the three values by index, unpacking any that arrive as variables, and stops early
    ''' with a message when the output exists without overwrite, when the extension permission is
    ''' missing, or when raster creation returns Nothing.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
                        ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim sname As String, pParam As IGPParameter
        Dim eucDist As Double
        Dim outRasterDataset As IRasterDataset2 = Nothing
        Dim TempText As String
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_paramvarray As IArray = paramvalues

            ArcGisHelpers.ETW_WriteDebugData()

            pParam = m_paramvarray.Element(0)
            m_InVar = pParam.Value
            ' Values bound to model variables must be unpacked before DecodeFeatureLayer can read
            ' them; the other two parameters repeat this check with TypeOf.
            Dim pGPVar As IGPVariable = TryCast(m_InVar, IGPVariable)
            If pGPVar IsNot Nothing Then
                m_InVar = m_GPUtilities.UnpackGPValue(m_InVar)
            End If
            m_GPUtilities.DecodeFeatureLayer(m_InVar, pFeatureClass, Nothing)
            pParam = m_paramvarray.Element(1)
            m_InVar = pParam.Value
            If TypeOf m_InVar Is IGPVariable Then
                m_InVar = m_GPUtilities.UnpackGPValue(m_InVar)
            End If
            sname = m_InVar.GetAsText
            ' The environment manager is read as IGeoProcessorSettings only to get the overwrite
            ' setting.
            Dim geoproc As IGeoProcessorSettings = envMgr
            ' An existing output is deleted with a warning only when overwriting is on; otherwise
            ' the run ends with an error before any raster is built.
            If m_GPUtilities.Exists(m_InVar) Then
                If geoproc.OverwriteOutput Then
                    message.AddWarning(sname & EmbeddedResources.GetString(50343))
                    m_GPUtilities.Delete(m_InVar)
                Else
                    message.AddError(2, sname & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If
            pParam = m_paramvarray.Element(2)
            m_InVar = pParam.Value
            If TypeOf m_InVar Is IGPVariable Then
                m_InVar = m_GPUtilities.UnpackGPValue(m_InVar)
            End If
            ' CDbl relies on Validate's IsNumeric check; text that does not convert throws and
            ' lands in the Catch.
            eucDist = CDbl(m_InVar.GetAsText)
            ' Permission is checked after the inputs are read but before the LogFile entries and
            ' raster creation, so a denied run writes neither.
            If Not LookupTables2.HasExtensionPermission(LookupTables2.GetExtensionCode()) Then
                ArcGisHelpers.ShowExtensionMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            Dim tempFileName As String = EmbeddedResources.GetString(50592)
            TempText = EmbeddedResources.GetString(50647)
            LogFile.ET_WriteLogEntry(TempText, DisplayName, True)
            ' The feature class, output name and number go to ETG_CreateTempRaster along with
            ' tempFileName; a Nothing result is the only failure signal checked here.
            outRasterDataset = ModuleFlags.ETG_CreateTempRaster(pFeatureClass, sname, eucDist, tempFileName)

            If outRasterDataset Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & tempFileName)
                TempText = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) _
                                & tempFileName
                LogFile.ET_WriteLogEntry(TempText, DisplayName, True)
                TempText = EmbeddedResources.GetString(50712)
                LogFile.ET_WriteLogEntry(TempText, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            'Building pyramids
            If Left(ArcGisHelpers.ETG_GetVersion(), 2) = EmbeddedResources.GetString(51486) Then
                Dim rasPyrm As IRasterPyramid2 = CType(outRasterDataset, IRasterPyramid2)
                If Not rasPyrm.Present Then
                    rasPyrm.Create()
                End If
            Else
                Dim rasPyrm As IRasterPyramid = CType(outRasterDataset, IRasterPyramid)
                If Not rasPyrm.Present Then
                    rasPyrm.Create()
                End If
            End If

            TempText = EmbeddedResources.GetString(50781)
            LogFile.ET_WriteLogEntry(TempText, DisplayName, True)
            ' The same closing entry is written on the failure path above, so both outcomes end
            ' the log with it.
            TempText = EmbeddedResources.GetString(50712)
            LogFile.ET_WriteLogEntry(TempText, EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            ' Errors from any step become one message prefixed with the tool's display name, and
            ' the exception is not rethrown.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) _
                                & Err.Description)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Shared factory returning a fresh tool, each with its own cached parameter definitions and
    ''' helper.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New ETS_GPEUCDistance()
    End Function
End Class
End Namespace
