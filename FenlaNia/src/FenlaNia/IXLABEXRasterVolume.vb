' Resamples one raster to a new cell size with a chosen method, writes a single-band output raster
' and builds pyramids on it when they are absent. ParameterInfo lays out four parameters (input
' raster, output raster, cell size, method), and Validate and Execute read them back by the
' indexes 0 to 3, so reordering that list breaks both. Validate caches the definitions, checks the
' input's pixel type and copies the input's extent and spatial reference onto the output
' description. Execute opens the input, deletes or refuses an existing output, checks the
' extension licence, calls the shared resampling routine and logs the outcome. The field
' pOutputWSpace is reused as scratch for whichever parameter value is being handled.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.SystemUI

Imports ETSCommonApp.SharedModule
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Instances are created by the shared IXLABEXTool function at the end of the class.
''' </summary>
Public Class IXLABEXRasterVolume
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "Private Variables" 

  ''' <summary>
  ''' Scratch holder for the unpacked value of the parameter currently being handled; each step
  ''' overwrites it before reading, so its value between calls carries no meaning.
  ''' </summary>
  Private pOutputWSpace As IGPValue
  ''' <summary>
  ''' Parameter definitions, filled by Validate on its first call and reused on later calls; Execute
  ''' shadows this name with a local and never reads the field.
  ''' </summary>
  Private pParameters As IArray
  Private pGPUtilities As GPUtilities = New GPUtilitiesClass 'Stores a group of utility functions (for Geoprocessing)

#End Region

#Region "IGPToolBackground Implementations" 

  Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
    Get
      ' The setter below discards its value, so background support depends only on this licence
      ' check.
      Return ArcGisHelpers.LicenseToRunOnBackground()
    End Get
    Set(ByVal value As Boolean)
    End Set
  End Property

#End Region

#Region "IGPFunction Implementations" 

  Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
    Get
      Return ElevTools
    End Get
  End Property
  Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
    Get
      Return NameFactory.GetFullName(53)
    End Get
  End Property
  Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
    Get
      Return 770
    End Get
  End Property
  Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
    Get
      Return My.Application.Info.DirectoryPath + "\FenlaNia_HELP.chm"
    End Get
  End Property
  Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
    Get
      Return "ET_GeoWizards.xml"
    End Get
  End Property
  Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
    Get
      Return "IXLABEXRasterVolume"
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
    ' The tool reports itself as licensed only when this shared check succeeds.
    Return LookupTables2.CheckForSpecialAnalystLic()
  End Function
  Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
    Get
      Try

        ' The order of the Add calls fixes the indexes that Validate and Execute use: 0 input, 1
        ' output, 2 cell size, 3 method.
        Dim [paramArray] As IArray = New ArrayClass
        Dim inValueParam As IGPParameterEdit = New GPParameterClass
        inValueParam.DataType = New DERasterDatasetTypeClass
        ' Replaces the data type set on the line above, so only this raster-layer type remains;
        ' Validate and Execute still branch on both type names.
        inValueParam.DataType = New GPRasterLayerTypeClass

        inValueParam.Value = New DERasterDatasetClass
        inValueParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        inValueParam.DisplayName = pcnInputRaster

        inValueParam.Enabled = True
        inValueParam.Name = pcnInputRaster

        inValueParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(inValueParam)

        inValueParam = New GPParameterClass
        ' The output's value is an empty dataset description that Validate later fills with
        ' extent, spatial reference and band count.
        inValueParam.DataType = New DERasterDatasetTypeClass
        inValueParam.Value = New DERasterDatasetClass
        inValueParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        inValueParam.DisplayName = pcnOutputRaster

        inValueParam.Enabled = True
        inValueParam.Name = pcnOutputRaster

        inValueParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(inValueParam)


        inValueParam = New GPParameterClass
        ' Execute reads this value back as text and converts it to Double.
        inValueParam.DataType = New GPDoubleTypeClass
        inValueParam.Value = New GPDoubleClass
        inValueParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        inValueParam.DisplayName = pcnCellSize
        inValueParam.Enabled = True
        inValueParam.Name = pcnCellSize
        inValueParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(inValueParam)

        inValueParam = New GPParameterClass
        inValueParam.DataType = New GPStringTypeClass
        inValueParam.Value = New GPStringClass
        inValueParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        inValueParam.DisplayName = pcnResamplingMethod
        inValueParam.Enabled = True
        inValueParam.Name = pcnResamplingMethod
        inValueParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired


        'RESAMPLING METHOD DOMAIN 
        Dim QDomain As IGPCodedValueDomain = New GPCodedValueDomainClass
        ' Each code uses the same string as name and value; Execute maps pcnBiinterp onto
        ' pcnBilinear, so two of the three choices reach the resampler as one method.
        QDomain.AddStringCode(pcnBilinear, pcnBilinear)
        QDomain.AddStringCode(pcnBiinterp, pcnBiinterp)
        QDomain.AddStringCode(pcnNeighbor, pcnNeighbor)
        inValueParam.Domain = QDomain

        [paramArray].Add(inValueParam)

        Return [paramArray]
      Catch ex As Exception
        ' On failure the definitions are Nothing; Validate then fails inside its own Try and
        ' reports its generic error.
        Return Nothing
      End Try
    End Get

  End Property

  'Return new geoprocessing messages using the specified parameter values and environment manager
  Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

    Dim gpMessages As IGPMessages = New GPMessagesClass()
    Try
      Dim parameters As IArray = Me.pParameters
      ' Builds the parameter definitions when Validate runs before anything has cached them.
      If parameters Is Nothing Then
        pParameters = Me.IGPFunction_ParameterInfo
      End If
      'internal validation 
      gpMessages = pGPUtilities.InternalValidate(pParameters, paramvalues, updateValues, True, envMgr) 'IGPUtilities.InternalValidate() Return IGPMessages 

      Dim i As Integer
      Dim PInputParam, pOutputExtentParam As IGPParameter

      Dim pSourceRaster As IRaster
      Dim pRLayer As IRasterLayer

      Dim pInRasterDS2 As IRasterDataset2 = Nothing

      Dim pDEDataset As IDEGeoDataset
      Dim pDataset As IDataset
      Dim pGeoDataset As IGeoDataset
      Dim pEnv As IEnvelope
      Dim pFClass As IFeatureClass = Nothing

      Dim pSpref As ISpatialReference
      Dim pGPMessage As IGPMessage

      Dim pPType As Short
      Dim fPType As String = String.Empty

      pInRasterDS2 = Nothing
      pRLayer = Nothing
      pSourceRaster = Nothing
      pDataset = Nothing
      pEnv = Nothing
      pSpref = Nothing

      'for loop for paramvalues
      For i = 0 To pParameters.Count - 1
        PInputParam = pParameters.Element(i)
        pOutputExtentParam = paramvalues.Element(i)

        'Get the parameter value
        pOutputWSpace = pGPUtilities.UnpackGPValue(pOutputExtentParam)
        'Get Message 
        pGPMessage = gpMessages.GetMessage(i)

        ' Empty values are skipped, leaving whatever InternalValidate reported for them.
        If pOutputWSpace.IsEmpty Then
          'no value entered
        Else
          Select Case i
            Case 0
              'Input raster
              Dim pstr As String = pOutputWSpace.GetAsText()
              'Check if the input exists on disk
              If pGPUtilities.Exists(pOutputWSpace) = True Then
                ' When the text contains pcnFileType, GPGetDBPath rewrites the path and the value
                ' is updated before it is opened.
                If pstr.Contains(pcnFileType) = True Then
                  pstr = WorkspaceTypeResolver.GPGetDBPath(pstr)
                  pOutputWSpace.SetAsText(pstr)
                End If
                ' The raster is obtained from a layer or directly from a dataset, depending on the
                ' value's type name.
                If pOutputWSpace.DataType.Name = "GPRasterLayerType" Then
                  pRLayer = pGPUtilities.OpenDataset(pOutputWSpace)
                  pSourceRaster = RasterOperations.ETG_OpenRasterFromLayer(pRLayer)
                ElseIf pOutputWSpace.DataType.Name = "DERasterDatasetType" Then
                  pInRasterDS2 = pGPUtilities.OpenDataset(pOutputWSpace)
                  pSourceRaster = pInRasterDS2.CreateFullRaster
                End If

                pGeoDataset = pSourceRaster
                pEnv = pGeoDataset.Extent
                pSpref = pGeoDataset.SpatialReference
                'Check that the pixel type is supported
                fPType = RasterOperations.ETG_GetPixelType(pSourceRaster, pPType)
                ' Pixel-type codes 0 through 9 and 99 pass; any other code becomes a severity-2
                ' error on this parameter. For example, code 10 fails because 10 > 9 and 10 is not
                ' 99.
                If Not (pPType <= 9 Or pPType = 99) Then
                  gpMessages.ReplaceError(i, 2, PInputParam.Name & pcnNotSuppoted)
                End If
              Else
                ' An input not found on disk is read as a dataset description, and its own extent
                ' and spatial reference are used.
                pDEDataset = pOutputWSpace
                pEnv = pDEDataset.Extent
                pSpref = pDEDataset.SpatialReference
              End If

            Case 1
              Dim odiName As String = String.Empty
              Dim odiPath As String = String.Empty
              Dim odiExt As String = String.Empty
              Dim cstat As Boolean = False
              Dim pname As String = pOutputWSpace.GetAsText
              If pname.Contains(pcnFileType) = True Then
                pname = WorkspaceTypeResolver.GPGetDBPath(pname)
                Dim setText As IGPMessage = pOutputWSpace.SetAsText(pname)
              End If
              Dim ifExist As Boolean = True
              ' Below, only the returned status and the cstat and ifExist flags are consulted.
              Dim rstatus As String = TempRasterManager.ETG_IsValidRasterName(pname, odiName, odiPath, odiExt, cstat, ifExist)

              ' Outcomes: pcnOK passes. Otherwise, cstat True with ifExist False reports
              ' pcnNotValidRasterName, cstat True with ifExist True passes, and cstat False
              ' reports the returned status text. Each error leaves the loop, so later parameters
              ' go unchecked.
              If rstatus <> pcnOK Then
                If cstat = True Then
                  If ifExist = False Then
                    gpMessages.ReplaceError(i, 2, PInputParam.DisplayName & pcnNotValidRasterName)
                    Exit For
                  End If
                Else
                  gpMessages.ReplaceError(i, 2, PInputParam.DisplayName & rstatus)
                  Exit For
                End If

              End If

              Dim NewDSet As IDEGeoDataset
              ' Works on a clone, so the description written back is a separate object from the
              ' unpacked value, then stamps the input's extent and spatial reference onto it.
              Dim myCloneObj As IClone = pOutputWSpace
              NewDSet = myCloneObj.Clone
              NewDSet.Extent = pEnv
              NewDSet.SpatialReference = pSpref

              Dim PDERast As IDERasterDataset = NewDSet
              ' The resampled output is described as one band, whatever the input has.
              PDERast.BandCount = 1

              Dim pDERasterData As IDataElement = PDERast
              Dim pDEData As IGPValue = pDERasterData


              ' Packing writes the updated description into the parameter value taken from
              ' paramvalues; this is how Validate changes the output shown to the caller.
              pGPUtilities.PackGPValue(pDEData, pOutputExtentParam)


          End Select
        End If

      Next i


    Catch ex As Exception
      ' Any exception ends the loop and adds one severity-2 error carrying Err.Description.
      gpMessages.AddError(2, pcnExVal + Err.Description + pcnRest)
    End Try
    Return gpMessages
  End Function

  ''' <summary>
  ''' Each parameter may arrive as a variable that must be unpacked before use. Early exits add an
  ''' error message, except when the extension check fails.
  ''' </summary>
  Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pParam As IGPParameter
    Dim pInRasterDS2 As IRasterDataset2 = Nothing
    Dim pRasterLayer As IRasterLayer = Nothing
    Dim pOutRds As IRasterDataset2
    Try
      ' From here on a local holds the run's values, so the field keeps the definitions
      ' that Validate uses.
      Dim pParameters As IArray = paramvalues
      ' Runs before any parameter is read, so the background licence is refreshed even on runs
      ' that later stop early.
      ArcGisHelpers.UpdateBackgroundLicense()
      'Input raster
      pParam = paramvalues.Element(0)
      pOutputWSpace = pParam.Value
      If TypeOf pOutputWSpace Is IGPVariable Then
        pOutputWSpace = pGPUtilities.UnpackGPValue(pOutputWSpace)
      End If

      ' Any type other than these two names stops the run with an error.
      If pOutputWSpace.DataType.Name = "GPRasterLayerType" Then
        pRasterLayer = pGPUtilities.OpenDataset(pOutputWSpace)
        pInRasterDS2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
      ElseIf pOutputWSpace.DataType.Name = "DERasterDatasetType" Then
        pInRasterDS2 = pGPUtilities.OpenDataset(pOutputWSpace)
      Else
        message.AddError(2, pParam.Name + pcnNotSupp)
        Exit Sub
      End If

      'Output raster
      pParam = paramvalues.Element(1)
      pOutputWSpace = pParam.Value
      If TypeOf pOutputWSpace Is IGPVariable Then
        pOutputWSpace = pGPUtilities.UnpackGPValue(pOutputWSpace)
      End If
      Dim outStr As String = pOutputWSpace.GetAsText
      Dim gpExecuteSettings As IGeoProcessorSettings = envMgr
      ' An existing output is deleted only when the environment allows overwriting; otherwise the
      ' run stops before any resampling.
      If pGPUtilities.Exists(pOutputWSpace) Then
        If gpExecuteSettings.OverwriteOutput Then
          message.AddWarning(outStr + pcnDeleted)
          pGPUtilities.Delete(pOutputWSpace)
        Else
          message.AddError(2, outStr + pcnAlreadyEx)
          Exit Sub
        End If
      End If

      'Resampling resolution
      Dim pResolu As Double
      pParam = paramvalues.Element(2)
      pOutputWSpace = pParam.Value
      Dim lpOutputWSpace As IGPVariable = TryCast(pOutputWSpace, IGPVariable)
      If lpOutputWSpace IsNot Nothing Then
        pOutputWSpace = pGPUtilities.UnpackGPValue(pOutputWSpace)
      End If
      ' Assigning text to a Double uses implicit conversion: text "25" gives 25.0. Text that
      ' cannot convert throws, and the outer Catch reports it as a termination.
      pResolu = pOutputWSpace.GetAsText

      'Resampling method
      Dim pMeth As String
      pParam = paramvalues.Element(3)
      pOutputWSpace = pParam.Value
      lpOutputWSpace = TryCast(pOutputWSpace, IGPVariable)
      If lpOutputWSpace IsNot Nothing Then
        pOutputWSpace = pGPUtilities.UnpackGPValue(pOutputWSpace)
      End If
      ' Lowercased before the comparison, so the test against pcnBiinterp matches only a lowercase
      ' constant.
      pMeth = LCase(pOutputWSpace.GetAsText)
      If pMeth = pcnBiinterp Then
        pMeth = pcnBilinear
      End If


      ' Without the analyst extension, the run checks extensions back in and returns without
      ' adding any message.
      If LookupTables2.CheckForAnalystExtensions(LookupTables2.GetAnalystExtensionId()) = False Then
        ArcGisHelpers.CheckInExtensions()
        Exit Sub
      End If

      Dim pPyramid As String = pcnNONE
      Dim pIRasDS As IRasterPyramid2
      Dim pIRasPym As IRasterPyramid

      Dim pName As String = pcnGrid
      LogFile.ET_WriteLogEntry(pName, IGPFunction_DisplayName, True)

      ' The input dataset, output path text, method and cell size go to the shared resampler; a
      ' Nothing result is treated as failure.
      pOutRds = ModuleFlags.ETG_ResampleDS(pInRasterDS2, outStr, Nothing, pMeth, pResolu, pPyramid)

      ' On failure the log gets the version, pcnOutput and pPyramid text, followed by a closing
      ' entry under ElevTools.
      If pOutRds Is Nothing Then
        message.AddError(2, pcnResampleChk + IGPFunction_DisplayName + pPyramid)
        pName = ArcGisHelpers.ET_GetVerString() + pcnOutput + pPyramid
        LogFile.ET_WriteLogEntry(pName, IGPFunction_DisplayName, True)
        pName = pcnApis + pcnSpace
        LogFile.ET_WriteLogEntry(pName, ElevTools, False)
        Exit Sub
      End If

      ' The pyramid interface is chosen by comparing the first two characters of the version
      ' string with pcnGrid. Either branch creates pyramids only when none are present.
      If Left(ArcGisHelpers.GetArcVersion(), 2) = pcnGrid Then
        pIRasDS = pOutRds
        If Not pIRasDS.Present Then
          pIRasDS.Create()
        End If
      Else
        pIRasPym = pOutRds
        If Not pIRasPym.Present Then
          pIRasPym.Create()
        End If
      End If
      ' A successful run writes the success entry, then the same closing entry as the failure
      ' path.
      pName = pcnSuccess
      LogFile.ET_WriteLogEntry(pName, IGPFunction_DisplayName, True)
      pName = pcnApis + pcnSpace
      LogFile.ET_WriteLogEntry(pName, ElevTools, False)

    Catch ex As Exception
      ' Any exception, including a failed cast or conversion above, is reported as one severity-2
      ' error with the display name and Err.Description.
      message.AddError(2, IGPFunction_DisplayName + pcnTerminated + Err.Description)
    End Try
  End Sub

#End Region

    ''' <summary>
    ''' Returns a new instance on each call, so no parameter cache or scratch value is shared
    ''' between the tools it hands out.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterVolume()
    End Function
End Class
End Namespace
