' Exposes a snap-pour-points geoprocessing tool to ArcGIS: ParameterInfo declares five parameters,
' Validate checks them while the user edits the tool and builds the output schema, and Execute
' reads them and passes them to ModuleFlags2.ET_GP_CreateSnapPourPoints. The five parameters are
' the point layer, the DEM raster, the output feature class, a direction option and a distance
' tolerance. Validate and Execute read paramvalues by fixed position 0 to 4, so the order in
' ParameterInfo binds all three, and reordering a parameter means changing each of them. Validate
' keeps the first ParameterInfo array in m_pParamValues for later calls, while
' m_pInputFeatureLayer is reused as a scratch holder for whichever parameter value is being read.
' Execute checks the extension and the license, applies the overwrite-output setting, writes log
' entries, and reports failures through the messages object rather than by throwing.
Option Strict Off
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports FenlaNia
Imports RasterTools
Imports Microsoft.VisualBasic
Namespace FenlaNia
''' <summary>
''' Implements IGPFunction for the tool contract and IGPToolBackground to report background-run
''' ability.
''' </summary>
Public Class IXLABEXSnapPourPoints
  Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
  Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground


#Region "Class Constructor"

  Public Sub New()

  End Sub

#End Region

#Region "IGPToolBackground Members"

  ''' <summary>
  ''' The getter delegates to ArcGisHelpers.GetCanRunInBackground, and the setter discards its
  ''' value, so callers cannot change the result.
  ''' </summary>
  Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
    Get
      Return ArcGisHelpers.GetCanRunInBackground()
    End Get
    Set(ByVal value As Boolean)
    End Set
  End Property

#End Region

