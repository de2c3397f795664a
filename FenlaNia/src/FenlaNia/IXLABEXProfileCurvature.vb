' Implements a two-parameter geoprocessing tool that takes an input raster, given as a layer or a
' dataset, and produces a single-band raster output described as a profile curvature grid. The
' framework calls ParameterInfo to build the parameter list, Validate while values are edited, and
' Execute to run, and IXLABEXTool creates instances. Validate reads the input's extent and spatial
' reference while handling parameter 0, then copies them onto the output description when it
' reaches parameter 1, so the input must stay first in the array. Execute resolves both values
' again, deals with an existing output, checks licensing, and then creates the output dataset and
' its pyramids.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI

Imports Microsoft.Win32

Imports System
Imports System.Configuration.Install
Imports System.Drawing
Imports System.EventArgs
Imports System.IO
Imports System.IO.Path
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms

Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXProfileCurvature
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch value reused by both Validate and Execute. It holds whichever parameter is being
    ''' handled at the moment, so it carries no meaning between calls.
    ''' </summary>
    Private m_inputGPValue As IGPValue
    ''' <summary>
    ''' Cached by Validate on first use. Execute declares a local with the same name, so Execute
    ''' never reads this field.
    ''' </summary>
    Private m_parameterInfo As IArray
    Private m_GPUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities

    Public Sub New()
        m_GPUtilities = New GPUtilities
    End Sub

