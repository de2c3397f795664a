' Defines a geoprocessing tool that splits 3D polylines into pieces by slope, and gives the
' geoprocessing framework its metadata, its seven parameters, its validation and its execution.
' ParameterInfo builds the parameters in a fixed order, and Validate and Execute read them by that
' position: 0 input layer, 1 output feature class, 2 coordinate-system choice, 3 optional
' coordinate-system feature class, 4 segment length, 5 generalization, 6 slope change. Validate
' first runs the generic GPUtilities validation. It then requires Z values on the input and writes
' a field schema into both output parameters. Execute unpacks each value, deletes or rejects
' existing outputs according to the overwrite setting, fills in defaults and passes everything to
' TerrainAnalysis.ET_SplitPolylinesZBySlope.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia

''' <summary>
''' Each instance keeps its own cached parameter list and scratch value, so the framework gets a
''' fresh object from the IXLABEXTool factory at the end of the class.
''' </summary>
Public Class IXLABEXSplitPolylineBySlope
  Implements IGPFunction, IGPToolBackground

  ''' <summary>
  ''' Scratch slot for the value most recently unpacked, reused by both Validate and Execute, so
  ''' what it holds depends on which parameter was handled last.
  ''' </summary>
  Private m_gpValue As IGPValue
  ''' <summary>
  ''' Filled on the first Validate call and reused after that; Execute declares a local with the
  ''' same name that hides this field.
  ''' </summary>
  Private m_Parameters As IArray
  Private m_GPUtilities As GPUtilities

  Public Sub New()
    ' One GPUtilities per tool instance handles unpacking, packing, decoding, existence checks and
    ' deletion for both Validate and Execute.
    m_GPUtilities = New GPUtilities
  End Sub

  Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
    Get
      ' The setter ignores the value, so whether the tool runs in background depends only on
      ' ArcGisHelpers.CanRunInBG.
      Return ArcGisHelpers.CanRunInBG()
    End Get
    Set(value As Boolean)
    End Set
  End Property

  Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
    Get
      Return "Split Polylines by Slope"
    End Get
  End Property

  Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
    Get
      ' The framework identifies the tool through the name object that NameFactory returns for
      ' this index.
      Return CType(NameFactory.GetGPFunctionName(33), ESRI.ArcGIS.esriSystem.IName)
    End Get
  End Property

  Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
    Get
      Return 890
    End Get
  End Property

  Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
    Get
      ' The help file is resolved relative to the application's directory, so the .chm must sit
      ' next to the running assembly.
      Return MyServicesModule.Application.Info.DirectoryPath & "\Surface_Cut_Fill.chm"
    End Get
  End Property

  Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
    Get
      Return "Surface_Cut_Fill.xml"
    End Get
  End Property

  Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
    Get
      ' Identifier the tool is called by in scripts and models, distinct from the DisplayName
      ' shown in dialogs.
      Return "SplitPolylinesBySlope_ET"
    End Get
  End Property

  Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
    Get
      ' Returning Nothing makes the framework build its standard dialog from ParameterInfo.
      Return Nothing 'Use default dialog
    End Get
  End Property

  Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
    ' No parameter gets a custom renderer.
    Return Nothing
  End Function

  Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
    ' When this returns False the framework treats the tool as unlicensed and does not offer it.
    Return LookupTables2.CheckOOLicense()
  End Function

  Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
    Get
      ' If anything in building the list throws, the property returns Nothing rather than a
      ' partial parameter list.
      Try
        Dim [paramArray] As IArray = New ArrayClass

        'Add Polyline Input
        Dim pPLtypeEdit As IGPParameterEdit
        Dim pPolylineFCDomain As IGPFeatureClassDomain
        pPLtypeEdit = New GPParameter
        pPolylineFCDomain = New GPFeatureClassDomain
        ' The domain admits only polyline layers; the need for Z values is checked later in
        ' Validate, not here.
        pPolylineFCDomain.AddType(esriGeometryType.esriGeometryPolyline)
        pPLtypeEdit.DataType = New GPFeatureLayerType
        pPLtypeEdit.Domain = pPolylineFCDomain
        pPLtypeEdit.Value = New GPFeatureLayer
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pPLtypeEdit.DisplayName = "Input Polylines"
        pPLtypeEdit.Name = "Input_Polylines"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

        ' The order of Add calls fixes the indexes that Validate and Execute use, so inserting a
        ' parameter here shifts every later index in both methods.
        [paramArray].Add(pPLtypeEdit)

        'fc
        pPLtypeEdit = New GPParameter
        ' Declared as a DE feature class so that Validate can attach a shape type and field list
        ' before the tool runs.
        pPLtypeEdit.DataType = New DEFeatureClassTypeClass
        pPLtypeEdit.Value = New DEFeatureClass
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        pPLtypeEdit.DisplayName = "Output Split Polylines"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Output_Split_Polylines"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        [paramArray].Add(pPLtypeEdit)

        'OutSpatRef Store the Spatial Reference of the Reference Surface
        pPLtypeEdit = New GPParameter
        pPLtypeEdit.DataType = New GPStringType
        pPLtypeEdit.Value = New GPString
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pPLtypeEdit.DisplayName = "Representative ""Out_Coordinate_System"" Feature Class"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Representative_Output_Feature_Class"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
        ' The coded domain limits the choice to two strings; Execute compares the chosen text to
        ' "Inherit from Input" exactly, so changing a code changes behaviour.
        Dim pCodedDom As IGPCodedValueDomain = New GPCodedValueDomain
        pCodedDom.AddStringCode("Inherit from Input", "Inherit from Input")
        pCodedDom.AddStringCode("Inherit from .dsc", "Inherit from .dsc")
        pPLtypeEdit.Domain = pCodedDom
        [paramArray].Add(pPLtypeEdit)

        'OutSpatRef as Feature Class
        pPLtypeEdit = New GPParameter
        ' Although named for a coordinate system, this is an optional output feature class;
        ' Validate gives it a point schema, and Execute deletes or rejects it if it already
        ' exists.
        pPLtypeEdit.DataType = New DEFeatureClassTypeClass
        pPLtypeEdit.Value = New DEFeatureClass
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
        pPLtypeEdit.DisplayName = "Coordinate System for Output Split Polylines"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Output_Coordinate_System"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(pPLtypeEdit)

        'RequestedSegmentLength as long
        pPLtypeEdit = New GPParameter
        pPLtypeEdit.DataType = New GPLongType
        pPLtypeEdit.Value = New GPLong
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pPLtypeEdit.DisplayName = "Segment Length"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Segment_Length"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        ' Accepts empty or whole values from 0 to 8 inclusive; Execute turns an empty value into
        ' 2.
        Dim pPLDom As IGPNumericDomain = New GPNumericDomain
        pPLDom.AllowEmpty = True
        pPLDom.LowLimit = 0.0
        pPLDom.LowLimitInclusive = True
        pPLDom.SetHighLimit(True, 8.0)
        pPLtypeEdit.Domain = pPLDom
        [paramArray].Add(pPLtypeEdit)

        'Generalization as long
        pPLtypeEdit = New GPParameter
        pPLtypeEdit.DataType = New GPLongType
        pPLtypeEdit.Value = New GPLong
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pPLtypeEdit.DisplayName = "Generalization"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Generalization"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        ' Same range and empty handling as Segment Length; Execute also turns an empty value into
        ' 2 here.
        Dim pGDom As IGPNumericDomain = New GPNumericDomain
        pGDom.AllowEmpty = True
        pGDom.LowLimit = 0.0
        pGDom.LowLimitInclusive = True
        pGDom.SetHighLimit(True, 8.0)
        pPLtypeEdit.Domain = pGDom
        [paramArray].Add(pPLtypeEdit)

        'Slope
        pPLtypeEdit = New GPParameter
        ' No domain is set, so Execute decides what to do with non-numeric text.
        pPLtypeEdit.DataType = New GPDoubleType
        pPLtypeEdit.Value = New GPDouble
        pPLtypeEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
        pPLtypeEdit.DisplayName = "Slope change"
        pPLtypeEdit.Enabled = True
        pPLtypeEdit.Name = "Slope_Change"
        pPLtypeEdit.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
        [paramArray].Add(pPLtypeEdit)

        'return
        Return [paramArray]
      Catch
        ' Callers such as Validate receive Nothing when construction fails.
        Return Nothing
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Called repeatedly while the user edits parameters; it returns messages indexed in parallel
  ''' with the parameters and packs derived schemas back into paramvalues.
  ''' </summary>
  Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
    Dim pPolylineFC As IFeatureClass = Nothing
    Dim msgs As IGPMessages = New GPMessages
    Dim i As Integer
    Dim lc As Long
    Dim pp As IGPParameter
    Dim p As IGPParameter
    Dim sVal As String = String.Empty
    Dim pFields As IFieldsEdit = Nothing
    Dim pfieldE As IFieldEdit = Nothing
    Try
      'initialize parameter
      If m_Parameters Is Nothing Then
        ' ParameterInfo builds a new array on every call, so caching it keeps Validate comparing
        ' against one stable parameter list.
        m_Parameters = Me.ParameterInfo
      End If

      'Use the generic validate
      msgs = m_GPUtilities.InternalValidate(m_Parameters, paramvalues, updateValues, True, envMgr)

      'validate the gp value
      For i = 0 To m_Parameters.Count - 1 Step 1
        'get the parameter
        p = CType(m_Parameters.Element(i), IGPParameter)
        ' paramvalues is assumed to match m_Parameters in order and length, since the loop bound
        ' comes from m_Parameters.Count.
        pp = CType(paramvalues.Element(i), IGPParameter)

        ' Unpacking resolves variables to their underlying value, so the empty and text checks
        ' below see the real content.
        m_gpValue = m_GPUtilities.UnpackGPValue(pp)
        'check if we have a message
        Dim msg As IGPMessage = msgs.GetMessage(i)
        ' Empty parameters are skipped, leaving whatever message the generic validation produced.
        If m_gpValue.IsEmpty Then
          'do nothing
          'Case 1: input
        ElseIf i = 0 AndAlso m_GPUtilities.Exists(m_gpValue) Then
          ' Text containing "|" is shortened by sDropGPLayerName and written back into the value
          ' before it is decoded.
          sVal = m_gpValue.GetAsText
          If sVal.Contains("|") Then
            sVal = WorkspaceTypeResolver.sDropGPLayerName(sVal)
            msg = m_gpValue.SetAsText(sVal)
          End If
          Dim pQueryFilter As IQueryFilter = Nothing
          ' Only the feature class is used here; the query filter is discarded.
          m_GPUtilities.DecodeFeatureLayer(m_gpValue, pPolylineFC, pQueryFilter)
          ' On a non-3D input the error replaces message 0 and Validate returns at once, so later
          ' parameters get no schema on this pass.
          If ArcGisHelpers.ET_FCHasZ(pPolylineFC) = False Then
            msgs.ReplaceError(i, 2, p.DisplayName & ": Must be a 3D feature class")
            Return msgs
          End If
        ElseIf i = 1 Then 'Output Split Polylines
          Dim sFilename As String = m_gpValue.GetAsText
          If sFilename.Contains("|") Then
            sFilename = WorkspaceTypeResolver.sDropGPLayerName(sFilename)
          End If
          ' The file name without extension decides which schema builder is used, or whether the
          ' name is rejected.
          Dim sNameOnly As String = WorkspaceTypeResolver.sGetFileNameNoExtension(sFilename)
          If sNameOnly <> String.Empty Then
            ' The output schema comes from the input's fields, so while the input is empty the
            ' output is skipped on this pass.
            Dim DEpp = CType(paramvalues.Element(0), IGPParameter)
            Dim pDEgpval As IGPValue = m_GPUtilities.UnpackGPValue(DEpp)
            If pDEgpval.IsEmpty Then Continue For
            Dim pde As IDETable = m_GPUtilities.DecodeDETable(pDEgpval)
            Dim pDEFC As IDEFeatureClass = CType(pde, IDEFeatureClass)
            pFields = CType(pde.Fields, IFieldsEdit)
            ' Cloning keeps the added fields out of the input parameter's own field list.
            pFields = CType(CType(pFields, IClone).Clone, IFieldsEdit)
            Dim pfs As IFields = Nothing
            ' Only two names, both read from embedded resources, are accepted; any other name
            ' returns an error. The second must also pass FieldConverter.CheckFileName.
            Select Case sNameOnly
              Case EmbeddedResources.GetString(2614)
                pfs = WorkspaceTypeResolver.CreateETSplitPolyLineFCFieldsV10(CType(pFields, IFields))
              Case EmbeddedResources.GetString(2724)
                Dim bValidName As Boolean = True
                If FieldConverter.CheckFileName(sFilename, bValidName) AndAlso Not bValidName Then
                  msgs.ReplaceError(i, 2, p.DisplayName & " must be a valid ET_SplitPolylines...feature class")
                  Return msgs
                End If
                pfs = WorkspaceTypeResolver.CreateFenlaNiaSPLitPolyLineFCFields(CType(pFields, IFields))
              Case Else
                msgs.ReplaceError(i, 2, p.DisplayName & " must be a valid ET_SplitPolylines...feature class")
                Return msgs
            End Select
            ' If the builder returns Nothing, the fields below are added to the cloned input
            ' fields instead.
            If Not pfs Is Nothing Then
              pFields = CType(pfs, IFieldsEdit)
            End If

            ' Each block below adds its field only when FindField returns -1, so names already
            ' present are not added twice. Together they can add eleven fields: eight double, one
            ' string and two integer.
            lc = pFields.FindField(EmbeddedResources.GetString(9626))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(9626)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(9652))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(9652)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(9671))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(9671)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(9682))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(9682)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59352))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59352)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59365))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59365)
              pfieldE.Type = esriFieldType.esriFieldTypeString
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59384))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59384)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59403))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59403)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59422))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59422)
              pfieldE.Type = esriFieldType.esriFieldTypeDouble
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59433))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59433)
              pfieldE.Type = esriFieldType.esriFieldTypeInteger
              pFields.AddField(CType(pfieldE, IField))
            End If

            lc = pFields.FindField(EmbeddedResources.GetString(59448))
            If lc = -1 Then
              pfieldE = New Field
              pfieldE.Name = EmbeddedResources.GetString(59448)
              pfieldE.Type = esriFieldType.esriFieldTypeInteger
              pFields.AddField(CType(pfieldE, IField))
            End If

            ' The output value is cloned, set to polyline with the assembled fields and packed
            ' back into paramvalues, so the framework and downstream tools see the schema before
            ' execution.
            Dim pgpval As IGPValue = CType(CType(m_gpValue, IClone).Clone, IGPValue)
            pDEFC = CType(pgpval, IDEFeatureClass)
            pDEFC.ShapeType = esriGeometryType.esriGeometryPolyline
            pde = CType(pDEFC, IDETable)
            pde.Fields = CType(pFields, IFields)
            pgpval = CType(pde, IGPValue)
            m_GPUtilities.PackGPValue(pgpval, pp)
          End If
        ElseIf i = 3 Then
          ' Parameter 3 starts from an empty field collection rather than from the input's fields;
          ' it can receive four fields: one geometry, two double and one string.
          pFields = New Fields

          lc = pFields.FindField(EmbeddedResources.GetString(56796))
          If lc = -1 Then
            pfieldE = New Field
            pfieldE.Name = EmbeddedResources.GetString(56796)
            pfieldE.Type = esriFieldType.esriFieldTypeGeometry
            pFields.AddField(CType(pfieldE, IField))
          End If

          lc = pFields.FindField(EmbeddedResources.GetString(10716))
          If lc = -1 Then
            pfieldE = New Field
            pfieldE.Name = EmbeddedResources.GetString(10716)
            pfieldE.Type = esriFieldType.esriFieldTypeDouble
            pFields.AddField(CType(pfieldE, IField))
          End If

          lc = pFields.FindField(EmbeddedResources.GetString(50243))
          If lc = -1 Then
            pfieldE = New Field
            pfieldE.Name = EmbeddedResources.GetString(50243)
            pfieldE.Type = esriFieldType.esriFieldTypeString
            pFields.AddField(CType(pfieldE, IField))
          End If

          lc = pFields.FindField(EmbeddedResources.GetString(59459))
          If lc = -1 Then
            pfieldE = New Field
            pfieldE.Name = EmbeddedResources.GetString(59459)
            pfieldE.Type = esriFieldType.esriFieldTypeDouble
            pFields.AddField(CType(pfieldE, IField))
          End If

          Dim pgpval As IGPValue = CType(CType(m_gpValue, IClone).Clone, IGPValue)
          Dim pdFC As IDEFeatureClass = CType(pgpval, IDEFeatureClass)
          ' This output is declared as points, unlike the polyline output of parameter 1.
          pdFC.ShapeType = esriGeometryType.esriGeometryPoint

          Dim pde As IDETable = CType(pdFC, IDETable)
          pde.Fields = CType(pFields, IFields)

          pgpval = CType(pde, IGPValue)
          ' Packing writes the point schema back into the parameter that the framework holds.
          m_GPUtilities.PackGPValue(pgpval, pp)
        End If
      Next
      'return the messages
      Return msgs

    Catch
      ' Any exception in validation becomes a single error message instead of propagating to the
      ' framework.
      msgs.AddError(2, "Unexpected Error" & Err.Description & EmbeddedResources.GetString(50265))
      Return msgs
    End Try
  End Function

  ''' <summary>
  ''' Reads the seven parameters by position, handles existing outputs, applies defaults, runs the
  ''' split and logs the outcome; every failure is reported through message or a shown message box.
  ''' </summary>
  Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pPolylineLayer As IFeatureClass = Nothing
    Dim pOutput As IFeatureClass
    Try
      'Set parameters
      Dim m_Parameters As IArray = paramvalues
      ' The environment is initialized before any parameter is read.
      ArcGisHelpers.InitializeEnvironment()

      'Input Polyline input
      Dim p As IGPParameter = CType(m_Parameters.Element(0), IGPParameter)
      m_gpValue = p.Value
      ' Values coming from models can be variables; unpacking yields the concrete value
      ' underneath.
      Dim pvar As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim pQueryFilter As IQueryFilter = Nothing
      ' pPolylineLayer receives the input feature class; the query filter is not passed on to the
      ' processing step.
      m_GPUtilities.DecodeFeatureLayer(m_gpValue, pPolylineLayer, pQueryFilter)

      'Case 2: Output Split Polyline
      p = CType(m_Parameters.Element(1), IGPParameter)
      m_gpValue = p.Value
      Dim pvar1 As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar1 IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If

      Dim sOutputName As String = m_gpValue.GetAsText
      Dim ID As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

      ' An existing output is deleted, with a warning, only when the overwrite setting is on;
      ' otherwise Execute stops with an error before any processing.
      If m_GPUtilities.Exists(m_gpValue) Then
        If ID.OverwriteOutput Then
          'warning message
          message.AddWarning(sOutputName & ": This output already exists and will be overwritten.")
          'delete the output if it exists
          m_GPUtilities.Delete(m_gpValue)
        Else
          'Do not set the environment. Send back an error message
          message.AddError(2, sOutputName & ": This output already exists. Please specify another name or enable overwrite.")
          Return
        End If
      End If

      'Case 3: Reference Output Coordinate System
      p = CType(m_Parameters.Element(2), IGPParameter)
      m_gpValue = p.Value
      Dim pvar4 As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar4 IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim sReferenceOutputCoordinateSystem As String = m_gpValue.GetAsText
      Dim sOutput_Coordinate_System As Boolean = False
      ' True only for the exact text "Inherit from Input"; "Inherit from .dsc" or any other text
      ' yields False.
      If sReferenceOutputCoordinateSystem = "Inherit from Input" Then
        sOutput_Coordinate_System = True
      Else
        sOutput_Coordinate_System = False
      End If

      'Case 4: Output Coordinate System
      p = CType(m_Parameters.Element(3), IGPParameter)
      m_gpValue = p.Value
      If TypeOf m_gpValue Is IGPVariable Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim StrOutputCoordinateSystem As String = m_gpValue.GetAsText
      ' A non-zero length converts to True, so the existence check runs only when a path was
      ' given.
      If Len(StrOutputCoordinateSystem) Then
        If m_GPUtilities.Exists(m_gpValue) Then
          If ID.OverwriteOutput Then
            'warning message
            message.AddWarning(sOutputName & ": This output already exists and will be overwritten.")
            'delete the output if it exists
            m_GPUtilities.Delete(m_gpValue)
          Else
            'Do not set the environment. Send back an error message
            message.AddError(2, sOutputName & ": This output already exists. Please specify another name or enable overwrite.")
            Return
          End If
        End If
      End If

      'Case 5: Segment Length
      p = CType(m_Parameters.Element(4), IGPParameter)
      m_gpValue = p.Value
      Dim pvar5 As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar5 IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim LngAreaInM As Integer
      ' Empty text gives the default of 2; otherwise CInt converts the text, and non-numeric text
      ' throws into the final Catch.
      If Len(m_gpValue.GetAsText) = 0 Then
        LngAreaInM = 2
      Else
        LngAreaInM = CInt(m_gpValue.GetAsText)
      End If

      'Case 6: Generalization
      p = CType(m_Parameters.Element(5), IGPParameter)
      m_gpValue = p.Value
      Dim pvar6 As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar6 IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim LngGeneralizationInM As Integer
      ' Same default of 2 as the segment length when no value is given.
      If Len(m_gpValue.GetAsText) = 0 Then
        LngGeneralizationInM = 2
      Else
        LngGeneralizationInM = CInt(m_gpValue.GetAsText)
      End If

      'Case 7: Slope change
      p = CType(m_Parameters.Element(6), IGPParameter)
      m_gpValue = p.Value
      Dim pvar7 As IGPVariable = TryCast(m_gpValue, IGPVariable)
      If pvar7 IsNot Nothing Then
        m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
      End If
      Dim DblSlopeChangeIntervalInM As Double
      ' Any text that IsNumeric rejects, including an empty value, becomes -1000000000.0 and is
      ' passed on unchanged.
      If IsNumeric(m_gpValue.GetAsText) Then
        DblSlopeChangeIntervalInM = CDbl(m_gpValue.GetAsText)
      Else
        DblSlopeChangeIntervalInM = -1000000000.0
      End If

      Dim pTempFeatureClass As IFeatureClass = Nothing

      ' Processing runs only when 2 * SecondaryIndexes(5) + SecondaryIndexes(2) +
      ' SecondaryIndexes(9) equals 10; otherwise the same extension message is shown and Execute
      ' ends without adding a geoprocessing error.
      If Not 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
        If Not LookupTables2.CheckExtension(LookupTables2.GetExtensionCode()) Then
          ArcGisHelpers.ShowMessage("Extension Missing or Incorrect, verify your settings.")
          Return
        End If

        ' Text from embedded resources, passed to the processing call and appended to the failure
        ' messages.
        Dim sSpatialReference As String = EmbeddedResources.GetString(50592)
        Dim r1 As String = "SplitPolylines by slope"
        Dim r2 As String = DisplayName
        Dim r3 As Boolean = True
        ' A start entry is logged before processing begins.
        LogFile.ET_WriteLogEntry(r1, r2, r3)

        ' Receives the input class, the output name, both lengths, the slope value, the resource
        ' text, the inherit flag and the optional coordinate-system path.
        pOutput = TerrainAnalysis.ET_SplitPolylinesZBySlope(pPolylineLayer,
                                                 sOutputName,
                                                 LngAreaInM,
                                                 LngGeneralizationInM,
                                                 CDbl(DblSlopeChangeIntervalInM),
                                                 sSpatialReference,
                                                 sOutput_Coordinate_System,
                                                 StrOutputCoordinateSystem, pTempFeatureClass)
        ' A Nothing result counts as failure: an error is reported to the framework and two log
        ' entries are written before returning.
        If pOutput Is Nothing Then
          message.AddError(2, "Å An intermediate processing step has failed. " & DisplayName & sSpatialReference)
          LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "Å An intermediate processing step has failed. " & sSpatialReference, DisplayName, True)
          LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), "print", False)
          Return
        End If

        ' On success only log entries are written; nothing is added to the message list.
        LogFile.ET_WriteLogEntry("ET_Progressor.TotalProgressValue=ET_Progressor.MaxValue", DisplayName, True)
        LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), "print", False)
      Else
        ArcGisHelpers.ShowMessage("Extension Missing or Incorrect, verify your settings.")
        Exit Sub
      End If
    Catch
      ' Exceptions from parsing or processing become one error built from Err.Description.
      message.AddError(2, Me.DisplayName & " has stopped because: " & Err.Description)
    End Try
    Return
  End Sub


    ''' <summary>
    ''' Each call returns a new instance, so no cached parameters or scratch values carry over
    ''' between uses of the tool.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXSplitPolylineBySlope()
    End Function
End Class
End Namespace
