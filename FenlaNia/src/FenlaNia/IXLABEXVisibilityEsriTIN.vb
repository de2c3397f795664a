' Defines an ArcGIS geoprocessing tool that takes two feature layers (the first limited to
' points), a TIN, an output feature class, two numeric field choices, a boolean and two doubles,
' and hands them to TerrainAnalysis.ET_VisibilityEsriTin. The geoprocessing framework reads
' ParameterInfo for the parameter list, calls Validate while values are edited, then calls
' Execute. Both Validate and Execute address parameters by position, so the order in which
' ParameterInfo adds them (0 to 8) is a contract shared by all three. The field pInVal is scratch
' space reused by both Validate and Execute, and pParamsEx caches the parameter definitions
' between Validate calls.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Implements IGPFunction for the tool contract and IGPToolBackground so the framework can ask
''' whether the tool may run as a background process; IXLABEXTool at the end is its factory.
''' </summary>
Public Class IXLABEXVisibilityEsriTIN
    Implements IGPFunction
    Implements IGPToolBackground

#Region "Class Members ..."
    ''' <summary>
    ''' Scratch holder for whichever parameter value is being read. It is overwritten for every
    ''' parameter in both Validate and Execute, so it carries no meaning between calls.
    ''' </summary>
    Dim pInVal As IGPValue
    ''' <summary>
    ''' Parameter definitions built once by ParameterInfo on the first Validate call and reused
    ''' afterwards; Execute declares a local of the same name instead of touching this field.
    ''' </summary>
    Dim pParamsEx As IArray
    ''' <summary>
    ''' Shared GPUtilities instance used for unpacking, decoding, existence checks, deletion and
    ''' packing of parameter values throughout the class.
    ''' </summary>
    Dim pGPUtils As GPUtilities = New GPUtilities
#End Region

#Region "Class Defintion Properties ..."

    ''' <summary>
    ''' The setter ignores the assigned value, so the answer is decided only by ArcGisHelpers at
    ''' each read.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground

        Get
            Return ArcGisHelpers.IsBackgroundProcessingAllowed()
        End Get
        Set(ByVal value As Boolean)
        End Set

    End Property

    ''' <summary>
    ''' Returns Nothing, so no custom dialog class is supplied for this tool.
    ''' </summary>
    Private ReadOnly Property DialogCLSID As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID

        Get
            Return Nothing
        End Get

    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName

        Get
            Return EmbeddedResources.GetResourceString(30046)
        End Get

    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName

        Get
            ' The function name object comes from NameFactory by a fixed index; it is cast to
            ' IName because the interface property returns that type.
            Return CType(NameFactory.GetFunctionName(47), IName)
        End Get

    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext

        Get
            Return 420
        End Get

    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile

        Get
            ' The help file path is the application directory with the resource text appended
            ' directly, with no separator inserted between them.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetResourceString(12139)
        End Get

    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile

        Get
            Return EmbeddedResources.GetResourceString(65963)
        End Get

    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name

        Get
            Return EmbeddedResources.GetResourceString(14655)
        End Get

    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

#End Region

