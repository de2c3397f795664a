' Defines a geoprocessing tool that takes an input raster, either as a raster layer or a raster
' dataset, and writes a new raster dataset. Validate checks that the input exists and has an
' accepted pixel type, and that the output name is valid. It then copies the input's extent and
' spatial reference onto a one-band description of the output, so the framework knows the output's
' schema before the tool runs. Execute reopens the input and handles an output that already
' exists. It then creates an empty raster dataset from the input and builds pyramids on it when
' they are absent. Validate and Execute share the pInRaster field as scratch space.
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Tool class whose instances are handed to the geoprocessing framework, which reads the
''' descriptive properties and then calls Validate and Execute.
''' </summary>
Public Class IXLABEXInvertRaster

    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Scratch value reused for each parameter in Validate and for each of the two parameters in
    ''' Execute, so after a call it holds the last value handled.
    ''' </summary>
    Private pInRaster As IGPValue
    ''' <summary>
    ''' Parameter definitions, cached on the first Validate call from ParameterInfo; Execute
    ''' declares its own local of the same name instead of using this field.
    ''' </summary>
    Private pParamArray As IArray

    '    // For communication with the geoprocessing framework.
    Private pGPUtilities As GPUtilities = New GPUtilities

    ''' <summary>
    ''' The getter delegates to a helper; the setter discards its value.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements _
         ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground

        Get
            CanRunInBackground = ArcGisHelpers.ETG_CanRunInBackground()

        End Get

        Set(ByVal Value As Boolean)
            '    ' Setter does nothing; framework wants it anyways.
            '    // http://forums.esri.com/Thread.asp?c=159&f=2435&t=188984
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName

        Get
            ' This resource text also labels the log entries and error messages written by
            ' Execute.
            DisplayName = EmbeddedResources.ac_GetMsg(40045)
        End Get
    End Property 'DisplayName

    Private ReadOnly Property IGPFunction_FullName() As IName Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName

        Get
            ' The function name comes from a factory helper keyed by a numeric id.
            IGPFunction_FullName = _
                NameFactory.ap_GetGPFuncName(74)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext

        Get
            ' Fixed help topic id within the help file returned below.
            IGPFunction_HelpContext = _
              880
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements _
       ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile

        Get
            ' The resource string is appended directly to the application directory with no
            ' separator added, so it must supply its own leading separator.
            IGPFunction_HelpFile = _
                My.Application.Info.DirectoryPath & _
                EmbeddedResources.ac_GetMsg(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements _
       ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile

        Get
            IGPFunction_MetadataFile = _
              EmbeddedResources.ac_GetMsg(62184)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.Name

        Get
            IGPFunction_Name = EmbeddedResources.ac_GetMsg(15833)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements _
         ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID

        Get
            ' Returning Nothing asks for no custom dialog class.
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property 'IGPFunction_DialogCLSID

    Private Function IGPFunction_GetRenderer( _
            ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements _
        ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        ' The licence decision is delegated entirely to the lookup helper.
        IGPFunction_IsLicensed = LookupTables2.ETG_IsToolLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements _
         ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Any failure while building the definitions makes the property return Nothing;
            ' Validate then fails when it counts the parameters and reports the error through its
            ' own Catch.
            Try
                '// Initialize the array of parameters.
                Dim pParamArray As IArray = New ESRI.ArcGIS.esriSystem.Array

                '// First parameter: input raster
                Dim pParameter As IGPParameterEdit = New GPParameter
                pParameter.DataType = New DERasterDatasetType
                pParameter.DataType = New GPRasterLayerType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.ac_GetMsg(51863)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.ac_GetMsg(51888)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0 is the input; Validate and Execute both rely on this position.
                pParamArray.Add(pParameter)

                '// Second parameter: output raster
                pParameter = New GPParameter
                pParameter.DataType = New DERasterDatasetType
                pParameter.Value = New DERasterDataset
                ' Index 1 is the output; Validate fills in its extent, spatial reference and band
                ' count from the input.
                pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = EmbeddedResources.ac_GetMsg(51194)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.ac_GetMsg(51221)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParameter)

                ParameterInfo = pParamArray


            Catch
                ParameterInfo = Nothing
            End Try
        End Get
    End Property


    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
                                           ByVal updateValues As Boolean, _
                                           ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements _
          ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim nType As Short
        Dim pOutMessages As IGPMessages = New GPMessages

        Dim pParam As IGPParameter
        Dim pGPParam As IGPParameter
        Dim pRasterDataset As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pRaster As IRaster = Nothing
        Dim pInDEGeoDataset As IDEGeoDataset
        Dim pInDataset As IDataset = Nothing
        Dim pEnvelope As IEnvelope = Nothing

        Dim pGeoDataset As IGeoDataset
        Dim pInSR As ISpatialReference = Nothing
        Dim pGPMessage As IGPMessage

        Dim sValName As String = String.Empty

        Try
            ' Built once and reused, so later validations compare against the same definition
            ' objects.
            If pParamArray Is Nothing _
            Then pParamArray = ParameterInfo

            ' Let the pParamArray and pGPUtilities do some validation work.
            pOutMessages = pGPUtilities.InternalValidate(pParamArray, paramvalues, updateValues, True, envMgr)

            ' Parameter i in paramvalues and message i from InternalValidate are assumed to match
            ' definition i, so the loop depends on the order set in ParameterInfo; input 0 is
            ' always handled before output 1.
            For i As Integer = 0 To pParamArray.Count - 1

                pParam = CType(pParamArray.Element(i), IGPParameter)
                pGPParam = CType(paramvalues.Element(i), IGPParameter)
                pInRaster = pGPUtilities.UnpackGPValue(pGPParam)
                pGPMessage = pOutMessages.GetMessage(i)

                '// If the parameter is empty, don't bother checking it
                If Not pInRaster.IsEmpty Then
                    Select Case i

                        Case 0 ' Test in_raster.
                            sValName = pInRaster.GetAsText()

                            If pGPUtilities.Exists(pInRaster) Then
                                ' When the text contains the marker string, only the dataset name
                                ' is kept and written back into the value, so the text checked
                                ' afterwards is the short name.
                                If sValName.Contains(EmbeddedResources.ac_GetMsg(49799)) Then
                                    ' Parse the dataset name out of the value.
                                    sValName = WorkspaceTypeResolver.ap_ParseDataset(sValName)

                                    ' Tell the GP value that it has a new value.
                                    pInRaster.SetAsText(sValName)
                                End If


                                ' The data type name decides how the raster is opened: a layer
                                ' goes through the layer helper, while a dataset yields a full
                                ' raster directly.
                                Select Case pInRaster.DataType.Name
                                    Case EmbeddedResources.ac_GetMsg(51975)
                                        pRasterLayer = pGPUtilities.OpenDataset(pInRaster)
                                        pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
                                    Case EmbeddedResources.ac_GetMsg(52002)
                                        pRasterDataset = pGPUtilities.OpenDataset(pInRaster)
                                        pRaster = pRasterDataset.CreateFullRaster()

                                End Select
                                ' The extent and spatial reference kept here are applied to the
                                ' output in case 1 of the same loop.
                                pGeoDataset = pRaster
                                pEnvelope = pGeoDataset.Extent
                                pInSR = pGeoDataset.SpatialReference

                                ' nType is read after this call as the pixel-type code of the
                                ' input raster.
                                Dim sTemp As String = RasterOperations.ETG_GetPixelType(pRaster, nType)
                                ' Codes of 4 or less, and 99, put an error on this parameter; for
                                ' example a code of 5 is accepted and nothing is added.
                                If nType <= 4 Or nType = 99 _
                                  Then

                                    pOutMessages.ReplaceError(i, 2, pParam.Name & _
                                                              EmbeddedResources.ac_GetMsg(53704))
                                Else
                                    Exit Select
                                End If
                            Else
                                ' The input does not exist on disk yet, for example when an
                                ' earlier step produces it, so the extent and spatial reference
                                ' are read from the data element itself.
                                pInDEGeoDataset = pInRaster
                                pEnvelope = pInDEGeoDataset.Extent
                                pInSR = pInDEGeoDataset.SpatialReference
                                Exit Select
                            End If

                        Case 1 ' Test out_rasterDataset
                            Dim sOutPath As String = String.Empty
                            Dim sOutName As String = String.Empty
                            Dim sOutExt As String = String.Empty
                            Dim bFoundExt As Boolean = False

                            sValName = pInRaster.GetAsText()

                            ' Same name parsing as for the input, applied before the name check so
                            ' the check sees the short name.
                            If sValName.Contains(EmbeddedResources.ac_GetMsg(49799)) Then
                                ' Parse the dataset name out of the value.
                                sValName = WorkspaceTypeResolver.ap_ParseDataset(sValName)

                                ' Tell the GP value that it has a new value.
                                pInRaster.SetAsText(sValName)

                            End If

                            ' Validate the output raster name
                            Dim bAllowAnyFileExt As Boolean = True  ' allow any file extension in the check
                            ' Splits the name into path, name and extension, and returns a message
                            ' that is compared with a resource string marking success.
                            Dim sError As String = TempRasterManager.ETG_IsValidRasterName(sValName, sOutPath, sOutName, sOutExt, bFoundExt, bAllowAnyFileExt)
                            ' A name with an extension passes while any extension is allowed; a
                            ' name without one reports the returned message. Exit For then ends
                            ' the loop, so the output schema below is not packed.
                            If sError <> EmbeddedResources.ac_GetMsg(51280) Then  ' can be nothing since may be just a name
                                If bFoundExt = True Then
                                    If bAllowAnyFileExt = False Then
                                        pOutMessages.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.ac_GetMsg(51285))
                                        Exit For
                                    End If
                                Else
                                    pOutMessages.ReplaceError(i, 2, pParam.DisplayName & sError)
                                    Exit For
                                End If
                            End If

                            ' A clone of the output value is changed rather than the value itself.
                            ' It gets the input's extent and spatial reference and one band, then
                            ' is packed back into the output parameter. If the input was empty,
                            ' both carried values are still Nothing.
                            Dim pClone As IClone = pInRaster
                            pInDEGeoDataset = pClone.Clone()
                            pInDEGeoDataset.Extent = pEnvelope
                            pInDEGeoDataset.SpatialReference = pInSR
                            Dim pDERasterData As IDERasterDataset = pInDEGeoDataset
                            pDERasterData.BandCount = 1
                            Dim pDataEl As IDataElement = pDERasterData
                            Dim pGPValue As IGPValue = pDataEl
                            pGPUtilities.PackGPValue(pGPValue, pGPParam)

                    End Select
                End If
            Next


        Catch
            ' The messages already gathered are still returned, with this general error added to
            ' them.
            pOutMessages.AddError(2, EmbeddedResources.ac_GetMsg(50258) & Err.Description & EmbeddedResources.ac_GetMsg(50265))
        End Try

        IGPFunction_Validate = pOutMessages

    End Function


    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
                ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) _
                Implements IGPFunction.Execute

        Dim pRDS As IRasterDataset2
        Dim pParam As IGPParameter
        Dim pRasterDataset As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim bRC As Boolean

        Try
            ' A local that hides the cached field, so Execute reads only the values passed in.
            Dim pParamArray As IArray = paramvalues

            '// tool initialization
            Call ArcGisHelpers.ETG_Initialize()

            '// Get raster for input dataset name
            '// Get the input from the first element in the array.
            pParam = pParamArray.Element(0)
            pInRaster = pParam.Value

            ' Values coming from model variables are unwrapped before their data type is examined.
            If TypeOf pInRaster Is IGPVariable Then
                pInRaster = pGPUtilities.UnpackGPValue(pInRaster)
            End If

            Select Case pInRaster.DataType.Name
                Case EmbeddedResources.ac_GetMsg(51975)
                    pRasterLayer = pGPUtilities.OpenDataset(pInRaster)
                    pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
                Case EmbeddedResources.ac_GetMsg(52002)
                    ' Both branches must leave pRasterDataset set, because it is the template for
                    ' the new output.
                    pRasterDataset = pGPUtilities.OpenDataset(pInRaster)
                ' With any other type, an error is added and the run ends.
                Case Else
                    message.AddError(2, pParam.Name & EmbeddedResources.ac_GetMsg(50284))
                    Exit Sub
            End Select


            '// get output dataset
            pParam = pParamArray.Element(1)
            pInRaster = pParam.Value

            If TypeOf pInRaster Is IGPVariable Then
                pInRaster = pGPUtilities.UnpackGPValue(pInRaster)
            End If
            Dim sValName As String = pInRaster.GetAsText()
            ' The environment manager is cast to read the overwrite setting.
            Dim pGPEnvironmentManager As IGeoProcessorSettings = envMgr

            '// Error Check the Output file
            If pGPUtilities.Exists(pInRaster) Then
                ' If the output exists and overwrite is on, the tool warns and deletes it;
                ' otherwise it reports an error and stops without writing anything.
                If pGPEnvironmentManager.OverwriteOutput Then
                    message.AddWarning(sValName & EmbeddedResources.ac_GetMsg(50343))
                    pGPUtilities.Delete(pInRaster)
                Else
                    message.AddError(2, sValName & EmbeddedResources.ac_GetMsg(50406))
                    Exit Sub
                End If
            End If


            ' Unless twice entry 5 plus entries 2 and 9 of the lookup table add up to 10, the
            ' command helper is called and the run ends before any output is created.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) = _
                                    10 Then
            Else
                bRC = ArcGisHelpers.ETG_CmdTarget(EmbeddedResources.ac_GetMsg(137))
                Exit Sub
            End If

            ' A second gate: an invalid code from the lookup helper also ends the run through the
            ' same command helper.
            If LookupTables2.IsValid(LookupTables2.GetCode()) = False Then
                bRC = ArcGisHelpers.ETG_CmdTarget(EmbeddedResources.ac_GetMsg(137))
                Exit Sub
            End If

            ' The same options string goes to the dataset creation and appears in the failure
            ' messages.
            Dim sOptions As String = EmbeddedResources.ac_GetMsg(50592)

            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ac_GetMsg(50647), DisplayName, True)

            ' now create the output dataset
            pRDS = ModuleFlags.ETG_CreateEmptyRasterDataset(pRasterDataset, sValName, sOptions)


            ' A Nothing result means creation failed; the error is reported and logged with the
            ' version text, and the run stops.
            If pRDS Is Nothing Then
                message.AddError(2, EmbeddedResources.ac_GetMsg(50660) & DisplayName & sOptions)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.ac_GetMsg(50695) & sOptions, DisplayName, True)

                Call LogFile.ET_WriteLogEntry(EmbeddedResources.ac_GetMsg(50712), EmbeddedResources.ac_GetMsg(3394), False)
                Exit Sub
            End If

            ' The first two characters of the platform version choose between the newer and older
            ' pyramid interfaces; in both cases pyramids are built only when they are not already
            ' present.
            If Left(ArcGisHelpers.ETG_GetVersion(), 2) = EmbeddedResources.ac_GetMsg(51486) Then
                Dim pRP2 As IRasterPyramid2 = pRDS
                If pRP2.Present = False Then
                    pRP2.Create()
                End If

            Else
                Dim pRP As IRasterPyramid = pRDS
                If pRP.Present = False Then
                    pRP.Create()
                End If
            End If

            ' Completion is logged only when the output was created and pyramids were checked.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ac_GetMsg(50781), DisplayName, True)
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.ac_GetMsg(50712), EmbeddedResources.ac_GetMsg(3394), False)

        Catch
            ' An unexpected failure is reported as one error; any output already created is not
            ' removed.
            message.AddError(2, DisplayName & EmbeddedResources.ac_GetMsg(7839) & Err.Description)
        End Try

    End Sub


    ''' <summary>
    ''' Shared factory that returns a new instance, so each caller gets its own cached parameter
    ''' array and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXInvertRaster()
    End Function
End Class
End Namespace
