' Provides a geoprocessing tool that takes one raster input and writes a flow-direction raster
' computed by ModuleFlags2.CalculateFlowDirection. The framework reads ParameterInfo for the two
' parameters, calls Validate as values change, then calls Execute with the values in the same
' order: index 0 is the input raster or raster layer and index 1 is the output dataset. Validate
' checks the input's pixel type and the output name, and it copies the input's extent and spatial
' reference onto the output description. Execute reopens the input, handles an existing output
' according to the overwrite setting, runs the calculation, builds pyramids and writes log
' entries. A single GPUtilities object created in the constructor serves both methods.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataManagementTools
Imports System.Runtime.InteropServices

Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implements IGPFunction for the tool itself and IGPToolBackground so the framework can ask
''' whether it may run in the background; instances come from the shared IXLABEXTool factory at the
''' end.
''' </summary>
Public Class IXLABEXFlowDirectionDinf
   Implements IGPFunction
   Implements IGPToolBackground

   ''' <summary>
   ''' Holds the last unpacked parameter value. Validate and Execute both overwrite it before use,
   ''' so it carries no meaning between calls.
   ''' </summary>
   Private gpValue As IGPValue
   ''' <summary>
   ''' Parameter definitions built from ParameterInfo on the first Validate and reused afterwards;
   ''' Execute declares its own local of the same name and does not read this field.
   ''' </summary>
   Private parameters As IArray
   Private gpUtilities As GPUtilities


   Public Sub New()
      ' One utilities object for the instance, used for unpacking, opening, existence checks,
      ' deleting and packing parameter values.
      gpUtilities = New GPUtilitiesClass
   End Sub

   Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
      Get
         ' Reports background support only when ArcGisHelpers.IsSurfaceLicensed returns True; the
         ' setter discards any value, so the answer cannot be changed from outside.
         Return ArcGisHelpers.IsSurfaceLicensed()
      End Get
      Set(ByVal value As Boolean)
      End Set
   End Property

   Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
      Get
         Return EmbeddedResources.GetString(42951)
      End Get
   End Property

   Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
      Get
         Return DirectCast(NameFactory.CreateFunctionName(83), ESRI.ArcGIS.esriSystem.IName)
      End Get
   End Property

   Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
      Get
         Return 1030
      End Get
   End Property

   Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
      Get
         Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
      End Get
   End Property

   Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
      Get
         Return EmbeddedResources.GetString(54664)
      End Get
   End Property

   Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
      Get
         Return EmbeddedResources.GetString(43850)
      End Get
   End Property

   Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
      Get
         Return Nothing
      End Get
   End Property

   Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
      Return Nothing
   End Function

   Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
      ' Availability is tied to LookupTables2.IsSpatialAnalystLicensed; Execute separately
      ' licenses and checks out the extension before computing.
      Return LookupTables2.IsSpatialAnalystLicensed()
   End Function

   Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
      Get
         ' Order matters: Validate and Execute read parameter values by position, with index 0 as
         ' input and index 1 as output, matching the order of the Add calls below.
         Try
            Dim [paramArray] As IArray = New ArrayClass()

            Dim param As IGPParameterEdit = New GPParameterClass()
            param.DataType = New DERasterDatasetType()
            param.DataType = New GPRasterLayerType()
            param.Value = New DERasterDataset()
            param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
            param.DisplayName = EmbeddedResources.GetString(53671)
            param.Enabled = True
            param.Name = EmbeddedResources.GetString(51888)
            param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
            [paramArray].Add(param)

            param = New GPParameterClass()
            param.DataType = New DERasterDatasetType()
            param.Value = New DERasterDataset()
            ' The output parameter is a raster dataset description whose extent, spatial reference
            ' and band count Validate fills in from the input.
            param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
            param.DisplayName = EmbeddedResources.GetString(51194)
            param.Enabled = True
            param.Name = EmbeddedResources.GetString(51221)
            param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
            [paramArray].Add(param)

            Return [paramArray]

         Catch
            ' Any failure while building the definitions yields Nothing instead of a partial
            ' array.
            Return Nothing
         End Try

      End Get
   End Property


   Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, _
       ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

      Dim returnMessages As IGPMessages = New GPMessagesClass
      Try
         ' The parameter definitions are built once and cached here.
         If parameters Is Nothing Then parameters = IGPFunction_ParameterInfo
         ' Framework validation runs first and yields one message per parameter; the loop below
         ' then adds tool-specific checks by replacing the message at the same index i.
         returnMessages = DirectCast(gpUtilities, IGPUtilities).InternalValidate(parameters, paramvalues, updateValues, True, envMgr)

         Dim i As Integer
         For i = 0 To parameters.Count - 1

            Dim gpParam As IGPParameter = DirectCast(parameters.Element(i), IGPParameter)
            Dim dataParam As IGPParameter = DirectCast(paramvalues.Element(i), IGPParameter)

            gpValue = DirectCast(gpUtilities, IGPUtilities).UnpackGPValue(dataParam)
            ' These locals have no initializer, so in VB they keep their values across loop
            ' iterations: the envelope and spatial reference found for the input at i = 0 are
            ' still set when i = 1 copies them onto the output. If the input is empty, they stay
            ' Nothing.
            Dim envelope As IEnvelope
            Dim spatialReference As ISpatialReference
            Dim inDEGeo As IDEGeoDataset
            Dim tmpRaster As IRaster
            Dim pixelType As Short

            Dim inputFC As IFeatureClass = Nothing

            Dim repGPMsg As IGPMessage

            repGPMsg = returnMessages.GetMessage(i)
            ' Empty values are skipped, which leaves the framework's message for that parameter
            ' unchanged.
            If Not gpValue.IsEmpty() Then

               Select Case i
                  Case 0
                     Dim ds As String = gpValue.GetAsText
                     If DirectCast(gpUtilities, IGPUtilities).Exists(gpValue) Then
                        ' Paths containing the resource marker text are rewritten by
                        ' WorkspaceTypeResolver.ProcessPath and written back into the value before
                        ' the dataset is opened.
                        If ds.Contains(EmbeddedResources.GetString(49799)) Then
                           ds = WorkspaceTypeResolver.ProcessPath(ds)
                           repGPMsg = gpValue.SetAsText(ds)
                        End If

                        Dim inLayer As IRasterLayer
                        Dim inRasterDS As IRasterDataset2

                        ' The value's data type name decides how an IRaster is obtained: through
                        ' the layer for one type name, or as a full raster from the dataset for
                        ' the other.
                        Select Case gpValue.DataType.Name
                           Case EmbeddedResources.GetString(51975)
                              inLayer = DirectCast(DirectCast(gpUtilities, IGPUtilities).OpenDataset(gpValue), IRasterLayer)
                              tmpRaster = RasterOperations.ETG_OpenRasterFromLayer(inLayer)

                           Case EmbeddedResources.GetString(52002)
                              inRasterDS = DirectCast(DirectCast(gpUtilities, IGPUtilities).OpenDataset(gpValue), IRasterDataset2)
                              tmpRaster = inRasterDS.CreateFullRaster()

                        End Select
                        Dim inGeo As IGeoDataset

                        inGeo = DirectCast(tmpRaster, IGeoDataset)
                        envelope = inGeo.Extent
                        spatialReference = inGeo.SpatialReference
                        Dim pType As String = RasterOperations.ETG_GetPixelType(tmpRaster, pixelType)
                        ' Pixel type codes up to 4 and the code 99 pass. For example, 3 or 99 is
                        ' accepted, while 5 replaces the parameter's message with an error.
                        If Not (pixelType <= 4 Or pixelType = 99) Then
                           returnMessages.ReplaceError(i, 2, gpParam.Name & EmbeddedResources.GetString(53704))
                        End If
                     Else
                        ' When the input does not exist, its extent and spatial reference are read
                        ' from the data element description instead of an opened raster.
                        inDEGeo = DirectCast(gpValue, IDEGeoDataset)
                        envelope = inDEGeo.Extent
                        spatialReference = inDEGeo.SpatialReference

                    End If

                  Case 1
                     Dim outputPath As String = String.Empty
                     Dim outputDir As String = String.Empty
                     Dim outputName As String = String.Empty
                     Dim writeToFolder As Boolean = False
                     Dim outputRaster As String = gpValue.GetAsText
                     ' The output path gets the same marker rewrite as the input, and the new text
                     ' is set back on the value.
                     If outputRaster.Contains(EmbeddedResources.GetString(49799)) Then
                        outputRaster = WorkspaceTypeResolver.ProcessPath(outputRaster)
                        gpValue.SetAsText(outputRaster)
                     End If
                     Dim ignoreCase As Boolean = True
                     ' Any return value other than the resource string compared below is treated
                     ' as failure text.
                     Dim rasterName As String = TempRasterManager.ETG_IsValidRasterName(outputRaster, outputPath, outputDir, outputName, writeToFolder, ignoreCase)
                     If Not rasterName = EmbeddedResources.GetString(51280) Then
                        ' For folder output, the message becomes an error only when ignoreCase is
                        ' False after the check; other targets get the returned text as the error.
                        ' Both cases return at once, so the output description is not updated.
                        If writeToFolder Then
                           If Not ignoreCase Then
                              returnMessages.ReplaceError(i, 2, gpParam.DisplayName & EmbeddedResources.GetString(51285))
                              Return returnMessages
                           End If
                        Else
                           returnMessages.ReplaceError(i, 2, gpParam.DisplayName & rasterName)
                           Return returnMessages
                        End If
                     End If

                     Dim clData As IClone
                     clData = DirectCast(gpValue, IClone)

                     ' Replace Extent
                     Dim outDEDs As IDEGeoDataset
                     ' The output value is cloned and given the input's extent, its spatial
                     ' reference and a band count of 1. It is then packed back into the parameter,
                     ' so the framework sees the output's expected shape before Execute runs.
                     outDEDs = DirectCast(clData.Clone, IDEGeoDataset)
                     outDEDs.Extent = envelope
                     outDEDs.SpatialReference = spatialReference

                     Dim tmpDERaster2 As IDERasterDataset = DirectCast(outDEDs, IDERasterDataset)
                     tmpDERaster2.BandCount = 1

                     Dim tmpDE As IDataElement = DirectCast(tmpDERaster2, IDataElement)
                     Dim tmpGPValue As IGPValue = DirectCast(tmpDE, ESRI.ArcGIS.Geodatabase.IGPValue)
                     DirectCast(gpUtilities, IGPUtilities).PackGPValue(tmpGPValue, dataParam)
               End Select

            End If

         Next i

         Return returnMessages

      Catch
         ' Any exception during validation becomes a single error built around Err.Description
         ' instead of propagating to the framework.
         returnMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
         Return returnMessages
      End Try

   End Function

   Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
       ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) _
       Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

      Try

         ' From here on a local holds the run's values, so the field keeps the definitions
         ' that Validate uses.
         Dim parameters As IArray = paramvalues

         ' Spatial Analyst licensing is requested before any data is opened.
         ArcGisHelpers.ETG_LicenseSpatialAnalyst()

         Dim gpParam As IGPParameter

         Dim tmpRasterDS As IRasterDataset2 = Nothing
         Dim tmpLayer As IRasterLayer
         Dim outrasterName As String
         Dim overWrite As Boolean

         'Retrieve the first parameter.
         gpParam = parameters.Element(0)

         ' Set the data element.
         gpValue = gpParam.Value

         ' Values supplied through a variable are unpacked to the underlying value before their
         ' type is examined.
         If TypeOf gpValue Is IGPVariable Then
            gpValue = DirectCast(gpUtilities, IGPUtilities).UnpackGPValue(gpValue)
         End If
         ' A raster layer is resolved to its dataset and a raster dataset is opened directly; any
         ' other type ends the run with an error.
         If gpValue.DataType.Name = EmbeddedResources.GetString(51975) Then
            tmpLayer = DirectCast(DirectCast(gpUtilities, IGPUtilities).OpenDataset(gpValue), IRasterLayer)
            tmpRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(tmpLayer)

         ElseIf gpValue.DataType.Name = EmbeddedResources.GetString(52002) Then
            tmpRasterDS = DirectCast(DirectCast(gpUtilities, IGPUtilities).OpenDataset(gpValue), IRasterDataset2)

         Else
            message.AddError(2, gpParam.Name & EmbeddedResources.GetString(50284))
            Exit Sub
         End If

         ' Set a reference to the output raster dataset.
         gpParam = parameters.Element(1)

         ' Set the data element.
         gpValue = gpParam.Value
         If TypeOf gpValue Is IGPVariable Then
            gpValue = DirectCast(gpUtilities, IGPUtilities).UnpackGPValue(gpValue)
         End If
         outrasterName = gpValue.GetAsText
         Dim gpRastFact As IGeoProcessorSettings
         ' The environment manager is read through IGeoProcessorSettings to obtain the overwrite
         ' setting.
         gpRastFact = DirectCast(envMgr, IGeoProcessorSettings)

         ' An existing output is deleted with a warning when overwriting is allowed; otherwise the
         ' run stops with an error before anything is computed.
         If DirectCast(gpUtilities, IGPUtilities).Exists(gpValue) Then
            overWrite = gpRastFact.OverwriteOutput
            If overWrite Then
               message.AddWarning(outrasterName & EmbeddedResources.GetString(50343))
               DirectCast(gpUtilities, IGPUtilities).Delete(gpValue)
            Else
               message.AddError(2, outrasterName & EmbeddedResources.GetString(50406))
               Exit Sub
            End If
         End If


         ' Unless twice entry 5 plus entries 2 and 9 of LookupTables.SecondaryIndexes sum to 10, a
         ' message is shown and nothing is computed.
         If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
            Dim msgShown As Boolean = ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
            Exit Sub

         Else
            ' The extension must also be checked out; a failed checkout shows the same message and
            ' returns.
            If Not LookupTables2.CheckOutExtension(LookupTables2.GetSpatialAnalystExtension()) Then
               ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
               Exit Sub
            End If

            Dim inFEL As String

            Dim readOK As Boolean
            Dim writeOK As Boolean

            Dim rasterResult As IRasterDataset2
            Dim ok1 As String
            Dim success As Boolean
            Dim descr1 As String
            Dim rasterPyr As IRasterPyramid2
            Dim rasterPyr2 As IRasterPyramid

            ok1 = EmbeddedResources.GetString(50592)
            inFEL = EmbeddedResources.GetString(50647)
            descr1 = IGPFunction_DisplayName
            success = True
            ' A log entry is written before the calculation starts.
            writeOK = LogFile.ET_WriteLogEntry(inFEL, descr1, success)
            ' ok1 goes in holding a resource text, and its value is appended to the error below
            ' when no dataset comes back.
            rasterResult = ModuleFlags2.CalculateFlowDirection(tmpRasterDS, outrasterName, ok1)

            ' On failure, the error goes to the tool messages and two log entries follow; the
            ' second is written with success False, matching the closing pair on the success path.
            If rasterResult Is Nothing Then
               message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & ok1)
               descr1 = ArcGisHelpers.ET_GetVerString() + EmbeddedResources.GetString(50695) + ok1
               inFEL = IGPFunction_DisplayName
               success = True
               readOK = LogFile.ET_WriteLogEntry(descr1, inFEL, success)
               descr1 = EmbeddedResources.GetString(50712)
               inFEL = EmbeddedResources.GetString(3394)
               success = False
               readOK = LogFile.ET_WriteLogEntry(descr1, inFEL, success)
               Exit Sub
            End If

            ' The first two characters of the platform version string decide which pyramid
            ' interface is used; either way, pyramids are built only when they are not already
            ' present.
            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then
               rasterPyr = DirectCast(rasterResult, IRasterPyramid2)
               If Not rasterPyr.Present Then rasterPyr.Create()

            Else
               rasterPyr2 = DirectCast(rasterResult, IRasterPyramid)
               If Not rasterPyr2.Present Then rasterPyr2.Create()

            End If

            ' Two closing log entries mark completion, and the second matches the one written on
            ' the failure path.
            descr1 = EmbeddedResources.GetString(50781)
            inFEL = IGPFunction_DisplayName
            success = True
            readOK = LogFile.ET_WriteLogEntry(descr1, inFEL, success)
            descr1 = EmbeddedResources.GetString(50712)
            inFEL = EmbeddedResources.GetString(3394)
            success = False
            readOK = LogFile.ET_WriteLogEntry(descr1, inFEL, success)
         End If

      Catch ex As Exception
         ' Any exception is reported as an error carrying the display name and Err.Description,
         ' and the tool does not rethrow it.
         message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
      End Try

   End Sub


    ''' <summary>
    ''' Factory returning a fresh tool instance, each with its own GPUtilities object and its own
    ''' cached definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFlowDirectionDinf()
    End Function
End Class
End Namespace