#Region "Class Function Methods"

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2.ProductLicensed.
        Return LookupTables2.ProductLicensed()
    End Function

    ''' <summary>
    ''' Builds the nine parameter definitions. The order of the Add calls fixes the indexes used by
    ''' Validate and Execute: 0 first layer, 1 second layer, 2 TIN, 3 output feature class, 4 ID
    ''' field, 5 offset field, 6 boolean, 7 target offset, 8 Z factor. Any exception while building
    ''' returns Nothing.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            'UID
            Dim pUID As UID = New UIDClass
            Try

                ' This one UID is assigned as ControlCLSID to both field parameters below, so both
                ' use the same control class.
                pUID.Value = EmbeddedResources.GetResourceString(52145)

                'Define an Array to collect all of the in-coming parameters
                Dim pParameters As IArray = New ESRI.ArcGIS.esriSystem.Array

                'Input Feature Layer
                Dim pInputFeatureLayer As IGPParameterEdit = New GPParameter
                Dim pInputFeatureLayerDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                ' The domain admits only point geometry, so this first layer accepts point feature
                ' layers only; the second layer below has no domain and accepts any geometry.
                pInputFeatureLayerDomain.AddType(esriGeometryType.esriGeometryPoint)
                pInputFeatureLayer.DataType = New GPFeatureLayerType
                pInputFeatureLayer.Domain = pInputFeatureLayerDomain
                pInputFeatureLayer.Value = New GPFeatureLayer
                pInputFeatureLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pInputFeatureLayer.DisplayName = EmbeddedResources.GetResourceString(66018)
                pInputFeatureLayer.Name = EmbeddedResources.GetResourceString(66053)
                pInputFeatureLayer.Enabled = True
                pInputFeatureLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pInputFeatureLayer)

                'Input Observer Layer 
                pInputFeatureLayer = New GPParameter()
                pInputFeatureLayer.DataType = New GPFeatureLayerType
                pInputFeatureLayer.Value = New GPFeatureLayer
                pInputFeatureLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pInputFeatureLayer.DisplayName = EmbeddedResources.GetResourceString(66088)
                pInputFeatureLayer.Name = EmbeddedResources.GetResourceString(66117)
                pInputFeatureLayer.Enabled = True
                pInputFeatureLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pInputFeatureLayer)

                'Input TIN dataset
                Dim pInputTin As IGPParameterEdit = New GPParameter
                pInputTin.DataType = New DETinType
                ' This assignment replaces the DETinType set just before, so the parameter's
                ' declared data type ends up as the TIN layer type.
                pInputTin.DataType = New GPTinLayerType
                pInputTin.Value = New DETin
                pInputTin.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pInputTin.DisplayName = EmbeddedResources.GetResourceString(49847)
                pInputTin.Enabled = True
                pInputTin.Name = EmbeddedResources.GetResourceString(49866)
                pInputTin.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pInputTin)

                'Output Feature class
                Dim pOutputFeatureClass As IGPParameterEdit = New GPParameter
                pOutputFeatureClass.DataType = New DEFeatureClassType
                pOutputFeatureClass.Value = New DEFeatureClass
                pOutputFeatureClass.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pOutputFeatureClass.DisplayName = EmbeddedResources.GetResourceString(49885)
                pOutputFeatureClass.Enabled = True
                pOutputFeatureClass.Name = EmbeddedResources.GetResourceString(49926)
                pOutputFeatureClass.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pOutputFeatureClass)

                'Observer ID Field
                Dim pObserverIDField As IGPParameterEdit = New GPParameterClass
                Dim pFieldType As IGPDataType = New ESRI.ArcGIS.Geodatabase.FieldType
                pObserverIDField.DataType = pFieldType
                Dim pObserverIDFieldDomain As IGPFieldDomain = New GPFieldDomain()
                ' The four AddType calls restrict the choice to numeric fields: small integer,
                ' integer, single and double.
                pObserverIDFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pObserverIDFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pObserverIDFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pObserverIDFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pObserverIDField.Domain = pObserverIDFieldDomain
                pObserverIDField.Value = New [Field]
                pObserverIDField.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pObserverIDField.DisplayName = EmbeddedResources.GetResourceString(66146)
                pObserverIDField.Enabled = True
                ' The dependency string must equal the Name given to parameter 0, so the field
                ' list is drawn from the first feature layer's fields.
                pObserverIDField.AddDependency(EmbeddedResources.GetResourceString(66053))
                pObserverIDField.Name = EmbeddedResources.GetResourceString(66189)
                pObserverIDField.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pObserverIDField.ControlCLSID = pUID
                pParameters.Add(pObserverIDField)

                'Observer 1 Offset Field
                Dim pObserver1OffsetField As IGPParameterEdit = New GPParameterClass
                Dim pObserver1FieldType As IGPDataType = New ESRI.ArcGIS.Geodatabase.FieldType
                pObserver1OffsetField.DataType = pObserver1FieldType
                Dim pObserver1FieldDomain As IGPFieldDomain = New GPFieldDomain()
                pObserver1FieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pObserver1FieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pObserver1FieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pObserver1FieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pObserver1OffsetField.Domain = pObserver1FieldDomain
                pObserver1OffsetField.Value = New [Field]
                pObserver1OffsetField.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pObserver1OffsetField.DisplayName = EmbeddedResources.GetResourceString(66232)
                pObserver1OffsetField.Enabled = True
                ' This dependency matches the Name of parameter 1, so the offset field is chosen
                ' from the second layer, not the first.
                pObserver1OffsetField.AddDependency(EmbeddedResources.GetResourceString(66117))
                pObserver1OffsetField.Name = EmbeddedResources.GetResourceString(66271)
                pObserver1OffsetField.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pObserver1OffsetField.ControlCLSID = pUID
                pParameters.Add(pObserver1OffsetField)

                'Analyze Target Visibility
                Dim pAnalyzeTargetVisibility As IGPParameterEdit = New GPParameter
                Dim pBooleanType As IGPDataType = New GPBooleanType
                pAnalyzeTargetVisibility.DataType = pBooleanType
                pAnalyzeTargetVisibility.Value = New GPBoolean
                pAnalyzeTargetVisibility.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pAnalyzeTargetVisibility.DisplayName = EmbeddedResources.GetResourceString(63678)
                pAnalyzeTargetVisibility.Enabled = True
                pAnalyzeTargetVisibility.Name = EmbeddedResources.GetResourceString(63717)
                ' Parameters 6, 7 and 8 are optional; Execute supplies defaults for 7 and 8 when
                ' they are empty.
                pAnalyzeTargetVisibility.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pAnalyzeTargetVisibility)


                'Target Offset value
                Dim pTargetOffset As IGPParameterEdit = New GPParameter
                Dim pTargetOffsetType As IGPDataType = New GPDoubleType
                pTargetOffset.DataType = pTargetOffsetType
                pTargetOffset.Value = New GPDouble
                pTargetOffset.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pTargetOffset.DisplayName = EmbeddedResources.GetResourceString(63756)
                pTargetOffset.Enabled = True
                pTargetOffset.Name = EmbeddedResources.GetResourceString(63799)
                pTargetOffset.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pTargetOffset)

                'Z factor value
                Dim pZFactor As IGPParameterEdit = New GPParameter
                Dim pZFactorType As IGPDataType = New GPDoubleType
                pZFactor.DataType = pZFactorType
                pZFactor.Value = New GPDouble
                pZFactor.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pZFactor.DisplayName = EmbeddedResources.GetResourceString(63842)
                pZFactor.Enabled = True
                pZFactor.Name = EmbeddedResources.GetResourceString(63887)
                pZFactor.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pZFactor)

                Return pParameters

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard InternalValidate first, then adds tool-specific checks by parameter index.
    ''' It strips a path extension from input text, rejects a third input that is not one of two
    ''' accepted data types, and gives the output parameter a schema built from the first layer's
    ''' fields. The messages it returns hold one entry per parameter.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pInputFC As IFeatureClass = Nothing
        Dim pObserversFC As IFeatureClass = Nothing
        Dim pMessage As IGPMessage
        Dim pParamMessages As IGPMessages = New GPMessagesClass
        Dim pGPParam As IGPParameter
        Dim strOBSID As String = String.Empty

        Try
            ' Definitions are built only once and then kept in the field for later Validate calls.
            If pParamsEx Is Nothing Then
                pParamsEx = Me.ParameterInfo
            End If

            ' Produces the per-parameter message array that the loop below reads by index and
            ' overwrites with ReplaceError.
            pParamMessages = pGPUtils.InternalValidate(pParamsEx, paramvalues, updateValues, True, envMgr)

            Dim iCounter As Integer

            ' The loop walks the definitions, so paramvalues must have at least as many elements
            ' as pParamsEx.
            For iCounter = 0 To pParamsEx.Count - 1
                pGPParam = pParamsEx.Element(iCounter)
                pInVal = pGPUtils.UnpackGPValue(paramvalues.Element(iCounter))
                'Get a message associated with the current parameter
                pMessage = pParamMessages.GetMessage(iCounter)
                ' Empty values get no custom checks and keep whatever message InternalValidate
                ' gave them.
                If (Not pInVal.IsEmpty) Then

                    If iCounter = 0 Then  'Input Feature layer
                        If (pGPUtils.Exists(pInVal)) Then
                            Dim strInput As String = pInVal.GetAsText()

                            ' When the text contains the resource marker, the extension is removed
                            ' and written back into the value before the layer is decoded.
                            If (strInput.Contains(EmbeddedResources.GetResourceString(49799))) Then
                                strInput = WorkspaceTypeResolver.ET_RemovePathExtension(strInput)
                                pInVal.SetAsText(strInput)
                            End If
                            ' The decoded feature class is only held in a local variable; the
                            ' schema step for index 3 re-reads parameter 0 itself.
                            pGPUtils.DecodeFeatureLayer(pInVal, pInputFC, Nothing)
                        End If

                    ElseIf iCounter = 1 Then
                        If (pGPUtils.Exists(pInVal)) Then
                            Dim strInput As String = pInVal.GetAsText()

                            If (strInput.Contains(EmbeddedResources.GetResourceString(49799))) Then
                                strInput = WorkspaceTypeResolver.ET_RemovePathExtension(strInput)
                                Dim pRetGPMessage As IGPMessage = pInVal.SetAsText(strInput)
                            End If
                            pGPUtils.DecodeFeatureLayer(pInVal, pObserversFC, Nothing)
                        End If

                    ElseIf iCounter = 2 Then
                        If (pGPUtils.Exists(pInVal)) Then
                            Dim strInput As String = pInVal.GetAsText()

                            ' The stripped text is applied to the value; the message returned by
                            ' SetAsText is kept in a local and not inspected.
                            If (strInput.Contains(EmbeddedResources.GetResourceString(49799))) Then
                                strInput = WorkspaceTypeResolver.ET_RemovePathExtension(strInput)
                                Dim pRetGPMessage As IGPMessage = pInVal.SetAsText(strInput)
                            End If
                            ' Validate to check if given input is a valid TIN Dataset
                            If (pInVal.DataType.Name = EmbeddedResources.GetResourceString(50099) _
                            Or pInVal.DataType.Name = EmbeddedResources.GetResourceString(50120) = True) Then

                            Else
                                ' Error code 2 replaces the standard message for this parameter
                                ' when the data type name matches neither accepted type name.
                                pParamMessages.ReplaceError(iCounter, 2, pGPParam.Name + EmbeddedResources.GetResourceString(50131))
                            End If
                        End If

                    ElseIf iCounter = 3 Then  ' Output Feature class 
                        ' The output is handled whether or not it exists yet, because only its
                        ' text and workspace type are needed here.
                        Dim strInput As String = pInVal.GetAsText()

                        If (strInput.Contains(EmbeddedResources.GetResourceString(49799))) Then
                            strInput = WorkspaceTypeResolver.ET_RemovePathExtension(strInput)
                        End If

                        ' An empty result skips the schema work entirely and leaves the output
                        ' value unchanged.
                        Dim pTestType As String = WorkspaceTypeResolver.ET_TestOutputWorkspaceType(strInput)
                        If pTestType <> String.Empty Then

                            Dim pObserverParam As IGPParameter = paramvalues.Element(0)
                            Dim pObserverGPValue As IGPValue = pGPUtils.UnpackGPValue(pObserverParam)
                            ' With no first layer chosen yet there are no source fields, so the
                            ' output schema is skipped and the loop moves on to the next
                            ' parameter.
                            If pObserverGPValue.IsEmpty Then Continue For
                            Dim pObserverFc As IDETable = pGPUtils.DecodeDETable(pObserverGPValue)
                            Dim pObserverDEFC As IDEFeatureClass = CType(pObserverFc, IDEFeatureClass)

                            Dim pObserverFields As IFieldsEdit = CType(pObserverFc.Fields, IFieldsEdit)
                            ' The field set is cloned so that the filtering and the added field
                            ' below act on a copy, not on the input table's own fields.
                            Dim pClassInputClone As IClone = CType(pObserverFields, IClone)
                            Dim pInputFields As IFieldsEdit = pClassInputClone.Clone()
                            Dim pOptInputFields As IFields = Nothing
                            Select Case pTestType
                                ' The workspace type picks which field filter runs; the two
                                ' accepted types use different WorkspaceTypeResolver filters.
                                Case EmbeddedResources.GetResourceString(2614)
                                    pOptInputFields = WorkspaceTypeResolver.ET_ESRI_TIN_Visibility_ValidateFieldDefs(CType(pInputFields, IFields))
                                Case EmbeddedResources.GetResourceString(2724)
                                    Dim bIsEnterpriseGDB As Boolean = True
                                    ' An error is raised only when the lookup succeeds and reports
                                    ' a non-enterprise geodatabase; a failed lookup falls through
                                    ' to the ID-only filter.
                                    If FieldConverter.TryGetIsEnterpriseGDB(strInput, bIsEnterpriseGDB) = True Then
                                        If bIsEnterpriseGDB = False Then
                                            pParamMessages.ReplaceError(iCounter, 2, pGPParam.DisplayName + EmbeddedResources.GetResourceString(51285))
                                            ' Exit For stops the custom checks, so parameters 4 to
                                            ' 8 receive only the messages from InternalValidate.
                                            Exit For
                                        End If
                                    End If
                                    pOptInputFields = WorkspaceTypeResolver.ET_ESRI_TIN_Visibility_ValidateFieldDefIDOnly(CType(pInputFields, IFields))
                                Case Else
                                    ' Any other workspace type text gets an error and also ends
                                    ' the custom checks.
                                    pParamMessages.ReplaceError(iCounter, 2, pGPParam.DisplayName + EmbeddedResources.GetResourceString(51654))
                                    Exit For
                            End Select
                            ' A filter returning Nothing leaves the unfiltered clone in place.
                            If Not (pOptInputFields Is Nothing) Then
                                pInputFields = CType(pOptInputFields, IFieldsEdit)
                            End If

                            ' FindField returns -1 when the name is absent. In that case a double
                            ' field with the resource name is appended, so the output schema
                            ' contains that field exactly once.
                            Dim iFldIndex As Long = pInputFields.FindField(EmbeddedResources.GetResourceString(66310))
                            If iFldIndex = -1 Then
                                Dim pNewField As IFieldEdit = New Field()
                                pNewField.Name = EmbeddedResources.GetResourceString(66310)
                                pNewField.Type = esriFieldType.esriFieldTypeDouble
                                pInputFields.AddField(CType(pNewField, IField))
                            End If

                            Dim pDEFC As IDEFeatureClass
                            Dim pDETable As IDETable
                            ' The current output value is cloned, and the clone receives the shape
                            ' type from the first layer's feature class and the prepared fields.
                            Dim pNewClone As IClone = CType(pInVal, IClone)
                            Dim pOutputFC As IGPValue = CType(pNewClone.Clone, IGPValue)

                            pDEFC = CType(pOutputFC, IDEFeatureClass)
                            pDEFC.ShapeType = pObserverDEFC.ShapeType
                            pDETable = CType(pDEFC, IDETable)
                            pDETable.Fields = CType(pInputFields, IFields)
                            pOutputFC = CType(pDETable, IGPValue)
                            ' The clone is packed back into paramvalues at this index, which is
                            ' how the derived schema reaches the framework.
                            pGPUtils.PackGPValue(pOutputFC, paramvalues.Element(iCounter))
                        End If

                    End If
                End If
            Next

            Return pParamMessages
        Catch ex As Exception
            ' Any exception is turned into one error with code 2 that includes Err.Description,
            ' and the messages gathered so far are still returned.
            pParamMessages.AddError(2, EmbeddedResources.GetResourceString(50258) & Err.Description & EmbeddedResources.GetResourceString(50265))
            Return pParamMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads the nine parameters in the ParameterInfo order, unwrapping variables, then resolves
    ''' the TIN, clears or refuses an existing output, and applies defaults. It runs two
    ''' lookup-table checks, calls TerrainAnalysis.ET_VisibilityEsriTin and logs the outcome. Every
    ''' failure adds an error with code 2 to the message list and ends the run.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim pInputFC As IFeatureClass = Nothing
        Dim pObserversFC As IFeatureClass = Nothing
        Dim pInputTin As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim pOutputFC As IFeatureClass = Nothing
        Dim pGPParam As IGPParameter

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pParamsEx As IArray = paramvalues
            Dim bIsValid As Boolean

            ' The environment is initialised before any parameter is decoded.
            Call ArcGisHelpers.InitializeEnvironment()

            'ArcToolbox. Select Input Observer Points 
            pGPParam = paramvalues.Element(0)
            pInVal = pGPParam.Value
            ' A value wrapped as a variable is unwrapped first; the same step is repeated for
            ' every parameter read below.
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            ' The decoded feature class is written back through the ByRef argument into pInputFC.
            pGPUtils.DecodeFeatureLayer(pInVal, pInputFC, Nothing)

            'ArcToolbox. Observer Points 
            pGPParam = paramvalues.Element(1)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            pGPUtils.DecodeFeatureLayer(pInVal, pObserversFC, Nothing)

            'Input TIN dataset
            pGPParam = paramvalues.Element(2)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim pDataset As IDataset

            ' A TIN dataset is opened only when it exists. A TIN layer is decoded directly. Any
            ' other type adds an error and ends the run.
            If (pInVal.DataType.Name = EmbeddedResources.GetResourceString(50120)) Then
                ' The existence check comes before opening, so a missing dataset produces an error
                ' message instead of a failed open.
                If (pGPUtils.Exists(pInVal) = True) Then
                    pDataset = pGPUtils.OpenDataset(pInVal)
                    pInputTin = CType(pDataset, ESRI.ArcGIS.Geodatabase.ITin)
                Else
                    message.AddError(2, pGPParam.Name + EmbeddedResources.GetResourceString(50284))
                    Exit Sub
                End If
            ElseIf (pInVal.DataType.Name = EmbeddedResources.GetResourceString(50099)) Then
                ' For a layer the TIN comes from the layer's Dataset property rather than from
                ' opening a path.
                Dim pLayer As ITinLayer = CType(pGPUtils.DecodeLayer(pInVal), ITinLayer)
                pInputTin = CType(pLayer.Dataset, ESRI.ArcGIS.Geodatabase.ITin)
            Else
                message.AddError(2, pGPParam.Name + EmbeddedResources.GetResourceString(50284))
                Exit Sub
            End If

            'Output Feature class 
            pGPParam = paramvalues.Element(3)
            pInVal = pGPParam.Value

            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim strOutput As String
            strOutput = pInVal.GetAsText()
            Dim theEnv As IGeoProcessorSettings
            theEnv = envMgr
            ' An existing output is deleted with a warning only when overwrite is enabled.
            ' Otherwise an error is added and the run ends.
            If (pGPUtils.Exists(pInVal)) Then
                ' OverwriteOutput is read through the environment manager cast to
                ' IGeoProcessorSettings.
                If (theEnv.OverwriteOutput = True) Then
                    message.AddWarning(strOutput + EmbeddedResources.GetResourceString(50343))
                    pGPUtils.Delete(pInVal)
                Else
                    message.AddError(2, strOutput + EmbeddedResources.GetResourceString(50406))
                    Exit Sub
                End If
            End If

            'Observer ID Field
            pGPParam = paramvalues.Element(4)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            ' The field names are passed on as plain text; no check here confirms that they exist
            ' on either layer.
            Dim strOBS_ID As String = pInVal.GetAsText()

            'Obserer 1 Offset Field
            pGPParam = paramvalues.Element(5)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim strOBS1_Offset As String = pInVal.GetAsText()

            'Analyze Target's visibility Boolean
            pGPParam = paramvalues.Element(6)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim pAnalyzeTargetsBool As Boolean
            Dim pAnalyzeTarget As IGPBoolean = pInVal
            ' The boolean's Value is used as read, with no empty check, unlike parameters 7 and 8.
            pAnalyzeTargetsBool = pAnalyzeTarget.Value

            'Target Offset Value
            pGPParam = paramvalues.Element(7)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim dTargetOffset As Double
            If (pInVal.IsEmpty) Then
                ' An empty target offset becomes 0.13; otherwise the text is converted to Double,
                ' for example "2" gives 2.0. Text that does not convert throws and is reported by
                ' the Catch below.
                dTargetOffset = 0.13
            Else
                dTargetOffset = pInVal.GetAsText()
            End If

            'Z factor 
            pGPParam = paramvalues.Element(8)
            pInVal = pGPParam.Value
            If (TypeOf (pInVal) Is IGPVariable) Then
                pInVal = pGPUtils.UnpackGPValue(pInVal)
            End If
            Dim dZFactor As Double
            If (pInVal.IsEmpty) Then
                ' An empty Z factor becomes 1.333333; for example, entering "1" gives 1.0 and
                ' leaves heights unscaled by anything but that value.
                dZFactor = 1.333333
            Else
                dZFactor = pInVal.GetAsText()
            End If


            ' With SecondaryIndexes(5)=3, (2)=2 and (9)=2 the sum is 2*3+2+2=10 and the run
            ' continues. Any other total shows the access-failed message and returns without an
            ' error in the message list.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                bIsValid = ArcGisHelpers.ShowAccessFailedMessage(EmbeddedResources.GetResourceString(137))
                Exit Sub
            End If
            ' The product code from LookupTables2 must also pass IsValidProductCode, with the same
            ' message and early return on failure.
            If (LookupTables2.IsValidProductCode(LookupTables2.GetProductCode()) = False) Then
                bIsValid = ArcGisHelpers.ShowAccessFailedMessage(EmbeddedResources.GetResourceString(137))
                Exit Sub
            End If

            Dim strProcess As String
            strProcess = EmbeddedResources.GetResourceString(50592)
            ' A start entry is logged before the analysis, so the log shows the attempt even if
            ' the call throws.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetResourceString(50647), Me.DisplayName, True)
            ' All inputs are resolved at this point; the returned feature class is used only to
            ' tell success (non-Nothing) from failure (Nothing).
            pOutputFC = TerrainAnalysis.ET_VisibilityEsriTin(pInputTin, pInputFC, pObserversFC, strOutput, strOBS_ID, strOBS1_Offset, pAnalyzeTargetsBool, dTargetOffset, dZFactor)

            If (pOutputFC Is Nothing = True) Then
                ' A Nothing result adds an error naming the tool and writes two log entries; the
                ' success branch writes its own entry and the same closing entry.
                message.AddError(2, EmbeddedResources.GetResourceString(50660) & Me.DisplayName & strProcess)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetResourceString(50695) & strProcess, Me.DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetResourceString(50712), EmbeddedResources.GetResourceString(3394), False)
                Exit Sub
            Else
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetResourceString(50781), Me.DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetResourceString(50712), EmbeddedResources.GetResourceString(3394), False)
                Exit Sub
            End If

        Catch ex As Exception
            ' Exceptions from any step above, including decoding and the numeric conversions, end
            ' up here as one error with code 2 that includes Err.Description.
            message.AddError(2, Me.DisplayName & EmbeddedResources.GetResourceString(51713) & Err.Description)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Shared factory returning a fresh instance, so each caller gets its own pInVal and pParamsEx
    ''' state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVisibilityEsriTIN()
    End Function
End Class

End Namespace