#Region "IGPFunction Members"

    ''' <summary>
    ''' The setter discards whatever the framework assigns. The getter asks the helper on every
    ''' read, so the answer can change between calls.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundProcessingAllowed()
        End Get
        Set(ByVal value As Boolean)
            ' ignore
        End Set
    End Property
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetText(39352)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.GetFullNameObject(71)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            ' Fixed help topic number that is passed to the framework together with HelpFile.
            Return 850
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is built from the application directory joined to a resource string,
            ' so the resource text must include any leading separator.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetText(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetText(63006)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetText(15702)
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing makes the framework use its standard parameter dialog.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is decided only by this extension check. Execute performs its own separate
        ' code check before doing any work.
        Return LookupTables2.CheckExtension()
    End Function

    ''' <summary>
    ''' A fresh array is built on every read. If any step throws, the getter returns Nothing, and
    ''' Validate would then fail on Count inside its Try.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim [paramArray] As IArray
                [paramArray] = New ESRI.ArcGIS.esriSystem.Array

                ' 0  Input grid or image
                Dim pParam As IGPParameterEdit = New GPParameter
                pParam.DataType = New DERasterDatasetType
                ' The later DataType assignment replaces the earlier one, so the parameter ends up
                ' typed as a raster layer. Validate and Execute still accept both layer and
                ' dataset values by checking the data type name.
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetText(62444)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetText(51888)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParam)


                ' 1  Output profile curvature grid
                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.GetText(51194)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetText(51221)
                ' Both parameters are required, so InternalValidate flags either one when it is
                ' empty.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParam)

                Return [paramArray]

            Catch
                Return Nothing
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Keeps the messages from InternalValidate and only replaces the entry at a parameter's index
    ''' when a custom check fails. For example, an input whose pixel-type code is 5 makes msgs entry
    ''' 0 an error.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        Dim msgs As IGPMessages = New GPMessages

        Try

            Dim pGPParam As IGPParameter
            Dim pParamValue As IGPParameter
            Dim inputlyr As IRasterLayer = Nothing
            Dim inputRaster As IRaster = Nothing
            Dim inputRasterDataset As IRasterDataset2 = Nothing
            Dim sMessageReturned As String = String.Empty
            Dim inputGeoDataset As IGeoDataset

            Dim pOutValue As IGPValue
            Dim pClone As IClone
            Dim pDEGeoDataset As IDEGeoDataset
            Dim pDERasterDataset As IDERasterDataset
            Dim pDataElement As IDataElement
            Dim pDataset As IDataset
            Dim pInputRasterEnvelope As IEnvelope
            Dim pInputFeatureClass As IFeatureClass = Nothing 'not required

            Dim pError As IGPMessage

            pDataset = Nothing
            pInputRasterEnvelope = Nothing

            Dim inputSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = Nothing

            ' ParameterInfo is built once and reused on later validations, so element i here lines
            ' up with paramvalues element i.
            If m_parameterInfo Is Nothing Then m_parameterInfo = ParameterInfo
            ' Framework checks run first (required values, types, existence); the custom checks
            ' below then override individual entries.
            msgs = m_GPUtilities.InternalValidate(m_parameterInfo, paramvalues, updateValues, True, envMgr)

            For i As Integer = 0 To m_parameterInfo.Count - 1

                pGPParam = m_parameterInfo.Element(i)
                pParamValue = paramvalues.Element(i)
                ' Parameters are read through UnpackGPValue so that variable-wrapped values are
                ' handled as their underlying data.
                m_inputGPValue = m_GPUtilities.UnpackGPValue(pParamValue)

                'How to get to the Error messages generated form InternalValidate
                pError = msgs.GetMessage(i)

                ' Empty parameters are skipped. If the input is empty, the envelope and spatial
                ' reference stay Nothing and are copied to the output as Nothing.
                If Not m_inputGPValue.IsEmpty Then

                    Select Case i

                        Case 0

                            Dim inputstring As String = m_inputGPValue.GetAsText()

                            ' An existing input is opened to read its properties. A value that
                            ' does not exist yet is read as a data element description instead.
                            If m_GPUtilities.Exists(m_inputGPValue) Then

                                ' When the path contains the resource marker, the doubled
                                ' separators are normalised and written back into the value before
                                ' it is opened.
                                If inputstring.Contains(EmbeddedResources.GetText(49799)) Then
                                    inputstring = WorkspaceTypeResolver.fsReplaceDoubleBackSlashes(inputstring)
                                    m_inputGPValue.SetAsText(inputstring)
                                End If

                                ' The data type name decides how the raster is opened. A name
                                ' matching neither branch leaves inputRaster as Nothing, so the
                                ' Extent read below throws and the Catch reports a general error.
                                If m_inputGPValue.DataType.Name = EmbeddedResources.GetText(51975) Then

                                    inputlyr = m_GPUtilities.OpenDataset(m_inputGPValue)
                                    inputRaster = RasterOperations.ETG_OpenRasterFromLayer(inputlyr)
                                Else
                                    If m_inputGPValue.DataType.Name = EmbeddedResources.GetText(52002) Then

                                        inputRasterDataset = m_GPUtilities.OpenDataset(m_inputGPValue)
                                        inputRaster = inputRasterDataset.CreateFullRaster
                                    End If
                                End If

                                inputGeoDataset = inputRaster
                                pInputRasterEnvelope = inputGeoDataset.Extent
                                inputSpatialReference = inputGeoDataset.SpatialReference

                                Dim sPixeltype As String
                                Dim iInputPixelType As Short

                                ' The pixel type is returned through iInputPixelType as a numeric
                                ' code, alongside the string result.
                                sPixeltype = RasterOperations.ETG_GetPixelType(inputRaster, iInputPixelType)

                                ' Any code up to 9, or exactly 99, turns this parameter's message
                                ' into an error. Validation still continues to the output
                                ' parameter.
                                If iInputPixelType <= 9 Or iInputPixelType = 99 Then
                                    msgs.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, pGPParam.Name & EmbeddedResources.GetText(59665))
                                End If
                            Else
                                ' The value is cast straight to a geodataset description, so its
                                ' extent and spatial reference can be read without opening any
                                ' data.
                                pDEGeoDataset = m_inputGPValue

                                pInputRasterEnvelope = pDEGeoDataset.Extent
                                inputSpatialReference = pDEGeoDataset.SpatialReference

                            End If

                        Case 1

                            Dim sFilepath As String = String.Empty
                            Dim sFileName As String = String.Empty
                            Dim sFullRasterPath As String = String.Empty
                            ' The output value's text is the full target path. It is normalised
                            ' the same way as the input before the name is checked.
                            Dim sWorkspace As String = m_inputGPValue.GetAsText
                            Dim bIsFeatureLayer As Boolean = False

                            If sWorkspace.Contains(EmbeddedResources.GetText(49799)) Then
                                sWorkspace = WorkspaceTypeResolver.fsReplaceDoubleBackSlashes(sWorkspace)
                                Dim m_sMessage As IGPMessage = m_inputGPValue.SetAsText(sWorkspace)
                            End If

                            'This block checks the characters in the Output Raster name
                            Dim bIsRasterWorkspace As Boolean = True
                            ' The helper splits the path into its parts and reports, through the
                            ' two flags, whether the target is a feature layer and whether its
                            ' workspace can hold rasters.
                            sMessageReturned = TempRasterManager.ETG_IsValidRasterName(sWorkspace, sFilepath, sFileName, sFullRasterPath, bIsFeatureLayer, bIsRasterWorkspace)

                            ' Any result other than the resource's success text is a failure. For
                            ' a feature layer, the failure is ignored unless the workspace cannot
                            ' hold rasters.
                            If sMessageReturned <> EmbeddedResources.GetText(51280) Then

                                If Not bIsFeatureLayer Then
                                    msgs.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, pGPParam.DisplayName & sMessageReturned)
                                    ' Leaving the loop here skips the output description update
                                    ' below for this validation pass.
                                    Exit For
                                Else
                                    If Not bIsRasterWorkspace Then
                                        msgs.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, pGPParam.DisplayName & EmbeddedResources.GetText(51285))
                                        Exit For
                                    End If
                                End If

                            End If

                            ' The output description is updated on a clone, so the value read from
                            ' paramvalues is not changed in place; the clone is written back by
                            ' PackGPValue.
                            pClone = m_inputGPValue
                            pDEGeoDataset = pClone.Clone

                            ' These values come from the parameter 0 pass of this same loop, which
                            ' lets downstream tools see the output's extent and projection before
                            ' it exists.
                            pDEGeoDataset.Extent = pInputRasterEnvelope
                            pDEGeoDataset.SpatialReference = inputSpatialReference

                            pDERasterDataset = pDEGeoDataset

                            ' The output is always described as having one band, whatever the
                            ' input's band count.
                            pDERasterDataset.BandCount = 1

                            pDataElement = pDERasterDataset
                            pOutValue = pDataElement

                            m_GPUtilities.PackGPValue(pOutValue, pParamValue)


                    End Select

                End If

            Next

            Return msgs

        Catch ex As Exception

            ' Any exception here adds one general error carrying Err.Description, and returns the
            ' messages gathered so far.
            msgs.AddError(2, EmbeddedResources.GetText(50258) & Err.Description & EmbeddedResources.GetText(50265))
            Return msgs

        End Try
    End Function
    ''' <summary>
    ''' Runs in a fixed order: resolve the input, resolve the output, handle an existing output,
    ''' check licensing, create the dataset, then build pyramids. An error at any step adds a
    ''' message and returns without creating anything further.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim pGPParam As IGPParameter
        Dim pRasterDataset As IRasterDataset2 = Nothing
        Dim pInputLayer As IRasterLayer = Nothing
        Dim pOutputRasterDataset As IRasterDataset2

        Try

            ' During execution a local holds the runtime values, so Element(i).Value holds what
            ' the user supplied.
            Dim m_parameterInfo As IArray = paramvalues

            ' Pumps pending window messages before the long steps that follow.
            ArcGisHelpers.DoEvents()

            'Get values for input variables
            pGPParam = m_parameterInfo.Element(0)
            m_inputGPValue = pGPParam.Value
            ' Values arrive either as plain GP values or as variables. Variables are unwrapped so
            ' that DataType and GetAsText refer to the underlying data.
            If TypeOf m_inputGPValue Is IGPVariable Then
                m_inputGPValue = m_GPUtilities.UnpackGPValue(m_inputGPValue)
            End If
            ' Uses the same two data type names that Validate uses. Any other type is rejected
            ' with an error on parameter 0.
            If m_inputGPValue.DataType.Name = EmbeddedResources.GetText(51975) Then

                pInputLayer = m_GPUtilities.OpenDataset(m_inputGPValue)
                pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pInputLayer)
            ElseIf m_inputGPValue.DataType.Name = EmbeddedResources.GetText(52002) Then

                pRasterDataset = m_GPUtilities.OpenDataset(m_inputGPValue)
            Else
                message.AddError(2, pGPParam.Name & EmbeddedResources.GetText(50284))
                Exit Sub
            End If

            pGPParam = m_parameterInfo.Element(1)
            m_inputGPValue = pGPParam.Value
            If TypeOf m_inputGPValue Is IGPVariable Then
                m_inputGPValue = m_GPUtilities.UnpackGPValue(m_inputGPValue)
            End If
            Dim sOutputPCgrid As String = m_inputGPValue.GetAsText()

            Dim pTempGeoProcessorEnv As IGeoProcessorSettings

            pTempGeoProcessorEnv = envMgr

            ' This happens before the license checks. With overwrite enabled, the existing output
            ' is deleted even when licensing then stops the run.
            If m_GPUtilities.Exists(m_inputGPValue) Then
                If pTempGeoProcessorEnv.OverwriteOutput Then
                    'Tell user that an existing dataset will be overwritten
                    message.AddWarning(sOutputPCgrid & EmbeddedResources.GetText(50343))
                    m_GPUtilities.Delete(m_inputGPValue)
                Else
                    message.AddError(2, sOutputPCgrid & EmbeddedResources.GetText(50406))
                    Exit Sub
                End If
            End If

            ' Two checks run in sequence. The lookup-table sum must equal 10, and then the stored
            ' code must validate; either failure reports through the helper and stops the run.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                Dim bolCheckProfileCurvature As Boolean = ArcGisHelpers.ReportLicenseFailure(EmbeddedResources.GetText(137))
                Exit Sub
            Else
                If Not LookupTables2.IsValidCode(LookupTables2.ReadCode()) Then
                    ArcGisHelpers.ReportLicenseFailure(EmbeddedResources.GetText(137))
                    Exit Sub
                End If
            End If

            ' Starts with a resource default and is passed to the creation call. On failure, its
            ' current text is appended to the error and to the log.
            Dim sReturnMessage As String = EmbeddedResources.GetText(50592)

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetText(50647), DisplayName, True)

            'for Raster output
            Dim sRasterFormat As String = EmbeddedResources.GetText(63059)

            ' A Nothing return is the only failure signal checked. The detail text comes back in
            ' sReturnMessage.
            pOutputRasterDataset = ModuleFlags.CreateFloatRasterDataset(pRasterDataset, sOutputPCgrid, sRasterFormat, sReturnMessage)

            ' On failure, one error is recorded and two log entries are written: a detail line
            ' that includes the version string, and a closing entry matching the one on the
            ' success path.
            If pOutputRasterDataset Is Nothing Then
                message.AddError(2, EmbeddedResources.GetText(50660) & DisplayName & sReturnMessage)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetText(50695) & sReturnMessage, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetText(50712), EmbeddedResources.GetText(3394), False)
                Exit Sub
            End If

            Dim pPyramid As IRasterPyramid2
            Dim pRasterPyramid As IRasterPyramid
            ' The first two characters of the product name choose between the IRasterPyramid2 and
            ' IRasterPyramid interfaces. In both cases, pyramids are created only if they are not
            ' already present.
            If Left$(ArcGisHelpers.GetProductName(), 2) = EmbeddedResources.GetText(51486) Then
                pPyramid = pOutputRasterDataset
                If Not pPyramid.Present Then pPyramid.Create()
            Else
                pRasterPyramid = pOutputRasterDataset
                If Not pRasterPyramid.Present Then pRasterPyramid.Create()
            End If

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetText(50781), DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetText(50712), EmbeddedResources.GetText(3394), False)
            ' The success path also writes the same closing log entry before it exits.
            Exit Sub

        Catch ex As Exception

            ' Unexpected exceptions become one error that combines the tool's display name with
            ' Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.GetText(7839) & Err.Description)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Factory that returns a new tool instance, each with its own GPUtilities and cached state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXProfileCurvature()
    End Function
End Class
End Namespace
