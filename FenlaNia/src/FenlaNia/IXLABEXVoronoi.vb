' Exposes a geoprocessing tool that builds a single-band raster from a feature layer, a
' whole-number field and a cell size, and hands the actual work to ModuleFlags.ETG_Voronoi. The
' framework reads ParameterInfo for the four parameter definitions, calls Validate while values
' are being edited, and then calls Execute with a value array in the same index order. Validate
' caches the definitions in pArr and copies the input layer's extent and spatial reference onto
' the output raster description, so parameter 0 must be handled before parameter 1. Execute checks
' the output for overwrite, runs the build, adds pyramids and logs the outcome.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.AnalysisTools
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Each instance gets one GPUtilities object from its constructor, and Validate and Execute both
''' reuse it; new instances come from the shared IXLABEXTool factory.
''' </summary>
Public Class IXLABEXVoronoi
  Implements IGPFunction
  Implements IGPToolBackground

  ''' <summary>
  ''' Scratch holder for the current unpacked parameter value; Validate and Execute overwrite it for
  ''' every parameter, so it carries nothing between calls.
  ''' </summary>
  Private iValue As IGPValue
  ''' <summary>
  ''' Parameter definitions cached on the first Validate; Execute declares a local with the same
  ''' name and never reads this field.
  ''' </summary>
  Private pArr As IArray
  Private gpUtils As GPUtilities

  Public Sub New()
    MyBase.New()
    gpUtils = New GPUtilities
  End Sub

#Region "IGPToolBackground Members"

  Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
    Get
      ' The setter discards assigned values, so background support is decided by the helper on
      ' every read.
      Return ArcGisHelpers.IsBackgroundEnabled()
    End Get
    Set(Value As Boolean)

    End Set
  End Property

#End Region

