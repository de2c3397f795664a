' Defines a geoprocessing tool that clips a raster by polygon features and writes the result to a
' new raster dataset. ParameterInfo declares three parameters in a fixed order: input raster,
' polygon layer and output raster. Validate and Execute both read values by those indices.
' Validate quotes paths with spaces, rejects unsupported pixel depths and checks the output name.
' It then carries the extent and spatial reference from the earlier inputs into a one-band output
' description. Execute opens the raster and the polygon feature class, handles overwriting, checks
' the license, runs ModuleFlags.ETS_ClipRasterDatasetWithPolygons and builds pyramids on the
' result.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.esriSystem 'for IArray
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile 'for raster workspace factory
Imports ESRI.ArcGIS.DataSourcesRaster 'for ImageStatisticsClass
Imports ESRI.ArcGIS.Display 'for IRasterRGBColor & Raster renderers
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Each instance keeps a GPUtilities helper, the cached parameter definitions and the value being
''' worked on; Validate and Execute both overwrite pRasterInput.
''' </summary>
Public Class IXLABEXClipRasterWithPolygons
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Holds whichever parameter value was unpacked last; it is reassigned for each parameter index
    ''' in both Validate and Execute.
    ''' </summary>
    Private pRasterInput As IGPValue
    ''' <summary>
    ''' Parameter definitions from ParameterInfo, filled lazily by Validate; Execute uses a local of
    ''' the same name that hides this field.
    ''' </summary>
    Private pParams As IArray
    Private pGP As ESRI.ArcGIS.Geoprocessing.IGPUtilities

    ''' <summary>
    ''' The utilities object is created once per tool instance and is used for unpacking, packing,
    ''' opening, existence checks and deletion.
    ''' </summary>
    Public Sub New()
        pGP = New GPUtilities()
    End Sub

    ''' <summary>
    ''' The getter defers to ArcGisHelpers; the setter ignores the assigned value, so background
    ''' capability cannot be changed from outside.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IXLABEXCanRunInBackground()
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "ETS Clip Raster with Polygons"
            '=========================================================================================================
            '>>>>Display name in the ArcToolbox window
        End Get
    End Property

    'This is the internal ArcObjects name for the tool. 
    Private ReadOnly Property _IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.GetFullName(8)
        End Get
    End Property

    Private ReadOnly Property _IGPFunction_helpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 560
        End Get
    End Property

    Private ReadOnly Property _IGPFunction_helpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file is looked up in the folder the application runs from, not in the
            ' tool's own folder.
            Return My.Application.Info.DirectoryPath & "\SAGETROSE.chm"
            '=========================================================================================================
            '>>>>Help File Path
        End Get
    End Property

    Private ReadOnly Property _IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "GPFunction.xml"
        End Get
    End Property

    Private ReadOnly Property _IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "IXLABEXClipRasterWithPolygons"
        End Get
    End Property

    Private ReadOnly Property _IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            '=========================================================================================================
            '>>>>Don't remme it which allow to run the new build dll file.
            Return Nothing
        End Get
    End Property

    Private Function _IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

    Private Function _IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is whatever LookupTables2.IXLABEXSetLicense reports; Execute checks a product
        ' license again before clipping.
        Return LookupTables2.IXLABEXSetLicense()
    End Function

    ''' <summary>
    ''' Builds new parameter objects on every call; the array order (0 raster, 1 polygons, 2 output)
    ''' is the index contract that Validate and Execute depend on.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamArray As ESRI.ArcGIS.esriSystem.IArray
                pParamArray = New ESRI.ArcGIS.esriSystem.Array
                '*** 0 ***********************************************
                ' Input Raster dataset
                Dim pParam As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                ' This second assignment replaces the first, so the parameter's declared type is a
                ' raster layer; Validate and Execute still accept a value whose type name is
                ' DERasterDatasetType.
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Raster"
                pParam.Enabled = True
                pParam.Name = "Input_Raster"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)
                '================================================
                '*** 1 ***********************************************
                ' Location shapefile; only take polygons from the first layer for now
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                Dim FCdom As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain
                FCdom = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomain
                ' The domain limits the layer parameter to polygon geometry, so point or line
                ' layers cannot be chosen.
                FCdom.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                pParam.Domain = FCdom
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Location Polygons (One or More Layers)"
                pParam.Name = "Locations"
                pParam.Enabled = True
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)
                '================================================
                '*** 2 ***********************************************
                ' Output Raster dataset
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Raster"
                pParam.Enabled = True
                pParam.Name = "Output_Raster"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)
                '================================================
                Return pParamArray
            Catch
                ' Any failure while building the definitions returns Nothing; Validate would then
                ' fail on pParams.Count and report the error through its own Catch.
                Return Nothing
            End Try
        End Get
    End Property

    Private Function _IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pMessages As IGPMessages = New GPMessages()
        Dim pExt As IEnvelope = Nothing
        Dim pProjCoord As ISpatialReference = Nothing
        Try
            ' The definitions are cached on first use. Execute keeps the run's values in a local
            ' variable.
            If (pParams Is Nothing) Then
                pParams = ParameterInfo
            End If
            ' InternalValidate runs the framework's standard checks first, so the messages array
            ' has one entry per parameter that the loop below can replace by index.
            pMessages = pGP.InternalValidate(pParams, paramvalues, updateValues, True, envMgr)

            Dim i As Integer
            ' Order matters: pExt and pProjCoord set at index 0 or 1 are read at index 2. If the
            ' polygon layer exists, its extent and spatial reference replace any earlier values.
            For i = 0 To pParams.Count - 1
                Dim pParameter As IGPParameter = pParams.Element(i)
                Dim pValue As IGPParameter = paramvalues.Element(i)
                pRasterInput = pGP.UnpackGPValue(pValue)
                Dim pMessage As IGPMessage = pMessages.GetMessage(i)

                ' Unset parameters are skipped, so an empty output at index 2 gets no name check
                ' and no packed description.
                If pRasterInput.IsEmpty Then Continue For

                If i = 0 Then
                    Dim sInpPath As String = pRasterInput.GetAsText
                    If pGP.Exists(pRasterInput) Then
                        ' Paths containing spaces are wrapped in double quotes and written back
                        ' into the value, so later text-based calls see the quoted form.
                        If sInpPath.Contains(" ") Then
                            sInpPath = WorkspaceTypeResolver.ETI_AddDoubleQuotes(sInpPath)
                            pRasterInput.SetAsText(sInpPath)
                        End If
                        Dim pRaster As IRaster = Nothing

                        ' The raster is opened according to the value's type name. A layer goes
                        ' through RasterOperations, and a dataset produces a full raster.
                        If pRasterInput.DataType.Name = "GPRasterLayerType" Then
                            Dim pLayer As IRasterLayer
                            pLayer = pGP.OpenDataset(pRasterInput)
                            pRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayer)
                        ElseIf pRasterInput.DataType.Name = "DERasterDatasetType" Then
                            Dim pRasDtset2 As IRasterDataset2
                            pRasDtset2 = pGP.OpenDataset(pRasterInput)
                            pRaster = pRasDtset2.CreateFullRaster
                        End If
                        Dim sPixelType As String
                        Dim iPixelDepth As Short
                        sPixelType = RasterOperations.ETG_GetPixelType(pRaster, iPixelDepth)
                        ' ETG_GetPixelType returns a depth of 99 for pixel types the raster API
                        ' cannot handle; only that case raises an error, and all other depths
                        ' pass.
                        If Not (iPixelDepth = 99) Then
                        Else
                            pMessages.ReplaceError(i, 2, pParameter.Name & ": Pixel type is not supported by the raster API (1,2, or 4 bits).")
                        End If
                    Else
                        Dim pInpDesc As IDEGeoDataset = pRasterInput 'DataElement from the input file, used to set output file properties
                        pExt = pInpDesc.Extent
                        pProjCoord = pInpDesc.SpatialReference
                    End If
                End If
                If i = 1 Then
                    If Not pGP.Exists(pRasterInput) Then
                    Else
                        Dim sInpPath As String = pRasterInput.GetAsText
                        If sInpPath.Contains(" ") Then
                            sInpPath = WorkspaceTypeResolver.ETI_AddDoubleQuotes(sInpPath)
                            pRasterInput.SetAsText(sInpPath)
                        End If
                        Dim pPFeatureCls As IFeatureClass = Nothing
                        ' DecodeFeatureLayer resolves the layer value to its feature class; the
                        ' class is read as IGeoDataset to obtain its extent and spatial reference.
                        pGP.DecodeFeatureLayer(pRasterInput, pPFeatureCls, Nothing)
                        Dim pGeoData As IGeoDataset = pPFeatureCls 'DataElement from the input file, used to set output file properties
                        pExt = pGeoData.Extent
                        pProjCoord = pGeoData.SpatialReference
                    End If
                End If

                If i = 2 Then
                    'set option
                    Dim sOutAsText As String = String.Empty
                    Dim sFolder As String = String.Empty
                    Dim sName As String = String.Empty
                    Dim bNotStrictMode As Boolean = False
                    Dim bIsValidWksName As Boolean = False
                    Dim sOutCls As String = pRasterInput.GetAsText
                    If sOutCls.Contains(" ") Then
                        sOutCls = WorkspaceTypeResolver.ETI_AddDoubleQuotes(sOutCls)
                        pRasterInput.SetAsText(sOutCls)
                    End If
                    Dim sErr As String
                    ' Non-strict mode is requested so that an output raster that does not exist
                    ' yet can still pass validation.
                    bNotStrictMode = True
                    sErr = TempRasterManager.ETG_IsValidRasterName(sOutCls, sOutAsText, sFolder, sName, bIsValidWksName, bNotStrictMode)
                    ' When the name is not valid, a valid workspace passes silently if the flag is
                    ' still True after the call. A strict result gives a "can not be found" error,
                    ' and an invalid workspace appends the returned text. Either error stops the
                    ' loop before the output is packed.
                    If Not (sErr = ETG_VALID_RASTER) Then
                        If bIsValidWksName = True Then
                            If bNotStrictMode = True Then
                            Else
                                pMessages.ReplaceError(i, 2, pParameter.DisplayName & " can not be found.")
                                Exit For
                            End If
                        Else
                            pMessages.ReplaceError(i, 2, pParameter.DisplayName & sErr)
                            Exit For
                        End If
                    End If

                    'make sure we propagate various properties automatically in the tool
                    Dim cloneObj As IClone
                    ' The output value is cloned so the description is edited on a copy; the copy
                    ' gets the carried extent and spatial reference and one band, and is packed
                    ' back into the output parameter.
                    cloneObj = pRasterInput
                    Dim pDEGeo As IDEGeoDataset
                    pDEGeo = cloneObj.Clone
                    pDEGeo.Extent = pExt
                    pDEGeo.SpatialReference = pProjCoord
                    Dim pRasterDesc As IDERasterDataset = pDEGeo
                    pRasterDesc.BandCount = 1
                    'Cast to gp value and assign properties to output:
                    Dim pDataElem As IDataElement = pRasterDesc
                    Dim pOutGpVal As IGPValue = pDataElem
                    pGP.PackGPValue(pOutGpVal, pValue)
                End If
            Next
            Return pMessages
        Catch
            ' Any exception adds one general error and returns; parameters after the failing index
            ' are not checked.
            pMessages.AddError(2, "Error processing: " & Err.Description & ".")
            Return pMessages
        End Try
    End Function

    Private Sub _IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInputPolyFCls As IFeatureClass = Nothing
        Dim pOutputRasterDataset As IRasterDataset2
        Dim pGPParam As IGPParameter
        Dim pInpRasDtset2 As IRasterDataset2
        Dim pInputRasterLayer As IRasterLayer = Nothing
        pInpRasDtset2 = Nothing
        Try
            ' Reads the values passed to this run, not the cached definitions; indices 0, 1 and 2
            ' must match the order in ParameterInfo.
            Dim pParams As IArray = paramvalues
            Call ArcGisHelpers.IXLABEXInitialize()
            '***********************************************************************
            ' Part one, to get the raster dataset to be clipped
            '***********************************************************************
            pGPParam = pParams.Element(0)
            pRasterInput = pGPParam.Value
            ' Values bound to model variables are unpacked to their underlying value before the
            ' type name is checked.
            If (TypeOf pRasterInput Is IGPVariable) Then
                pRasterInput = pGP.UnpackGPValue(pRasterInput)
            End If
            ' A raster layer is converted to its dataset. A dataset value is opened directly, and
            ' any other type ends the run with an error.
            If (pRasterInput.DataType.Name = "GPRasterLayerType") Then
                pInputRasterLayer = pGP.OpenDataset(pRasterInput)
                pInpRasDtset2 = RasterOperations.ETG_RasterDatasetFromLayer(pInputRasterLayer)
            ElseIf pRasterInput.DataType.Name = "DERasterDatasetType" Then
                pInpRasDtset2 = pGP.OpenDataset(pRasterInput)
            Else
                message.AddError(2, pGPParam.Name & " input have correct data type, must be Raster Layer or Dataset.")
                Exit Sub
            End If
            'set the second parameter on the tool
            pGPParam = pParams.Element(1)
            pRasterInput = pGPParam.Value

            If (TypeOf pRasterInput Is IGPVariable) Then
                pRasterInput = pGP.UnpackGPValue(pRasterInput)
            End If
            Dim pQF As IQueryFilter = Nothing
            ' DecodeFeatureLayer fills both the feature class and a query filter through its
            ' arguments; the feature class is what gets clipped against.
            pGP.DecodeFeatureLayer(pRasterInput, pInputPolyFCls, pQF)

            '***********************************************************************
            ' Part three, to setup the parameter 
            '***********************************************************************
            ' Get output name
            pGPParam = pParams.Element(2)
            pRasterInput = pGPParam.Value
            If (TypeOf pRasterInput Is IGPVariable) Then
                pRasterInput = pGP.UnpackGPValue(pRasterInput)
            End If
            Dim sOutRasDsName As String = pRasterInput.GetAsText
            ' Overwrite?
            Dim pGPutilities As IGeoProcessorSettings = envMgr
            ' If the output already exists, it is deleted with a warning when overwriting is on;
            ' otherwise the run stops with an error before any clipping.
            If pGP.Exists(pRasterInput) Then
                If (pGPutilities.OverwriteOutput) Then
                    message.AddWarning(sOutRasDsName & " exists! Overwriting.")
                    pGP.Delete(pRasterInput)
                Else
                    message.AddError(2, sOutRasDsName & " exists!")
                    Exit Sub
                End If
            End If
            pGPParam = pParams.Element(2)
            pRasterInput = pGPParam.Value
            If (TypeOf pRasterInput Is IGPVariable) Then
                pRasterInput = pGP.UnpackGPValue(pRasterInput)
            End If
            Dim sOutput As String = pRasterInput.GetAsText
            '***********************************************************************
            'Start to Run the function
            '***********************************************************************
            If (LookupTables2.CheckLicense(LookupTables2.GetProductCode()) <> True) Then
                Call ArcGisHelpers.SendErrWarningMsg("License is not available.")
                Exit Sub
            End If
            'Use the Raster Clip tool
            Dim op As String
            ' The "#" text is passed to the clip routine as-is and is appended to the log entry if
            ' the clip fails.
            op = "#"
            Call LogFile.ET_WriteLogEntry("Before run ", DisplayName, True)
            ' The clip routine returns Nothing when no output dataset is produced, and that result
            ' is reported as an error.
            pOutputRasterDataset = ModuleFlags.ETS_ClipRasterDatasetWithPolygons(pInputPolyFCls, pInpRasDtset2, sOutRasDsName, op)
            If IsNothing(pOutputRasterDataset) Then
                message.AddError(2, "Output raster dataset exists, could be bad input - " & DisplayName)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "Clipping produced no output file" & op, DisplayName, True)
                Call LogFile.ET_WriteLogEntry("Exit with an error flag", "FenlaNia", False)
                Exit Sub
            Else
                ' The first two characters of the version string choose the pyramid interface:
                ' IRasterPyramid2 for "64", IRasterPyramid otherwise. In both cases pyramids are
                ' built only when none are present.
                If (Left(ArcGisHelpers.FenlaNia_GetVerString(), 2) = "64") Then
                    Dim pRasterPyramid As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2 = pOutputRasterDataset
                    If Not pRasterPyramid.Present Then
                        ' Not pyramided
                        pRasterPyramid.Create()
                    End If
                Else
                    Dim pRasterPyramid As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid = pOutputRasterDataset
                    If Not pRasterPyramid.Present Then
                        ' Not pyramided
                        pRasterPyramid.Create()
                    End If
                End If
            End If
            Call LogFile.ET_WriteLogEntry("Raster dataset clipping", DisplayName, True)
            Call LogFile.ET_WriteLogEntry("Exit with an error flag", "FenlaNia", False)

        Catch
            ' Any exception in the run is reported as one error with its description; no partial
            ' output is deleted here.
            message.AddError(2, DisplayName & ": Error processing by code -> " & Err.Description)

        End Try
    End Sub
    ''' <summary>
    ''' Shared factory returning a new tool instance, each with its own utilities object and
    ''' unfilled parameter cache.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXClipRasterWithPolygons()
    End Function
End Class
End Namespace
