' Defines a geoprocessing tool that builds a viewshed raster from point features and an elevation
' raster, using an offset field, an offset distance and optional z-factor, refraction and radius
' settings. ParameterInfo declares nine parameters in a fixed order, and both Validate and Execute
' read them by index, so all three must stay in step. Validate runs while values are edited: it
' reads the extent and spatial reference of the input raster and stamps them onto the single-band
' output raster description. Execute unpacks each value, applies defaults, checks licensing, hands
' the work to ModuleFlags.ETS_ViewshedMaker and then builds pyramids on the result.
#Region "Imports"

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.esriSystem
Imports System.Math
Imports ESRI.ArcGIS.AnalysisTools
Imports RasterTools


#End Region

Namespace FenlaNia
Public Class IXLABEXViewshed
  Implements IGPFunction, IGPToolBackground
#Region "Class Constructors"

  ''' <summary>
  ''' The utilities object is created once per instance and shared by Validate and Execute for
  ''' unpacking, existence checks, opening and deleting datasets.
  ''' </summary>
  Public Sub New()
    pGPUtilities = New GPUtilitiesClass
  End Sub

#End Region

#Region "Class GP Function Implementation Properties and Methods"
  ''' <summary>
  ''' Scratch slot reused by Validate and Execute for whichever parameter value is currently being
  ''' read, so its content only means something inside one loop step.
  ''' </summary>
  Private pGPValue As IGPValue
  ''' <summary>
  ''' Cached parameter definitions, filled lazily by the first Validate call and reused by later
  ''' ones.
  ''' </summary>
  Private pParameters As IArray
  Private pGPUtilities As IGPUtilities

  Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
    Get
      ' The setter below discards the assigned value, so the answer always comes from
      ' ArcGisHelpers.CanRunInBackgroundInternal.
      Return ArcGisHelpers.CanRunInBackgroundInternal()
    End Get
    Set(value As Boolean)
    End Set
  End Property

  Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
    Get
      Return EmbeddedResources.GetString(32709)
    End Get
  End Property
  Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
    Get
      Return NameFactory.GetFullName(55)
    End Get
  End Property
  Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
    Get
      Return 760
    End Get
  End Property
  Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
    Get
      ' The help file path is the application directory followed by a relative name from the
      ' embedded resources.
      Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
    End Get
  End Property
  Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
    Get
      Return EmbeddedResources.GetString(63501)
    End Get
  End Property
  Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
    Get
      Return EmbeddedResources.GetString(15050)
    End Get
  End Property
  Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
    Get
      ' Returning Nothing leaves the framework to show its standard parameter dialog.
      Return Nothing
    End Get
  End Property
  Private Function GetRenderer(pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
    Return Nothing
  End Function
  Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
    ' Licensing is decided entirely by LookupTables2.IsSurfaceLicensed.
    Return LookupTables2.IsSurfaceLicensed()
  End Function
  Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
    Get
      ' This UID is assigned to the offset field parameter as its custom control, so its value
      ' must be set before that parameter is built.
      Dim myDateUID As UID = New UIDClass

      ' Any exception while building the definitions makes the property return Nothing instead of
      ' a partial array.
      Try
        myDateUID.Value = EmbeddedResources.GetString(52145)

        ' Setup parameter varibles
        Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.Array
        ' The same variable is pointed at a fresh GPParameterClass before each parameter, so each
        ' array entry is a separate object.
        Dim param As IGPParameterEdit = New GPParameterClass
        Dim FCDomain As IGPFeatureClassDomain

        ' First parameter
        '   Point features  INPUT
        FCDomain = New GPFeatureClassDomainClass
        ' Only point geometry is accepted for the input features.
        FCDomain.AddType(esriGeometryType.esriGeometryPoint)
        param.DataType = New GPFeatureLayerTypeClass
        param.Domain = FCDomain
        param.Value = New GPFeatureLayerClass
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(50849)
        param.Name = EmbeddedResources.GetString(50876)
        param.Enabled = True
        param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(param)

        ' Second parameter
        '   BAREDEM  INPUT
        param = New GPParameterClass
        param.DataType = New DERasterDatasetTypeClass
        ' This assignment replaces the one above, so the data type this parameter ends up with is
        ' the raster layer type, while its default value stays a raster dataset element.
        param.DataType = New GPRasterLayerTypeClass
        param.Value = New DERasterDatasetClass
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(51863)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(51888)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(param)

        ' Third parameter
        '   DEMVIEW  OUTPUT
        param = New GPParameterClass
        param.DataType = New DERasterDatasetTypeClass
        param.Value = New DERasterDatasetClass
        ' The output is described as a raster dataset element; Validate later fills in its extent,
        ' spatial reference and band count.
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        param.DisplayName = EmbeddedResources.GetString(51194)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(51221)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(param)

        ' Fourth parameter  OFFSET FIELD
        param = New GPParameterClass
        param.DataType = New FieldTypeClass

        Dim fTypeD As IGPFieldDomain
        fTypeD = New GPFieldDomainClass
        ' The domain limits the offset field to the four numeric field types listed here.
        fTypeD.AddType(esriFieldType.esriFieldTypeSmallInteger)
        fTypeD.AddType(esriFieldType.esriFieldTypeInteger)
        fTypeD.AddType(esriFieldType.esriFieldTypeSingle)
        fTypeD.AddType(esriFieldType.esriFieldTypeDouble)

        param.Domain = fTypeD
        param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(63538)
        param.Enabled = True
        ' The dependency on the first parameter's name makes the field list come from the chosen
        ' point layer.
        param.AddDependency(EmbeddedResources.GetString(50876))
        param.Name = EmbeddedResources.GetString(63581)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        param.ControlCLSID = myDateUID
        [paramArray].Add(param)

        ' Fifth parameter  OFFSET DISTANCE
        param = New GPParameterClass()
        param.DataType = New GPDoubleTypeClass()
        param.Value = New GPDoubleClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(63624)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(63651)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(param)

        ' Sixth parameter  ADD Z_FACTOR
        param = New GPParameterClass()
        param.DataType = New GPBooleanTypeClass()
        param.Value = New GPBooleanClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(63678)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(63717)
        ' This and the following three parameters are optional; Execute substitutes a default or
        ' zero when they are left empty.
        param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(param)

        ' Seventh parameter  Z_FACTOR 
        param = New GPParameterClass()
        param.DataType = New GPDoubleTypeClass()
        param.Value = New GPDoubleClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(63756)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(63799)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(param)

        ' Eigth parameter  REFRACTION FACTOR
        param = New GPParameterClass()
        param.DataType = New GPDoubleTypeClass()
        param.Value = New GPDoubleClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(63842)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(63887)
        param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(param)

        ' Ninth parameter  VIEW RADIUS
        param = New GPParameterClass
        param.DataType = New GPDoubleTypeClass()
        param.Value = New GPDoubleClass()
        param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        param.DisplayName = EmbeddedResources.GetString(57629)
        param.Enabled = True
        param.Name = EmbeddedResources.GetString(57660)
        ' The view radius is optional; Execute treats any non-numeric text, including empty, as
        ' 0.0.
        param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(param)

        Return [paramArray]
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property
  Private Function Validate(paramvalues As IArray, updateValues As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
    Dim pFeatureClass As IFeatureClass = Nothing
    Dim idx As Integer

    Dim gpMsgs As IGPMessages = New GPMessagesClass
    Dim updatedParam As IGPParameter
    Dim DataElement As String = String.Empty
    Dim pDEGeoDataset As IDEGeoDataset

    Dim pRasterDataset As IRasterDataset2 = Nothing
    Dim pInputDynamicRaster As IRasterLayer = Nothing
    Dim pInputBareDemRaster As IRaster = Nothing

    Dim pDataElement As IDataElement = Nothing

    Dim pExt As IEnvelope = Nothing
    Dim outputSR As ISpatialReference = Nothing
    Dim pPixelTypeByte As Short

    Try
      ' ParameterInfo is only built here when nothing is cached yet.
      If pParameters Is Nothing Then pParameters = Me.ParameterInfo
      ' InternalValidate runs the standard checks and returns one message per parameter, and the
      ' ReplaceError calls below overwrite the message at the same index.
      gpMsgs = pGPUtilities.InternalValidate(Me.pParameters, paramvalues, updateValues, True, envMgr)

      ' The loop relies on index 1 being visited before index 2, because the extent and spatial
      ' reference read from the input raster are what get copied onto the output description.
      For idx = 0 To Me.pParameters.Count - 1
        updatedParam = pParameters.Element(idx)
        pGPValue = pGPUtilities.UnpackGPValue(paramvalues.Element(idx))
        Dim anMsg As IGPMessage

        anMsg = gpMsgs.GetMessage(idx)
        ' Empty values are skipped, so optional parameters left blank get only the standard
        ' checks.
        If Not pGPValue.IsEmpty Then
          If idx = 0 Then
            If pGPUtilities.Exists(pGPValue) Then
              Dim strGPText As String = pGPValue.GetAsText
              ' Text containing the marker from resource 49799 is rewritten through
              ' ET_RemoveAllSolidusSettings and stored back into the value.
              If strGPText.Contains(EmbeddedResources.GetString(49799)) Then
                strGPText = WorkspaceTypeResolver.ET_RemoveAllSolidusSettings(strGPText)
                anMsg = pGPValue.SetAsText(strGPText)
              End If
              pGPUtilities.DecodeFeatureLayer(pGPValue, pFeatureClass, Nothing)
            End If
          End If

          Select Case idx
            Case 1
              Dim strGPText As String = pGPValue.GetAsText
              If pGPUtilities.Exists(pGPValue) Then
                If strGPText.Contains(EmbeddedResources.GetString(49799)) Then
                  strGPText = WorkspaceTypeResolver.ET_RemoveAllSolidusSettings(strGPText)
                  anMsg = pGPValue.SetAsText(strGPText)
                End If
                ' The raster may arrive as a layer, which is opened through the layer, or as a
                ' dataset, from which a full raster is created; any other data type name gets an
                ' error and the rest of this step is skipped.
                Select Case pGPValue.DataType.Name
                  Case EmbeddedResources.GetString(51975)
                    pInputDynamicRaster = pGPUtilities.OpenDataset(pGPValue)
                    pInputBareDemRaster = RasterOperations.ETG_OpenRasterFromLayer(pInputDynamicRaster)
                  Case EmbeddedResources.GetString(52002)
                    pRasterDataset = pGPUtilities.OpenDataset(pGPValue)
                    pInputBareDemRaster = pRasterDataset.CreateFullRaster
                  Case Else
                    gpMsgs.ReplaceError(idx, 2, updatedParam.Name & EmbeddedResources.GetString(50284))
                    Continue For
                End Select
                Dim pGeoDataSet As IGeoDataset = pInputBareDemRaster
                pExt = pGeoDataSet.Extent
                outputSR = pGeoDataSet.SpatialReference

                DataElement = RasterOperations.ETG_GetPixelType(pInputBareDemRaster, pPixelTypeByte)
                ' Pixel type codes of 9 or below, and code 99, are rejected with an error on this
                ' parameter.
                If pPixelTypeByte <= 9 Or pPixelTypeByte = 99 Then
                  gpMsgs.ReplaceError(idx, 2, updatedParam.Name & EmbeddedResources.GetString(59665))
                End If
              Else
                ' When the raster does not exist yet, the extent and spatial reference are taken
                ' from the data element description itself.
                pDEGeoDataset = pGPValue
                pExt = pDEGeoDataset.Extent
                outputSR = pDEGeoDataset.SpatialReference
              End If
            Case 2
              Dim stRootRasterName As String = String.Empty
              Dim stParentPath As String = String.Empty
              Dim stInValidRasterNameReason As String = String.Empty
              Dim isWorkSpaceInMemory As Boolean = False
              Dim strGPText As String = pGPValue.GetAsText
              If strGPText.Contains(EmbeddedResources.GetString(49799)) Then
                strGPText = WorkspaceTypeResolver.ET_RemoveAllSolidusSettings(strGPText)
                anMsg = pGPValue.SetAsText(strGPText)
              End If

              Dim bValidRaster As Boolean = True

              ' ETG_IsValidRasterName reports through its reference arguments whether the target
              ' is an in-memory workspace and whether the raster is valid, and returns a message
              ' text.
              Dim stRasterNameMsg As String = TempRasterManager.ETG_IsValidRasterName(strGPText _
                  , stRootRasterName, stParentPath, stInValidRasterNameReason _
                  , isWorkSpaceInMemory, bValidRaster)

              ' A returned message equal to resource 51280 accepts the name; otherwise an
              ' in-memory target is still accepted when bValidRaster is True, and every other case
              ' ends in an error.
              If stRasterNameMsg <> EmbeddedResources.GetString(51280) Then
                If isWorkSpaceInMemory Then
                  If bValidRaster = False Then
                    gpMsgs.ReplaceError(idx, 2, updatedParam.DisplayName & EmbeddedResources.GetString(51285))
                    ' Exit For stops the loop, so parameters after the output keep only the
                    ' standard messages.
                    Exit For
                  Else
                    Dim myCLONE As IClone
                    myCLONE = pGPValue

                    ' The output description is cloned before being changed, then repacked into
                    ' paramvalues so the framework sees the new extent, spatial reference and
                    ' single band.
                    pDEGeoDataset = myCLONE.Clone
                    pDEGeoDataset.Extent = pExt
                    pDEGeoDataset.SpatialReference = outputSR
                    Dim pRastDS As IDERasterDataset = pDEGeoDataset
                    pRastDS.BandCount = 1
                    pDataElement = pRastDS

                    Dim pREstPixelTypeGP As IGPValue
                    pREstPixelTypeGP = pDataElement
                    pGPUtilities.PackGPValue(pREstPixelTypeGP, paramvalues.Element(idx))
                  End If
                Else
                  gpMsgs.ReplaceError(idx, 2, updatedParam.DisplayName & stRasterNameMsg)
                  Exit For
                End If
              Else
                Dim myCLONE As IClone
                myCLONE = pGPValue

                pDEGeoDataset = myCLONE.Clone
                pDEGeoDataset.Extent = pExt
                pDEGeoDataset.SpatialReference = outputSR
                Dim pRastDS As IDERasterDataset = pDEGeoDataset
                pRastDS.BandCount = 1
                pDataElement = pRastDS

                Dim pREstPixelTypeGP As IGPValue
                pREstPixelTypeGP = pDataElement
                pGPUtilities.PackGPValue(pREstPixelTypeGP, paramvalues.Element(idx))
              End If
          End Select

        End If   'If Not pGPValue.IsEmpty Then
      Next idx
      Return gpMsgs

    Catch ex As Exception
      ' Any exception becomes one error message that includes Err.Description, and the messages
      ' gathered so far are still returned.
      gpMsgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
      Return gpMsgs
    End Try
  End Function
  Private Sub Execute(paramvalues As ESRI.ArcGIS.esriSystem.IArray _
                                  , trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel _
                                  , envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager _
                                  , message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pFeatureClass As IFeatureClass = Nothing
    Dim pQueryFilter As IQueryFilter = Nothing

    Dim pOutputRasterDataset As IRasterDataset = Nothing

    Dim pGPParam As IGPParameter
    Dim pDERasterDataset As IRasterDataset2 = Nothing
    Dim pInputDynamicRaster As IRasterLayer = Nothing

    Dim outRasterPath As String = String.Empty

    Dim hasPyramids As IRasterPyramid2
    Dim myRasterPyramid As IRasterPyramid

    Try
      ' This local variable hides the cached field; Execute reads only the values passed in.
      Dim pParameters As IArray = paramvalues

      ArcGisHelpers.CheckBackgroundTool()

      pGPParam = pParameters.Element(0)
      pGPValue = pGPParam.Value
      ' Values supplied as model variables are unpacked to their underlying values before use, and
      ' the same pattern repeats for each parameter below.
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      pGPUtilities.DecodeFeatureLayer(pGPValue, pFeatureClass, pQueryFilter)

      pGPParam = pParameters.Element(1)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)

      ' The same two data type names as in Validate are accepted; a layer is resolved to its
      ' raster dataset through ETG_RasterDatasetFromLayer.
      Select Case pGPValue.DataType.Name
        Case EmbeddedResources.GetString(51975)
          pInputDynamicRaster = pGPUtilities.OpenDataset(pGPValue)
          pDERasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pInputDynamicRaster)
        Case EmbeddedResources.GetString(52002)
          pDERasterDataset = pGPUtilities.OpenDataset(pGPValue)
        Case Else
          message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
          Exit Sub
      End Select


      pGPParam = pParameters.Element(2)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      outRasterPath = pGPValue.GetAsText
      Dim pGpEnvr As IGeoProcessorSettings
      pGpEnvr = envMgr
      ' An existing output is deleted, with a warning, only when the overwrite setting is on;
      ' otherwise the tool stops with an error before any work is done.
      If pGPUtilities.Exists(pGPValue) Then
        If pGpEnvr.OverwriteOutput = True Then
          message.AddWarning(outRasterPath & EmbeddedResources.GetString(50343))
          pGPUtilities.Delete(pGPValue)
        Else
          message.AddError(2, outRasterPath & EmbeddedResources.GetString(50406))
          Exit Sub
        End If
      End If

      pGPParam = pParameters.Element(3)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      Dim sFieldName As String = pGPValue.GetAsText

      pGPParam = pParameters.Element(4)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      ' The text is converted implicitly to Double; text that cannot be converted raises an
      ' exception that the final Catch turns into an error message.
      Dim dOffsetVal As Double = pGPValue.GetAsText

      pGPParam = pParameters.Element(5)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      Dim pGPParamZaxis As IGPBoolean = pGPValue
      Dim bZaxisOK As Boolean
      bZaxisOK = pGPParamZaxis.Value

      pGPParam = pParameters.Element(6)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      Dim dZfactorVal As Double
      If pGPValue.IsEmpty Then
        ' An empty z-factor defaults to 0.13.
        dZfactorVal = 0.13
      Else
        dZfactorVal = pGPValue.GetAsText
      End If

      pGPParam = pParameters.Element(7)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      Dim dRefractionVal As Double
      If pGPValue.IsEmpty Then
        ' An empty refraction value defaults to 1.333333.
        dRefractionVal = 1.333333
      Else
        dRefractionVal = pGPValue.GetAsText
      End If

      pGPParam = pParameters.Element(8)
      pGPValue = pGPParam.Value
      If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
      Dim dRadius1 As Double
      ' For example, text "500" gives a radius of 500.0, while empty or non-numeric text gives
      ' 0.0.
      If IsNumeric(pGPValue.GetAsText) Then
        dRadius1 = pGPValue.GetAsText
      Else
        dRadius1 = 0.0
      End If

      ' The weighted sum must equal 10; for instance, entries 3, 2 and 2 at indexes 5, 2 and 9
      ' give 2*3+2+2 = 10 and pass, while any other total shows the license message and ends the
      ' tool.
      If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
        Dim pTrialResult As Boolean
        pTrialResult = ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
        Exit Sub
      End If

      ' A second gate checks the current license level and stops with the same message when it is
      ' not allowed.
      If Not LookupTables2.IsLicenseLevelAllowed(LookupTables2.GetLicenseLevel()) Then
        ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
        Exit Sub
      End If

      ' sErrStr starts with a resource text and is passed to the viewshed builder; whatever it
      ' holds after the call is used in the failure messages.
      Dim sErrStr As String = EmbeddedResources.GetString(50592)

      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)

      pOutputRasterDataset = ModuleFlags.ETS_ViewshedMaker(pFeatureClass, pDERasterDataset, outRasterPath,
                                                        sFieldName, dOffsetVal, bZaxisOK,
                                                        dZfactorVal, dRefractionVal, dRadius1,
                                                        sErrStr)
      ' A Nothing result means the build failed, so an error is reported and two log entries are
      ' written before leaving without building pyramids.
      If pOutputRasterDataset Is Nothing Then
        message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sErrStr)

        LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrStr _
              , DisplayName _
             , True)
        LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712) _
              , EmbeddedResources.GetString(3394) _
              , False)
        Exit Sub
      End If

      ' The first two characters of GetFileHistoryName decide whether pyramids are built through
      ' IRasterPyramid2 or IRasterPyramid; either way they are created only when none are present.
      If Left(ArcGisHelpers.GetFileHistoryName(), 2) = EmbeddedResources.GetString(51486) Then
        hasPyramids = pOutputRasterDataset
        If hasPyramids.Present = False Then
          hasPyramids.Create()
        End If
      Else
        myRasterPyramid = pOutputRasterDataset
        If myRasterPyramid.Present = False Then
          myRasterPyramid.Create()
        End If
      End If

      ' The success log entries are written only after the pyramid step has finished.
      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781) _
            , DisplayName _
            , True)
      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712) _
            , EmbeddedResources.GetString(3394) _
            , False)
    Catch
      ' Any exception during Execute, including failed conversions and casts, is reported as one
      ' error that includes Err.Description.
      message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
    End Try
  End Sub

#End Region
    ''' <summary>
    ''' Factory that returns a new tool instance typed as the geoprocessing function interface.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXViewshed()
    End Function
End Class
End Namespace