#Region "IGPFunction Members"
  ''' <summary>
  ''' Shared by Validate and Execute to unpack, decode, open, test and delete parameter values.
  ''' </summary>
  Private m_pGPUtilities As GPUtilities = New GPUtilitiesClass
  ''' <summary>
  ''' Parameter definitions, filled lazily on the first Validate call and reused afterwards; Execute
  ''' does not read this field because it declares a local of the same name.
  ''' </summary>
  Private m_pParamValues As ESRI.ArcGIS.esriSystem.IArray
  ''' <summary>
  ''' Scratch value overwritten for each parameter in turn, so after a call it holds whichever
  ''' parameter was read last.
  ''' </summary>
  Private m_pInputFeatureLayer As ESRI.ArcGIS.Geodatabase.IGPValue

  ''' <summary>
  ''' Besides naming the tool, this text prefixes Execute's error messages and is passed as the
  ''' source name to every log entry.
  ''' </summary>
  Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
    Get
      Return "ET GeoWizards - Snap Pour Points"
    End Get
  End Property

  Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
    Get
      ' Built through NameFactory with a fixed index, which identifies this function to the
      ' geoprocessing framework.
      Return CType(NameFactory.CreateFunctionName(91), ESRI.ArcGIS.esriSystem.IName)
    End Get
  End Property

  Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
    Get
      Return 1110
    End Get
  End Property

  Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
    Get
      ' Resolved relative to the running application's directory, so the help folder must sit
      ' beside the application.
      Return My.Application.Info.DirectoryPath & "\Help\ETGeoWizards.chm"
    End Get
  End Property

  Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
    Get
      Return "IXLABEXSnapPourPoints.xml"
    End Get
  End Property

  Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
    Get
      ' Matches the class name and the base name returned by IGPFunction_MetadataFile.
      Return "IXLABEXSnapPourPoints"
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

    ' Only mirrors LookupTables2.IsToolLicensed; Execute still performs its own license checkout
    ' before doing any work.
    If LookupTables2.IsToolLicensed() = True Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Builds a fresh array on every read, with positions 0 to 4 being pour points, DEM, output,
  ''' direction option and tolerance; any exception while building yields Nothing rather than a
  ''' partial array.
  ''' </summary>
  Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
    Get
      Dim pParamArray As ESRI.ArcGIS.esriSystem.IArray
      Try

        'Get the Geoprocessor's Parameter Requirements
        pParamArray = New ESRI.ArcGIS.esriSystem.Array
        Dim pParameter As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
        Dim pGeometryDef As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain
        pParameter = New ESRI.ArcGIS.Geoprocessing.GPParameter
        pGeometryDef = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomain
        ' Restricts the first parameter to layers with point geometry.
        pGeometryDef.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint)

        'Input feature class  -------------------------------------------------------------------------
        pParameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
        pParameter.Domain = pGeometryDef
        pParameter.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
        pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
        pParameter.DisplayName = "Pour Points"
        pParameter.Name = "inFeatureClass"
        pParameter.Enabled = True
        pParameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
        pParamArray.Add(pParameter)

        'InPutDEM
        pParameter = New ESRI.ArcGIS.Geoprocessing.GPParameter
        ' The next line assigns DataType again, and that later value is the one kept, so the
        ' parameter is a raster layer type whose default value is a DERasterDataset; Validate and
        ' Execute handle both GPRasterLayerType and DERasterDatasetType values.
        pParameter.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType

        pParameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType
        pParameter.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset

        pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
        pParameter.DisplayName = "DEM Raster Layer"
        pParameter.Enabled = True
        pParameter.Name = "inDEMGrid"
        pParameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
        pParamArray.Add(pParameter)

        'Output feature class  -------------------------------------------------------------------------
        pParameter = New ESRI.ArcGIS.Geoprocessing.GPParameter
        pParameter.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
        ' An output DEFeatureClass, whose schema Validate fills in from the input layer's fields
        ' plus a Pick field.
        pParameter.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
        pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
        pParameter.DisplayName = "Output Pick Points"
        pParameter.Enabled = True
        pParameter.Name = "outFeatureClass"
        pParameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
        pParamArray.Add(pParameter)

        'Stream direction option -------------------------------------------------------------------------
        pParameter = New ESRI.ArcGIS.Geoprocessing.GPParameter
        pParameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
        pParameter.Value = New ESRI.ArcGIS.Geoprocessing.GPString
        pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
        pParameter.DisplayName = "Stream Direction Option"
        pParameter.Enabled = True
        pParameter.Name = "inDirOptions"
        pParameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired

        ' Limits the direction option to INSIDE, EDGE or OUTSIDE; Execute passes the chosen text
        ' unchanged to the snapping routine.
        Dim pCDomain As IGPCodedValueDomain
        pCDomain = New GPCodedValueDomain
        pCDomain.AddStringCode("INSIDE", "INSIDE")
        pCDomain.AddStringCode("EDGE", "EDGE")
        pCDomain.AddStringCode("OUTSIDE", "OUTSIDE")
        pParameter.Domain = pCDomain
        pParamArray.Add(pParameter)

        'Distance tolerance
        pParameter = New ESRI.ArcGIS.Geoprocessing.GPParameter
        ' Execute converts this value's text to a Double before using it as the snap tolerance.
        pParameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
        pParameter.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
        pParameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
        pParameter.DisplayName = "Dist Tolerance (in DEM Units)"
        pParameter.Enabled = True
        pParameter.Name = "inModDist"
        pParameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
        pParamArray.Add(pParameter)

        Return pParamArray
      Catch
        Return Nothing
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Runs the framework's standard checks, then adds tool-specific checks per parameter and, for
  ''' the output, writes a derived schema back into paramvalues so later tools in a model can see
  ''' it.
  ''' </summary>
  Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
    Dim pMessages As IGPMessages = New GPMessages
    Dim i As Integer
    Dim pPixelType As Short
    Dim pInputSpatialRef As ISpatialReference = Nothing
    Dim pInputDataset As IDataset = Nothing
    Dim pOutputDataset As IFeatureClass = Nothing
    Dim pMessage As IGPMessage
    Dim pInputParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
    Dim pOutputParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
    Dim pRasterDataset As IRasterDataset2 = Nothing
    Dim pRasterLayer As IRasterLayer = Nothing
    Dim pRaster As IRaster = Nothing
    Dim sPixelValue As String = String.Empty
    Dim strVariableName As String = String.Empty
    Dim pGeoDataset As IDEGeoDataset
    Dim pEnv As IEnvelope = Nothing
    Dim pNewTable As IDETable
    Dim pInDEFeatureClass As IDEFeatureClass
    Dim pOutFeatureClass As IDEFeatureClass
    Dim pFields As IFields
    Dim pNewFields As IFieldsEdit
    Dim pNewClass As IGPValue
    Dim pCloneNewClass As IClone
    Dim pTableFields As IFieldsEdit
    Dim pCloneFields As IClone
    Dim pSpatRef As ISpatialReference = Nothing
    Try

      ' ParameterInfo builds a new array on every call, so the first one is kept for comparison.
      If m_pParamValues Is Nothing Then
        m_pParamValues = Me.ParameterInfo
      End If

      ' InternalValidate returns one message per parameter in the same order, which is why the
      ' loop below can overwrite the message at index i with ReplaceError.
      pMessages = m_pGPUtilities.InternalValidate(m_pParamValues, paramvalues, updateValues, True, envMgr)

      ' Iterates over the cached definitions and indexes paramvalues with the same i, relying on
      ' both arrays sharing count and order.
      For i = 0 To m_pParamValues.Count - 1

        pInputParam = m_pParamValues.Element(i)
        pOutputParam = paramvalues.Element(i)
        m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(pOutputParam)
        pMessage = pMessages.GetMessage(i)

        'Checking for empty parameters.
        If m_pInputFeatureLayer.IsEmpty Then
          Continue For
        End If

        ' Feature Layer ------------------------------------------------------------------------------
        If i = 0 Then
          ' Only an existing input is cleaned of a model variable prefix and decoded to a feature
          ' class; a non-existent input passes through with only the standard checks.
          If m_pGPUtilities.Exists(m_pInputFeatureLayer) Then 'does it exist?

            Dim strInputFeatureLayer As String
            strInputFeatureLayer = m_pInputFeatureLayer.GetAsText

            'If we are within a model, we need to strip the embedded variable name
            If strInputFeatureLayer.Contains(";") Then
              strInputFeatureLayer = WorkspaceTypeResolver.CleanIncomingVariableName(strInputFeatureLayer)
              m_pInputFeatureLayer.SetAsText(strInputFeatureLayer) 'rewrite the clean name back to the data
            End If

            'Open the featurelayer.
            m_pGPUtilities.DecodeFeatureLayer(m_pInputFeatureLayer, pOutputDataset, Nothing) 'lyr is the input feature layer
          Else

          End If
          'Extended DEM  -----------------------------------------------------------------------------------
        ElseIf i = 1 Then

          Dim strExtendedDEM As String
          strExtendedDEM = m_pInputFeatureLayer.GetAsText

          If m_pGPUtilities.Exists(m_pInputFeatureLayer) Then 'does it exist?
            'If we are within a model, we need to strip the embedded variable name
            If strExtendedDEM.Contains(";") Then
              strExtendedDEM = WorkspaceTypeResolver.CleanIncomingVariableName(strExtendedDEM)
              Dim hmm = m_pInputFeatureLayer.SetAsText(strExtendedDEM)
            End If

            ' The data type name chooses how to open the DEM: a raster layer is opened and turned
            ' into a raster by RasterOperations, while a raster dataset yields its full raster.
            If m_pInputFeatureLayer.DataType.Name = "GPRasterLayerType" Then

              pRasterLayer = m_pGPUtilities.OpenDataset(m_pInputFeatureLayer)
              pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
            ElseIf m_pInputFeatureLayer.DataType.Name = "DERasterDatasetType" Then
              pRasterDataset = m_pGPUtilities.OpenDataset(m_pInputFeatureLayer)
              pRaster = pRasterDataset.CreateFullRaster
            End If

            ' ETG_GetPixelType fills pPixelType through its second argument; when it is 99, the
            ' DEM message is replaced with an error of severity 2 carrying the INFO subfolder text
            ' shown below.
            Dim strPixelType = RasterOperations.ETG_GetPixelType(pRaster, pPixelType)

            Select Case pPixelType
              Case 99
                pMessages.ReplaceError(i, 2, pInputParam.Name & " does not include an INFO subfolder.  Cannot get pixel type so raster is not valid.")
            End Select

          Else

            ' A DEM that does not exist yet is read as an IDEGeoDataset for its extent and spatial
            ' reference; if the value does not implement that interface, the cast throws and the
            ' Catch below adds a general validation error.
            pGeoDataset = m_pInputFeatureLayer
            pEnv = pGeoDataset.Extent
            pSpatRef = pGeoDataset.SpatialReference

          End If

          'Output feature class ---------------------------------------------------------------------------
        ElseIf i = 2 Then
          Dim strOutputFeatureClass As String
          strOutputFeatureClass = m_pInputFeatureLayer.GetAsText

          ' Model variable prefixes are stripped before the short name is taken, since the name
          ' selects the workspace kind.
          If strOutputFeatureClass.Contains(";") Then strOutputFeatureClass = WorkspaceTypeResolver.CleanIncomingVariableName(strOutputFeatureClass)

          ' The short name drives the schema build: an empty result skips it, "*.shp" and "*.GDB"
          ' are accepted, and any other value reports an unsupported workspace and stops the loop.
          Dim shapeName As String = WorkspaceTypeResolver.ETG_GetShortName(strOutputFeatureClass)
          If shapeName = String.Empty Then

          Else
            ' The output schema is derived from parameter 0, so nothing is built while the input
            ' is still empty.
            Dim pInFeatureParam As ESRI.ArcGIS.Geoprocessing.IGPParameter = paramvalues.Element(0)
            Dim pInGPValue As IGPValue = m_pGPUtilities.UnpackGPValue(pInFeatureParam)
            If pInGPValue.IsEmpty Then Continue For
            pNewTable = m_pGPUtilities.DecodeDETable(pInGPValue)
            pInDEFeatureClass = pNewTable
            pTableFields = pNewTable.Fields
            pCloneFields = pTableFields
            ' The input table's fields are cloned so that the field edits below do not change the
            ' input's own field set.
            pNewFields = pCloneFields.Clone
            pFields = Nothing
            Select Case shapeName
              Case "*.shp"
                pFields = WorkspaceTypeResolver.GetShapefileFields(CType(pNewFields, IFields))

              Case "*.GDB"
                Dim bIsValid As Boolean = True
                ' An invalid location is reported only when ValidateWorkspace returns True and
                ' sets bIsValid to False; Exit For then leaves parameters 3 and 4 unchecked for
                ' this pass.
                If FieldConverter.ValidateWorkspace(strOutputFeatureClass, bIsValid) Then
                  If Not bIsValid Then
                    pMessages.ReplaceError(i, 2, pInputParam.DisplayName & " - the output location is not valid.")
                    Exit For
                  End If
                End If
                pFields = WorkspaceTypeResolver.GetGeodatabaseFields(CType(pNewFields, IFields))

              Case Else
                pMessages.ReplaceError(i, 2, pInputParam.DisplayName & " - the output workspace type is not supported.")
                Exit For

            End Select

            ' If the workspace helper returned Nothing, the cloned input fields are used
            ' unchanged.
            If pFields IsNot Nothing Then pNewFields = pFields

            ' Adds the Double field Pick only when it is absent, so repeated validation passes or
            ' an input that already has Pick never get a second copy.
            Dim lFieldIndex As Long = pNewFields.FindField("Pick")
            If lFieldIndex = -1 Then
              Dim pFieldEdit As IFieldEdit
              pFieldEdit = New Field
              pFieldEdit.Name = "Pick"
              pFieldEdit.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
              pNewFields.AddField(pFieldEdit)
            End If

            ' The output value is cloned, given the input's shape type and the edited fields, then
            ' packed back into the output parameter so the framework shows the derived schema.
            pCloneNewClass = m_pInputFeatureLayer
            pNewClass = pCloneNewClass.Clone
            pOutFeatureClass = pNewClass
            pOutFeatureClass.ShapeType = pInDEFeatureClass.ShapeType

            pNewTable = pOutFeatureClass
            pNewTable.Fields = pNewFields
            pNewClass = pNewTable

            m_pGPUtilities.PackGPValue(pNewClass, pOutputParam)

          End If
        ElseIf i = 3 Then
          strVariableName = m_pInputFeatureLayer.GetAsText
        ElseIf i = 4 Then
        End If
      Next

      Return pMessages

    Catch
      ' Any exception inside validation becomes one error carrying Err.Description, and the
      ' messages collected so far are still returned.
      pMessages.AddError(2, "Error validating tool: " & Err.Description & ". ")
      Return pMessages
    End Try
  End Function

  ''' <summary>
  ''' Reads the parameters by position, resolving model variables, prepares the output location,
  ''' checks the license, then calls the snapping routine and logs the outcome.
  ''' </summary>
  Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pInFeatureClass As IFeatureClass = Nothing
    Dim pOutFeatureClass As IFeatureClass
    Dim pInParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
    Dim dblDistTolerance As Double
    Dim pRasterDataset As IRasterDataset2 = Nothing
    Dim pTIN As ITin = Nothing
    Dim pDEM As IFeatureClass = Nothing
    Dim pRasterLayer As IRasterLayer = Nothing
    Dim strMessage As String
    Dim strDirOptions As String = String.Empty
    Dim strOutput As String

    Try

      ' This local shadows the field, so Execute works on the caller's values rather than the
      ' definitions cached by Validate.
      Dim m_pParamValues As ESRI.ArcGIS.esriSystem.IArray = paramvalues

      ArcGisHelpers.CheckExtension()

      'Input pour points feature class
      pInParam = m_pParamValues.Element(0)
      m_pInputFeatureLayer = pInParam.Value
      ' A model variable is unwrapped to its actual value first; the same step repeats for each
      ' parameter below.
      If TypeOf (m_pInputFeatureLayer) Is IGPVariable Then m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(m_pInputFeatureLayer)
      m_pGPUtilities.DecodeFeatureLayer(m_pInputFeatureLayer, pInFeatureClass, Nothing) 'lyr is the input feature layer

      pInParam = m_pParamValues.Element(1) 'Input DEM grid ----------------------------------------------------------
      m_pInputFeatureLayer = pInParam.Value
      If TypeOf (m_pInputFeatureLayer) Is IGPVariable Then m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(m_pInputFeatureLayer)
      ' Both accepted DEM types end up as an IRasterDataset2; any other type reports an error
      ' naming the parameter and stops the run.
      If m_pInputFeatureLayer.DataType.Name = "GPRasterLayerType" Then
        pRasterLayer = m_pGPUtilities.OpenDataset(m_pInputFeatureLayer)
        pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)

      ElseIf m_pInputFeatureLayer.DataType.Name = "DERasterDatasetType" Then
        pRasterDataset = m_pGPUtilities.OpenDataset(m_pInputFeatureLayer)

      Else
        message.AddError(2, pInParam.Name & "...Exiting.")
        Exit Sub
      End If

      pInParam = m_pParamValues.Element(2) 'Output Pick point feature class  --------------------------------------------
      m_pInputFeatureLayer = pInParam.Value
      If TypeOf (m_pInputFeatureLayer) Is IGPVariable Then m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(m_pInputFeatureLayer)
      strOutput = m_pInputFeatureLayer.GetAsText
      Dim gpEnv As IGeoProcessorSettings
      gpEnv = envMgr

      ' An existing output is deleted and replaced only when the overwrite-output setting is on;
      ' otherwise the run stops with an error before any work is done.
      If m_pGPUtilities.Exists(m_pInputFeatureLayer) Then
        If gpEnv.OverwriteOutput Then 'true
          message.AddWarning(strOutput & " already exists.  Overwriting.")
          m_pGPUtilities.Delete(m_pInputFeatureLayer)
        Else
          message.AddError(2, strOutput & " Output feature class already exists and overwrite output is FALSE...Exiting")
          Exit Sub
        End If
      End If

      pInParam = m_pParamValues.Element(3) 'Stream direction option ------------------------------------------
      m_pInputFeatureLayer = pInParam.Value
      If TypeOf (m_pInputFeatureLayer) Is IGPVariable Then m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(m_pInputFeatureLayer)
      strDirOptions = m_pInputFeatureLayer.GetAsText

      pInParam = m_pParamValues.Element(4) 'Distance tolerance ------------------------------------------
      m_pInputFeatureLayer = pInParam.Value
      If TypeOf (m_pInputFeatureLayer) Is IGPVariable Then m_pInputFeatureLayer = m_pGPUtilities.UnpackGPValue(m_pInputFeatureLayer)

      ' The tolerance text is converted with CDbl, so "2.5" gives a tolerance of 2.5 DEM units.
      If IsNumeric(m_pInputFeatureLayer.GetAsText) Then
        dblDistTolerance = CDbl(m_pInputFeatureLayer.GetAsText)
      Else
        message.AddError(2, strOutput & "Incorrect InDemGrid value: no tolerance set.")
      End If

      ArcGisHelpers.CheckExtension()

      '' Check for valid licensing ------------------------------------------------------------
      If LookupTables2.ET_CheckOut(LookupTables2.GetET3DLicense()) = False Then
        ArcGisHelpers.ET_TaskEnded("License not available.")
        Exit Sub
      End If

      '---------------------------------------------------------------------------------------------------------------------------------------------------------------------
      ' Log File
      strMessage = ""
      ' Writes an empty start entry under the tool's display name before the work begins.
      Dim logSuccess As Boolean = LogFile.ET_WriteLogEntry("", Me.DisplayName, True)
      '---------------------------------------------------------------------------------------------------------------------------------------------------------------------

      ''Common Option -------------------------------------------------------------
      pOutFeatureClass = ModuleFlags2.ET_GP_CreateSnapPourPoints(pInFeatureClass, pRasterDataset, strOutput, strDirOptions, dblDistTolerance, strMessage)
      If pOutFeatureClass Is Nothing Then
        message.AddError(2, "Error creating " & Me.DisplayName & strMessage)
        logSuccess = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "Error created " & strMessage, Me.DisplayName, True)

        ' Both outcomes finish with an "ENDED: " entry under "GPTasks", so each run's log is
        ' closed the same way.
        logSuccess = LogFile.ET_WriteLogEntry("ENDED: ", "GPTasks", False)

        Exit Sub
      Else
        logSuccess = LogFile.ET_WriteLogEntry("Snap Pour Points FC successfully created.", Me.DisplayName, True)
        logSuccess = LogFile.ET_WriteLogEntry("ENDED: ", "GPTasks", False)


      End If

    Catch
      ' Any unexpected exception during execution is reported as a single error with
      ' Err.Description rather than thrown to the caller.
      message.AddError(2, Me.DisplayName & " Error Function Execute: " & Err.Description)
    End Try
  End Sub

#End Region

    ''' <summary>
    ''' Shared factory that returns a new instance of this tool as an IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXSnapPourPoints()
    End Function
End Class
End Namespace
