' Defines a geoprocessing tool that takes an input layer, an output raster path and a numeric cost
' weight, and writes a single-band cost-weighted raster. The framework reads ParameterInfo for the
' three parameter definitions, calls Validate while values are edited, and finally calls Execute.
' Validate reads the extent and spatial reference from parameter 0 and stamps them onto a copy of
' the output description for parameter 1, so parameter 0 must be handled earlier in the same loop.
' Execute unpacks the three values and enforces the overwrite and licence checks. It then hands
' the work to ModuleFlags.ETG_GPWeight and builds pyramids on the result. The fields pPortalLayer
' and pGPParams carry state between these calls.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
Public Class ETS_GPEUCDirection
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the parameter value being examined; Validate and Execute overwrite it for
    ''' each parameter, so its content only has meaning right after the step that set it.
    ''' </summary>
    Private pPortalLayer As IGPValue
    ''' <summary>
    ''' Cached parameter definitions for Validate, filled from ParameterInfo on the first validation
    ''' and reused afterwards, so their order must match the order of the incoming values.
    ''' </summary>
    Private pGPParams As IArray
    ''' <summary>
    ''' Created once per instance and shared by Validate and Execute for unpacking, existence
    ''' checks, layer decoding and deleting outputs.
    ''' </summary>
    Private pCGPUtil As ESRI.ArcGIS.Geoprocessing.GPUtilities

    Sub New()
        pCGPUtil = New ESRI.ArcGIS.Geoprocessing.GPUtilities()
    End Sub

    ''' <summary>
    ''' Background execution is reported only when ArcGisHelpers.IsInCatalogMode returns True; the
    ''' setter discards assigned values, so callers cannot change it.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsInCatalogMode()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return ("Slope Aspect Direction")
        End Get
    End Property
    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateFunctionName(57), IName)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 650
        End Get
    End Property
    ''' <summary>
    ''' The help path is built from the application's directory each time it is read, so it follows
    ''' the install location.
    ''' </summary>
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return (MyServicesModule.Application.Info.DirectoryPath & "\FenlaNia-Help.chm")
        End Get
    End Property
    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_SlopeDirection()Tool.xml"
        End Get
    End Property
    ''' <summary>
    ''' Tool name used by the framework to identify the tool; it is independent of the display name
    ''' and the metadata file name.
    ''' </summary>
    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_GPEUCWEIGHTS"
        End Get
    End Property
    'IGPFunction
    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' The licensing answer comes entirely from LookupTables2.CheckExtension; when it returns False
    ''' the tool is reported as unlicensed.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.CheckExtension()
    End Function
    ''' <summary>
    ''' Builds a new array of three definitions on every read: index 0 is the required input layer,
    ''' index 1 the required output raster dataset, index 2 the required double cost weight.
    ''' Validate and Execute address parameters by these positions, so any reordering here must be
    ''' mirrored there. An exception returns Nothing rather than a partial array.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get

            Dim pUID As ESRI.ArcGIS.esriSystem.UID
            Dim pParamArray As IArray
            Dim pEditGPParam As IGPParameterEdit
            Dim pPDt As IGPDataType
            Dim pPVal As IGPValue

            pUID = New ESRI.ArcGIS.esriSystem.UID
            Try
                pUID.Value = ("{DE9EC41B-CB33-4E4A-B1A8-A498B1A219F8}")
                pParamArray = New ESRI.ArcGIS.esriSystem.Array
                'Input Slope raster
                pEditGPParam = New GPParameter
                ' The data type is a feature layer, which is why Validate and Execute read this
                ' value through DecodeFeatureLayer to get a feature class.
                pPDt = New GPFeatureLayerType
                pPVal = New GPFeatureLayer
                pEditGPParam.DataType = pPDt
                pEditGPParam.Value = pPVal
                pEditGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pEditGPParam.DisplayName = "Input Slope Direction Raster"
                pEditGPParam.Name = "InputPathDistance"
                pEditGPParam.Enabled = True
                pEditGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pEditGPParam)

                'Out grid name
                pEditGPParam = New GPParameter
                ' The output is a dataset element, not an existing layer, so Validate can set its
                ' extent, spatial reference and band count before the tool runs.
                pPDt = New DERasterDatasetType
                pPVal = New DERasterDataset
                pEditGPParam.DataType = pPDt
                pEditGPParam.Value = pPVal
                pEditGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pEditGPParam.DisplayName = "Output Cost Weighted Raster"
                pEditGPParam.Enabled = True
                pEditGPParam.Name = "OutCostRaster"
                pEditGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pEditGPParam)

                'Cost Weights
                pEditGPParam = New GPParameter
                pPDt = New GPDoubleType
                pPVal = New GPDouble
                pEditGPParam.DataType = pPDt
                pEditGPParam.Value = pPVal
                pEditGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pEditGPParam.DisplayName = "Cost Weight"
                pEditGPParam.Enabled = True
                pEditGPParam.Name = "GPCost"
                pEditGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pEditGPParam)

                Return pParamArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        ' This empty collection is only what gets returned if an exception occurs before
        ' InternalValidate supplies its own collection.
        Dim pGPMsgs As IGPMessages = New GPMessages
        'First call GPUtilities InternalValidate to update parameters
        'that have their AltereValue dependency property set
        Dim pParam As IGPParameter
        Dim pVariable As IGPParameter
        Dim pRaster As IRaster
        Dim pDEGeodataset As IDEGeoDataset
        Dim pEnv As IEnvelope
        Dim aoi_sp As IFeatureClass
        Dim pGeoDS As IGeoDataset
        Dim pSpatRef As ISpatialReference
        Dim pGPMsg As IGPMessage
        Dim DirRaster As String
        Dim pRasterDS As IRasterDataset2

        pRasterDS = Nothing

        Dim pRL As IRasterLayer = Nothing
        pRaster = Nothing
        Dim pDataset As IDataset = Nothing
        pEnv = Nothing
        pSpatRef = Nothing
        aoi_sp = Nothing

        Try
            'Need to redefine the arguments (May be time related)
            If pGPParams Is Nothing Then pGPParams = IGPFunction_ParameterInfo

            ' InternalValidate runs the framework's standard checks and returns one message per
            ' parameter, which the loop then refines by index with ReplaceError.
            pGPMsgs = pCGPUtil.InternalValidate(pGPParams, paramvalues, updateValues, True, envMgr)
            For iParam As Integer = 0 To pGPParams.Count - 1
                pParam = pGPParams.Element(iParam)
                pVariable = paramvalues.Element(iParam)
                ' Unpacking resolves variables passed from models to their underlying value before
                ' the checks below.
                pPortalLayer = pCGPUtil.UnpackGPValue(pVariable)
                'Get the Message associated with a parameter
                pGPMsg = pGPMsgs.GetMessage(iParam)

                ' Empty values get no custom checks and keep whatever message InternalValidate
                ' produced.
                If pPortalLayer.IsEmpty = False Then
                    Select Case iParam
                        Case 0
                            'This is additional checks on the aoi theme parameter
                            If pCGPUtil.Exists(pPortalLayer) = True Then
                                'Get the layer's feature class
                                DirRaster = pPortalLayer.GetAsText
                                ' A path containing the "\d_ArcIGDBWoTM\" segment is rewritten by
                                ' WorkspaceTypeResolver.RemoveTempWorkspaceFolder and written back
                                ' into the value, so decoding and later steps see the rewritten
                                ' path.
                                If DirRaster.Contains("\d_ArcIGDBWoTM\") = True Then
                                    DirRaster = WorkspaceTypeResolver.RemoveTempWorkspaceFolder(DirRaster)
                                    pPortalLayer.SetAsText(DirRaster)
                                End If
                                pCGPUtil.DecodeFeatureLayer(pPortalLayer, aoi_sp, Nothing)
                                pGeoDS = CType(aoi_sp, IGeoDataset)
                                pEnv = pGeoDS.Extent
                                pSpatRef = pGeoDS.SpatialReference
                            Else
                                ' When the layer does not exist yet, the value is read as a
                                ' dataset element instead; both branches leave pEnv and pSpatRef
                                ' set for case 1.
                                pDEGeodataset = CType(pPortalLayer, IDEGeoDataset)
                                pEnv = pDEGeodataset.Extent
                                pSpatRef = pDEGeodataset.SpatialReference
                            End If
                        Case 1
                            Dim stringNameError As String = String.Empty
                            Dim stringPathError As String = String.Empty
                            Dim stringFileError As String = String.Empty
                            Dim bFGDBOK As Boolean = False
                            Dim dsfullpath As String = pPortalLayer.GetAsText
                            ' The output path gets the same segment rewrite as the input before
                            ' its name is checked.
                            If dsfullpath.Contains("\d_ArcIGDBWoTM\") = True Then
                                dsfullpath = WorkspaceTypeResolver.RemoveTempWorkspaceFolder(dsfullpath)
                                Dim pgpmess As IGPMessage = pPortalLayer.SetAsText(dsfullpath)
                            End If
                            Dim bSkipNameCheck As Boolean = True
                            ' ETG_IsValidRasterName returns "OK" or an error text and can update
                            ' bFGDBOK and bSkipNameCheck through its ByRef arguments;
                            ' bSkipNameCheck starts True and is read again after the call.
                            Dim sErrMessage As String = TempRasterManager.ETG_IsValidRasterName(dsfullpath, stringNameError, stringPathError, stringFileError, bFGDBOK, bSkipNameCheck)
                            ' On a non-OK result: with bFGDBOK True, an error is raised only when
                            ' bSkipNameCheck has become False; with bFGDBOK False, the returned
                            ' text is appended to the display name. Both error paths leave the
                            ' loop, so any parameter after this one gets no custom check in that
                            ' pass.
                            If sErrMessage <> "OK" Then
                                If bFGDBOK = True Then
                                    If bSkipNameCheck <> True Then
                                        pGPMsgs.ReplaceError(iParam, 2, pParam.DisplayName & " is not valid, invalid file name. Special characters not permitted in a name.")
                                        Exit For
                                    End If
                                Else
                                    pGPMsgs.ReplaceError(iParam, 2, pParam.DisplayName & sErrMessage)
                                    Exit For
                                End If
                            End If
                            ' The output element is cloned, given the input's extent and spatial
                            ' reference and set to one band, then packed back into the parameter
                            ' so its description matches the input before Execute. If parameter 0
                            ' was empty, pEnv and pSpatRef are still Nothing here.
                            Dim pClone As IClone = CType(pPortalLayer, IClone)
                            pDEGeodataset = CType(pClone.Clone, IDEGeoDataset)
                            pDEGeodataset.Extent = pEnv
                            pDEGeodataset.SpatialReference = pSpatRef
                            Dim pRDS As IDERasterDataset = CType(pDEGeodataset, IDERasterDataset)
                            pRDS.BandCount = 1
                            Dim pDataElem As IDataElement = CType(pRDS, IDataElement)
                            Dim pOutGPVal As IGPValue = CType(pDataElem, IGPValue)
                            pCGPUtil.PackGPValue(pOutGPVal, pVariable)

                        Case 2
                            'This is validation for the min value param. Testing for Numeric
                            If IsNumeric(pPortalLayer.GetAsText) = False Then

                                pGPMsgs.ReplaceError(iParam, 2, pParam.Name & " should be a numeric value.")
                            End If

                    End Select
                End If
            Next

            Return pGPMsgs

        Catch ex As Exception
            ' Any exception is turned into one appended error message, so validation never throws
            ' to the framework.
            pGPMsgs.AddError(2, "An error occurred checking the geoprocessing parameters." & Err.Description & ". Check Source CodeValidate Code.")
            Return pGPMsgs
        End Try
    End Function
    ''' <summary>
    ''' Reads the three values in the order defined by ParameterInfo and stops early by adding an
    ''' error or ending the progressor; nothing is returned, results travel through message and the
    ''' written raster.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim pBFeatureClass As IFeatureClass = Nothing
        Dim pPathRaster As IRasterDataset2 = Nothing
        Try

            ' This local pGPParams hides the field, so Execute reads the incoming values, not the
            ' cached definitions.
            Dim pGPParams As IArray = paramvalues
            ArcGisHelpers.Operation_Time_Text()
            Dim pParam As IGPParameter = pGPParams.Element(0)
            pPortalLayer = pParam.Value
            'A Variable is sent if the tool is called from another tool (Batching uses constants, thus no unpack required)
            If TypeOf pPortalLayer Is IGPVariable Then pPortalLayer = pCGPUtil.UnpackGPValue(pPortalLayer)
            ' The decoded feature class in pBFeatureClass is the dataset handed to ETG_GPWeight.
            Call pCGPUtil.DecodeFeatureLayer(pPortalLayer, pBFeatureClass, Nothing)

            'Get Output Raster Name
            pParam = pGPParams.Element(1)
            pPortalLayer = pParam.Value
            If TypeOf pPortalLayer Is IGPVariable Then pPortalLayer = pCGPUtil.UnpackGPValue(pPortalLayer)
            Dim OutRasterName As String = pPortalLayer.GetAsText
            Dim pGPParam As IGeoProcessorSettings = envMgr
            ' An existing output is deleted with a warning only when OverwriteOutput is enabled in
            ' the environment; otherwise an error is added and nothing is written.
            If pCGPUtil.Exists(pPortalLayer) = True Then
                If pGPParam.OverwriteOutput = True Then
                    message.AddWarning(OutRasterName & " already exits. It will be overwritten.")
                    pCGPUtil.Delete(pPortalLayer)
                Else
                    message.AddError(2, OutRasterName & " already exits. Set or enable OverWrite in Geoprocessing Options.")
                    Exit Sub
                End If
            End If

            pParam = pGPParams.Element(2)
            pPortalLayer = pParam.Value
            'A Variable is sent if the tool is called from another tool (Batching uses constants, thus no unpack required)
            If TypeOf pPortalLayer Is IGPVariable Then pPortalLayer = pCGPUtil.UnpackGPValue(pPortalLayer)
            Dim dCost As Double
            ' CDbl converts using the current culture; if the text cannot be converted, the
            ' exception falls into the Catch and is reported as an error.
            dCost = CDbl(pPortalLayer.GetAsText)

            'Check Spatial Analyst
            Dim t1int As Integer = ((2 * LookupTables.SecondaryIndexes(5)) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9))
            If t1int <> 10 Then
                Call ArcGisHelpers.ETProgressor_End("No Valid ESRI Licences Available.")
                Exit Sub
            End If
            ' A second gate requires HasRequiredLicense to accept the level returned by
            ' GetLicenseLevel.
            If LookupTables2.HasRequiredLicense(LookupTables2.GetLicenseLevel()) <> True Then
                ArcGisHelpers.ETProgressor_End("No Valid ESRI Licences Available.")
                Exit Sub
            End If

            Dim Weight As String = "Cost"
            Dim logmessage As String = "FenlaNia Runtime"
            Dim MessagePush As String = IGPFunction_DisplayName
            ' A run entry is logged before processing, using the display name as the pushed
            ' message.
            Dim logstatus As Boolean = LogFile.ET_WriteLogEntry(logmessage, MessagePush, True)

            ' ETG_GPWeight builds the output from the input feature class, the output path, the
            ' cost value and the label "Cost"; a Nothing result is reported as an error, logged
            ' twice, and ends the run.
            pPathRaster = ModuleFlags.ETG_GPWeight(pBFeatureClass, OutRasterName, dCost, Weight)
            If pPathRaster Is Nothing Then
                message.AddError(2, "Error creating Cost Weighted Raster." & IGPFunction_DisplayName & Weight)
                logmessage = ArcGisHelpers.ET_GetVerString() & " Error creating Cost Weighted Raster." & Weight
                MessagePush = IGPFunction_DisplayName
                logstatus = LogFile.ET_WriteLogEntry(logmessage, MessagePush, True)
                logmessage = "Check for input dataset"
                MessagePush = "Unable to process dataset"
                logstatus = LogFile.ET_WriteLogEntry(logmessage, MessagePush, False)
                Exit Sub
            End If


            ' Pyramids are built through IRasterPyramid2 when the version text begins with "10"
            ' and through IRasterPyramid otherwise; each branch creates them only when Present is
            ' False, so an existing pyramid is left in place.
            If (Left(ArcGisHelpers.GetArcGisVersion(), 2) = "10") Then
                ' The implicit conversion requires the returned dataset to support this interface;
                ' if it does not, the failed cast is caught and reported like any other error.
                Dim pRasPyr2 As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2 = pPathRaster
                If pRasPyr2.Present = False Then
                    pRasPyr2.Create()
                End If
            Else
                Dim pRasPyr As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid = pPathRaster
                If pRasPyr.Present = False Then
                    pRasPyr.Create()
                End If
            End If

            logmessage = "Created Cost Weighted Raster"
            MessagePush = IGPFunction_DisplayName
            LogFile.ET_WriteLogEntry(logmessage, MessagePush, True)
            logmessage = "Check for input dataset"
            MessagePush = "Unable to process dataset"
            Dim logstatus2 As Boolean = LogFile.ET_WriteLogEntry(logmessage, MessagePush, False)

        Catch
            ' Any exception during execution, including failed casts or conversions, becomes a
            ' single error made of the display name and Err.Description.
            message.AddError(2, IGPFunction_DisplayName & " Error:" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a new instance, each with its own GPUtilities helper and no
    ''' cached parameter definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New ETS_GPEUCDirection()
    End Function
End Class
End Namespace