#Region "ESRI.ArcGIS.Geoprocessing.IGPFunction Members"

  Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
    Get
      Return EmbeddedResources.GetString(34169)
    End Get
  End Property


  Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
    Get
      Return Nothing
    End Get
  End Property

  Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
    Get
      Dim n As Integer = 58
      Return CType(NameFactory.CreateName(n), IName)
    End Get
  End Property

  Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
    Get
      Return 790
    End Get
  End Property


  Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
    Get
      ' The resource string is appended straight onto the application directory with no separator
      ' inserted, so any separator has to come from that string.
      Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
    End Get
  End Property


  Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
    Get
      Return EmbeddedResources.GetString(60029)
    End Get
  End Property


  Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
    Get
      Return EmbeddedResources.GetString(15151)
    End Get
  End Property


  Private Function IGPFunction_GetRenderer(pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
    Return Nothing
  End Function

  Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
    Return LookupTables2.CheckLicense()
  End Function

  Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
    Get
      ' Define arrays and do not redimension… ArrayNew function
      'http://blogs.esri.com/Dev/blogs/geoprocessing/archive/2005/10/06/Do-MORE-with-arrays.aspx

      Dim pUID As UID = New UIDClass
      Try
        ' This UID becomes the custom control of the field parameter; if any step here throws, the
        ' Catch returns Nothing and the tool has no parameter definitions at all.
        pUID.Value = EmbeddedResources.GetString(52145)
        Dim pArray As IArray = New ArrayClass
        Dim pParam As IGPParameterEdit


        ' Index 0 is the required input feature layer; Validate and Execute address parameters
        ' purely by position, so the order of these Add calls fixes their indexes.
        pParam = New GPParameterClass
        pParam.DataType = New GPFeatureLayerTypeClass
        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pParam.DisplayName = EmbeddedResources.GetString(50849)
        pParam.Name = EmbeddedResources.GetString(50876)
        pParam.Value = New GPFeatureLayerClass
        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        pParam.Enabled = True
        pArray.Add(pParam)

        ' Index 1 is the required output raster; Validate later replaces its value with a clone
        ' carrying the input's extent, spatial reference and a band count of one.
        pParam = New GPParameterClass
        pParam.DataType = New DERasterDatasetTypeClass
        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        pParam.DisplayName = EmbeddedResources.GetString(51194)
        pParam.Name = EmbeddedResources.GetString(51221)
        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        pParam.Enabled = True
        pParam.Value = New DERasterDatasetClass
        pArray.Add(pParam)

        pParam = New GPParameterClass
        pParam.DataType = New FieldTypeClass
        ' Define a valid Domain for fields
        Dim pDomain As IGPFieldDomain = New GPFieldDomainClass
        ' Only small and regular integer fields are accepted, so text or floating-point fields
        ' cannot be chosen as the value field.
        pDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
        pDomain.AddType(esriFieldType.esriFieldTypeInteger)
        pParam.Domain = CType(pDomain, IGPDomain)
        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pParam.DisplayName = EmbeddedResources.GetString(59585)
        pParam.Name = EmbeddedResources.GetString(59602)
        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        ' The dependency refers to the input layer by the same resource name given to parameter 0,
        ' so the field list is drawn from that layer; the two strings must stay identical.
        pParam.AddDependency(EmbeddedResources.GetString(50876))
        pParam.Enabled = True
        pParam.ControlCLSID = pUID
        pParam.Value = New FieldClass
        pArray.Add(pParam)

        pParam = New GPParameterClass
        ' Index 3 is the cell size as a double; Validate only checks that its text is numeric.
        pParam.DataType = New GPDoubleTypeClass
        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pParam.DisplayName = EmbeddedResources.GetString(51242)
        pParam.Name = EmbeddedResources.GetString(51261)
        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        pParam.Enabled = True
        pParam.Value = New GPDoubleClass
        pArray.Add(pParam)

        Return pArray
      Catch
        Return Nothing
      End Try

    End Get
  End Property

  Private Function IGPFunction_Validate(paramvalues As ESRI.ArcGIS.esriSystem.IArray, updateValues As Boolean, envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

    'http://blogs.esri.com/Dev/blogs/geoprocessing/archive/2006/06/06/10-Tips-for-Writing-Geoprocessing-Tools.aspx

    Dim iMessages As IGPMessages = New GPMessagesClass()
    Dim pInIDEGeoDataset As IDEGeoDataset
    Dim pDataset As IDataset
    Dim pFromEnv As IEnvelope = Nothing
    Dim pFClass As IFeatureClass = Nothing
    Dim pGeoDataset As IGeoDataset
    Dim pSpatRef As ISpatialReference = Nothing

    Dim feedback As String = String.Empty

    Dim pRaster As IRaster = Nothing
    Dim pRasterDataset As IRasterDataset2 = Nothing
    Dim pRasterLayer As IRasterLayer

    pRasterLayer = Nothing

    pDataset = Nothing

    Try
      ' Definitions are built once and cached in pArr.
      If pArr Is Nothing Then pArr = IGPFunction_ParameterInfo
      ' InternalValidate runs the standard checks and returns one message per parameter; the loop
      ' below then replaces individual messages by index.
      iMessages = gpUtils.InternalValidate(pArr, paramvalues, updateValues, True, envMgr)

      ' Parameters are visited in index order because case 1 uses the extent and spatial reference
      ' stored by case 0; if parameter 0 is empty, both stay Nothing and are still copied onto the
      ' output.
      For iParam As Integer = 0 To pArr.Count - 1
        Dim gpParam As IGPParameter = DirectCast(pArr.Element(iParam), IGPParameter)
        Dim pParam As IGPParameter = DirectCast(paramvalues.Element(iParam), IGPParameter)
        iValue = gpUtils.UnpackGPValue(pParam)
        Dim pMessage As IGPMessage = iMessages.GetMessage(iParam)

        ' Empty values are skipped here, so missing-value errors come only from InternalValidate.
        If Not iValue.IsEmpty() Then
          Select Case iParam
            Case 0
              If gpUtils.Exists(iValue) Then
                feedback = iValue.GetAsText
                ' When the text contains the resource marker, the path is cleaned and written back
                ' into the value.
                If feedback.Contains(EmbeddedResources.GetString(49799)) Then
                  feedback = WorkspaceTypeResolver.CleanFileName(feedback)
                  pMessage = iValue.SetAsText(feedback)
                End If

                Dim pQueryFilter As IQueryFilter = Nothing
                ' For an existing layer the feature class is decoded and its extent and spatial
                ' reference taken; the query filter output is not used.
                gpUtils.DecodeFeatureLayer(iValue, pFClass, pQueryFilter)
                pGeoDataset = CType(pFClass, IGeoDataset)
                pFromEnv = pGeoDataset.Extent
                pSpatRef = pGeoDataset.SpatialReference
              Else
                ' A value that does not exist yet is treated as a dataset description, and its
                ' extent and spatial reference are read from it directly.
                pInIDEGeoDataset = DirectCast(iValue, IDEGeoDataset)
                pFromEnv = pInIDEGeoDataset.Extent
                pSpatRef = pInIDEGeoDataset.SpatialReference
              End If
            Case 1
              Dim File As String = String.Empty
              Dim TempDir As String = String.Empty
              Dim Ext As String = String.Empty
              Dim bIsVirtual As Boolean = False
              feedback = iValue.GetAsText()
              If feedback.Contains(EmbeddedResources.GetString(49799)) Then
                feedback = WorkspaceTypeResolver.CleanFileName(feedback)
                pMessage = iValue.SetAsText(feedback)
              End If

              Dim bLegal As Boolean = True
              ' The returned message together with bIsVirtual and bLegal decides the outcome
              ' below.
              Dim sMsg As String = TempRasterManager.ETG_IsValidRasterName(feedback, File, TempDir, Ext, bIsVirtual, bLegal)
              ' Any message other than resource 51280 means a problem: a non-virtual target shows
              ' that message, a virtual target shows a fixed message only when bLegal is False,
              ' and a legal virtual target passes.
              If Not sMsg = EmbeddedResources.GetString(51280) Then
                If Not bIsVirtual Then
                  iMessages.ReplaceError(iParam, 2, gpParam.DisplayName & sMsg)
                  ' Exit For ends the loop, so a rejected output name also skips the numeric check
                  ' on the cell size.
                  Exit For
                Else
                  If Not bLegal Then
                    iMessages.ReplaceError(iParam, 2, gpParam.DisplayName & EmbeddedResources.GetString(51285))
                    Exit For
                  End If
                End If
              End If

              ' The output value is cloned rather than edited in place, given the input's extent,
              ' spatial reference and one band, then packed back so the framework sees the derived
              ' description.
              Dim iClone As IClone = DirectCast(iValue, IClone)
              pInIDEGeoDataset = DirectCast(iClone.Clone, IDEGeoDataset)
              pInIDEGeoDataset.Extent = pFromEnv
              pInIDEGeoDataset.SpatialReference = pSpatRef
              Dim pRDS As IDERasterDataset = CType(pInIDEGeoDataset, IDERasterDataset)
              pRDS.BandCount = 1
              Dim pDataElement As IDataElement = CType(pRDS, IDataElement)
              Dim gpValue As IGPValue = CType(pDataElement, IGPValue)
              gpUtils.PackGPValue(gpValue, pParam)
            Case 3
              ' Only IsNumeric is tested, so any numeric text passes, including zero; Execute
              ' later converts it with CDbl. The message is prefixed with the parameter Name, not
              ' its DisplayName.
              If Not IsNumeric(iValue.GetAsText()) Then
                iMessages.ReplaceError(iParam, 2, gpParam.Name & EmbeddedResources.GetString(51437))
              End If
          End Select
        End If
      Next iParam
      Return iMessages
    Catch
      ' Any exception during validation becomes a single error wrapping Err.Description, and the
      ' messages gathered up to that point are still returned.
      iMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
      Return iMessages
    End Try

  End Function


  Private Sub IGPFunction_Execute(paramvalues As IArray, trackcancel As ITrackCancel, envMgr As IGPEnvironmentManager, message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pFcl As IFeatureClass = Nothing
    Dim gpParam As IGPParameter
    Dim pGeoDS As IRasterDataset2 = Nothing

    Try
      ' This local shadows the cached field and holds the actual values, read at the same indexes
      ' that ParameterInfo defined.
      Dim pArr As IArray = paramvalues
      ArcGisHelpers.InitTool()
      gpParam = DirectCast(pArr.Element(0), IGPParameter)
      iValue = gpParam.Value
      ' Values supplied as model variables are unpacked before use; the same pattern repeats for
      ' each parameter below.
      If TypeOf iValue Is IGPVariable Then iValue = gpUtils.UnpackGPValue(iValue)
      'No layer selection but full layer is selected in Cat
      Dim pQueryFilter As IQueryFilter = Nothing
      ' pQueryFilter is never passed on; only the decoded feature class reaches ETG_Voronoi.
      gpUtils.DecodeFeatureLayer(iValue, pFcl, pQueryFilter)

      gpParam = DirectCast(pArr.Element(1), IGPParameter)
      iValue = gpParam.Value
      If TypeOf iValue Is IGPVariable Then iValue = gpUtils.UnpackGPValue(iValue)
      Dim outName As String = iValue.GetAsText
      Dim envM As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)
      ' An existing output is deleted with a warning when overwriting is enabled; otherwise an
      ' error is added and Execute returns before any work is done.
      If gpUtils.Exists(iValue) Then
        If envM.OverwriteOutput Then
          message.AddWarning(outName & EmbeddedResources.GetString(50343))
          gpUtils.Delete(iValue)
        Else
          message.AddError(2, outName & EmbeddedResources.GetString(50406))
          Exit Sub
        End If
      End If
      gpParam = DirectCast(pArr.Element(2), IGPParameter)
      iValue = gpParam.Value
      If TypeOf iValue Is IGPVariable Then iValue = gpUtils.UnpackGPValue(iValue)
      Dim valField As String = iValue.GetAsText()
      gpParam = DirectCast(pArr.Element(3), IGPParameter)
      iValue = gpParam.Value
      If TypeOf iValue Is IGPVariable Then iValue = gpUtils.UnpackGPValue(iValue)
      ' CDbl throws on text it cannot convert, and the outer Catch then reports that as a tool
      ' error.
      Dim cellsize As Double = CDbl(iValue.GetAsText())

      Dim feedback As String = String.Empty
      ' Execute accordingly and return feedback string if error occured
      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), IGPFunction_DisplayName, True)

      ' Unless two times SecondaryIndexes(5) plus SecondaryIndexes(2) plus SecondaryIndexes(9)
      ' equals 10, UnlockCode is called, a log entry is written and Execute returns without adding
      ' any error message.
      If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
        Dim bUnlocked As Boolean = ArcGisHelpers.UnlockCode(EmbeddedResources.GetString(137))
        LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), IGPFunction_DisplayName, True)
        Exit Sub
      End If
      ' A Nothing result counts as failure, and the feedback text is appended to both the error
      ' and the log entry.
      pGeoDS = ModuleFlags.ETG_Voronoi(pFcl, outName, cellsize, valField, feedback)

      If pGeoDS Is Nothing Then
        message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & feedback)
        LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & feedback, IGPFunction_DisplayName, True)
        LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
        Exit Sub
      End If

      'Backward compatiblity
      If Left(ArcGisHelpers.GetAppVersion(), 2) = EmbeddedResources.GetString(51486) Then
        ' When the first two characters of the application version match the resource string,
        ' pyramids are built through IRasterPyramid2, otherwise through IRasterPyramid; either way
        ' only if none are present.
        Dim pRasterPyramid As IRasterPyramid2 = CType(pGeoDS, IRasterPyramid2)
        If Not pRasterPyramid.Present Then pRasterPyramid.Create()
      Else
        Dim pRasterPyramid As IRasterPyramid = CType(pGeoDS, IRasterPyramid)
        If Not pRasterPyramid.Present Then pRasterPyramid.Create()
      End If

      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), IGPFunction_DisplayName, True)
      LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

    Catch
      ' Exceptions from any step, including the casts and the CDbl conversion, end here as one
      ' error carrying Err.Description, and no log entry is written on this path.
      message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
    End Try
  End Sub

#End Region

    ''' <summary>
    ''' Each call returns a fresh tool with its own GPUtilities and an empty definition cache.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVoronoi()
    End Function
End Class
End Namespace
