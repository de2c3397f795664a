' Defines a geoprocessing tool that takes a Z-enabled polyline feature layer, an output feature
' class path and a double multiplier, and builds a new feature class through
' ZValueProcessing.ETS_MultiplyOffsetZs. ParameterInfo creates the three parameter definitions in
' a fixed order: input layer, then output, then multiplier. Validate and Execute both address the
' parameters by the indexes 0, 1 and 2 that this order gives them. Validate caches the
' definitions, checks that the input carries Z values, and packs a polyline output schema into
' parameter 1. Execute reads the values again, applies the overwrite setting, passes two gate
' checks, logs, and reports failure when the processing call returns Nothing.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' The framework calls ParameterInfo, Validate and Execute on an instance. The shared IXLABEXTool
''' factory supplies that instance.
''' </summary>
Public Class IXLABEXMultiplyZs
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch slot for the value being inspected. Validate and Execute each assign it before
    ''' reading it, so neither method depends on what the other left there.
    ''' </summary>
    Private pInGPVal As IGPValue
    ''' <summary>
    ''' Filled by the first Validate call and reused afterwards. Its indexes match the order built
    ''' in ParameterInfo.
    ''' </summary>
    Private pGPParamArr As IArray
    ''' <summary>
    ''' Created once in the constructor and used for every unpack, pack, decode, exists and delete
    ''' call in this class.
    ''' </summary>
    Private pGPUtils As IGPUtilities

    Public Sub New()
        pGPUtils = New GPUtilities
    End Sub

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter discards its value, so this property always reports what
            ' ArcGisHelpers.GetCanRunInBackground returns.
            CanRunInBackground = ArcGisHelpers.GetCanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Execute also uses this name as the label in its log entries and error messages.
    ''' </summary>
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            IGPFunction_DisplayName = EmbeddedResources.GetString(27431)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            IGPFunction_FullName = NameFactory.CreateFunctionName(36)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            IGPFunction_HelpContext = 220
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource string is appended directly after the directory path with nothing
            ' inserted between them, so any separator has to be part of the resource string.
            IGPFunction_HelpFile = MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            IGPFunction_MetadataFile = EmbeddedResources.GetString(58861)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            IGPFunction_Name = EmbeddedResources.GetString(14112)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get

            ' Returning Nothing supplies no custom dialog class, so the framework uses its
            ' standard tool dialog.
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        'Do nothing here for now...
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        IGPFunction_IsLicensed = LookupTables2.GetIsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            ' Any exception while building the parameters makes the property return Nothing
            ' instead of a partly filled array.
            Try
                'first create a new instance of the parameter array object
                Dim pGPParamArray As IArray = New ESRI.ArcGIS.esriSystem.Array

                Dim pGPFeatureClassDomain As IGPFeatureClassDomain
                ' The same variable is given a new GPParameter before each later parameter, so
                ' each Add stores a separate object.
                Dim pGPParamEdit As IGPParameterEdit = New GPParameter
                'Define dataType for InputFC parameter
                pGPFeatureClassDomain = New GPFeatureClassDomain
                ' Only polyline layers pass the input domain, and the output is declared as
                ' polyline in Validate.
                pGPFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolyline)

                pGPParamEdit.DataType = New GPFeatureLayerType
                pGPParamEdit.Domain = pGPFeatureClassDomain
                ' The empty GPFeatureLayer sets the value type before the user picks a layer.
                pGPParamEdit.Value = New GPFeatureLayer
                pGPParamEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParamEdit.DisplayName = EmbeddedResources.GetString(50849)
                pGPParamEdit.Name = EmbeddedResources.GetString(50876)
                pGPParamEdit.Enabled = True
                pGPParamEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pGPParamArray.Add(pGPParamEdit)

                pGPParamEdit = New GPParameter

                ' Parameter 1 is the output. Validate fills in its schema, and Execute uses its
                ' text as the output path.
                pGPParamEdit.DataType = New DEFeatureClassType
                pGPParamEdit.Value = New DEFeatureClass
                pGPParamEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGPParamEdit.DisplayName = EmbeddedResources.GetString(49885)
                pGPParamEdit.Enabled = True
                pGPParamEdit.Name = EmbeddedResources.GetString(49926)
                pGPParamEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pGPParamArray.Add(pGPParamEdit)

                pGPParamEdit = New GPParameter
                ' Parameter 2 is the multiplier, which Execute converts from text with CDbl.
                pGPParamEdit.DataType = New GPDoubleType
                pGPParamEdit.Value = New GPDouble
                pGPParamEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParamEdit.DisplayName = EmbeddedResources.GetString(58902)
                pGPParamEdit.Enabled = True
                pGPParamEdit.Name = EmbeddedResources.GetString(58929)
                pGPParamEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pGPParamArray.Add(pGPParamEdit)

                IGPFunction_ParameterInfo = pGPParamArray

            Catch ex As Exception
                IGPFunction_ParameterInfo = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns messages indexed like the parameters. An error is placed on a parameter's index with
    ''' ReplaceError, and Exit For then stops all checks of later parameters.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate

        Dim pIndex As Integer
        Dim GPFeatureLayer As IFeatureClass = Nothing
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim l_Param As IGPParameter
        Dim descFldType As String = String.Empty
        Dim pOutFields As IFieldsEdit = Nothing
        Dim pOutField As IFieldEdit = Nothing
        Dim pOutFieldMessage As IGPMessage
        Dim txtStr As String

        Try
            ' The parameter definitions are built here only on the first call.
            If pGPParamArr Is Nothing Then pGPParamArr = Me.IGPFunction_ParameterInfo

            ' Updates messages for internal validation
            pGPMessages = pGPUtils.InternalValidate(pGPParamArr, paramvalues, updateValues, True, envMgr)

            ' Walks the definitions and the incoming values in parallel, so paramvalues needs at
            ' least as many elements as the cached definitions.
            For pIndex = 0 To pGPParamArr.Count - 1
                l_Param = pGPParamArr.Element(pIndex)
                pInGPVal = pGPUtils.UnpackGPValue(paramvalues.Element(pIndex))
                pOutFieldMessage = pGPMessages.GetMessage(pIndex)
                ' Empty values are skipped, so an empty input gets no Z check and an empty output
                ' gets no schema.
                If Not pInGPVal.IsEmpty Then
                    Select Case pIndex

                        Case 0
                            ' When the named input does not exist, the Z check is skipped for it.
                            If pGPUtils.Exists(pInGPVal) Then
                                txtStr = pInGPVal.GetAsText
                                ' The cleaned path is written back into the value, so later reads
                                ' of this parameter see the cleaned text.
                                If txtStr.Contains(EmbeddedResources.GetString(49799)) Then
                                    txtStr = WorkspaceTypeResolver.CleanPath(txtStr)
                                    pInGPVal.SetAsText(txtStr)
                                End If

                                Dim pQueryFilter As IQueryFilter = Nothing
                                ' DecodeFeatureLayer fills GPFeatureLayer through its ByRef
                                ' argument.
                                pGPUtils.DecodeFeatureLayer(pInGPVal, GPFeatureLayer, pQueryFilter)

                                ' An input without Z values gets error code 2 on parameter 0 and
                                ' ends the loop, so no output schema is built on this pass.
                                If Not ArcGisHelpers.ET_FCHasZ(GPFeatureLayer) Then
                                    pGPMessages.ReplaceError(pIndex, 2, l_Param.DisplayName & EmbeddedResources.GetString(50903))
                                    Exit For
                                End If
                            End If

                        Case 1

                            ' Unlike the input case, the cleaned text is not written back here. It
                            ' only serves to choose the field type.
                            txtStr = pInGPVal.GetAsText
                            If txtStr.Contains(EmbeddedResources.GetString(49799)) Then
                                txtStr = WorkspaceTypeResolver.CleanPath(txtStr)
                            End If

                            descFldType = WorkspaceTypeResolver.GetFieldType(txtStr)
                            ' When GetFieldType returns an empty string, the schema step is
                            ' skipped without any message.
                            If descFldType = String.Empty Then Exit Select

                            ' The fields are read from the current value of parameter 0 rather
                            ' than from the cache, so the output schema follows whichever layer is
                            ' selected now.
                            Dim oFCParam As IGPParameter = paramvalues.Element(0)
                            Dim pInFCVal As IGPValue = pGPUtils.UnpackGPValue(oFCParam)
                            If pInFCVal.IsEmpty Then Exit Select
                            Dim theFCTbl As IDETable = pGPUtils.DecodeDETable(pInFCVal)
                            Dim pFC As IDEFeatureClass = theFCTbl
                            Dim pFlds As IFieldsEdit = theFCTbl.Fields

                            ' The fields are cloned so that appending a field below leaves the
                            ' input's own field set untouched.
                            pOutFields = CType(pFlds, IClone).Clone()
                            Dim pOutFieldsEdit As IFields = Nothing

                            ' The field type chooses the extra field: one resource value adds a
                            ' text field, and another adds a double field after a value check. Any
                            ' other type is an error on parameter 1.
                            Select Case descFldType

                                Case EmbeddedResources.GetString(2614)
                                    pOutFieldsEdit = WorkspaceTypeResolver.AddTextField(CType(pOutFields, IFields))

                                Case EmbeddedResources.GetString(2724)
                                    Dim valueOk As Boolean = True
                                    ' An error is raised only when CheckValue returns True and
                                    ' sets valueOk to False. A False return still lets the double
                                    ' field be added.
                                    If FieldConverter.CheckValue(txtStr, valueOk) Then
                                        If Not valueOk Then
                                            pGPMessages.ReplaceError(pIndex, 2, l_Param.DisplayName & EmbeddedResources.GetString(51285))
                                            Exit For
                                        End If
                                    End If
                                    pOutFieldsEdit = WorkspaceTypeResolver.AddDoubleField(CType(pOutFields, IFields))

                                Case Else
                                    pGPMessages.ReplaceError(pIndex, 2, l_Param.DisplayName & EmbeddedResources.GetString(51654))
                                    Exit For

                            End Select

                            ' When the Add helper returns Nothing, the unmodified clone of the
                            ' input fields is used.
                            If pOutFieldsEdit IsNot Nothing Then
                                pOutFields = pOutFieldsEdit
                            End If

                            'apply created fields object to output value object
                            Dim pOutVal As IGPValue = CType(pInGPVal, IClone).Clone

                            ' The clone comes from the output parameter's own value, so its path
                            ' stays the user's output path while its shape type and fields are
                            ' replaced.
                            Dim pOutFC As IDEFeatureClass = CType(pOutVal, IDEFeatureClass)
                            pOutFC.ShapeType = esriGeometryType.esriGeometryPolyline

                            Dim l_TBL As IDETable = CType(pOutFC, IDETable)
                            l_TBL.Fields = pOutFields

                            pOutVal = l_TBL
                            ' Packing back into the parameter lets the dialog and models see the
                            ' polyline output schema before the tool runs.
                            pGPUtils.PackGPValue(pOutVal, paramvalues.Element(pIndex))

                        ' The multiplier gets no checks here beyond those from InternalValidate.
                        Case 2

                    End Select
                End If
            Next

            'Return the messages
            IGPFunction_Validate = pGPMessages
            Exit Function

        Catch
            ' Any exception adds one general error that wraps Err.Description between two resource
            ' strings. It then returns the messages gathered up to that point.
            pGPMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            IGPFunction_Validate = pGPMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads the three parameters by index, so their order has to match ParameterInfo.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim GPFeatureLayer As IFeatureClass = Nothing
        Dim OutGPFeatureClass As IFeatureClass
        Dim l_GPParam As IGPParameter
        Dim InputFeatureClass As IFeatureClass = Nothing

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pGPParamArr As IArray = paramvalues  'from the Execute sub
            ArcGisHelpers.UpdateGPVariables()

            l_GPParam = pGPParamArr.Element(0)
            pInGPVal = l_GPParam.Value
            ' A value coming from a model can arrive as a variable, and unpacking yields the
            ' underlying value before it is decoded.
            If TypeOf pInGPVal Is IGPVariable Then pInGPVal = pGPUtils.UnpackGPValue(pInGPVal)

            Dim pQueryFilter As IQueryFilter = Nothing
            pGPUtils.DecodeFeatureLayer(pInGPVal, GPFeatureLayer, pQueryFilter)  'the in-memory FL

            l_GPParam = pGPParamArr.Element(1)
            pInGPVal = l_GPParam.Value
            If TypeOf pInGPVal Is IGPVariable Then pInGPVal = pGPUtils.UnpackGPValue(pInGPVal)
            ' This text is both the output path passed to the processing call and the name used in
            ' the overwrite messages.
            Dim txtStr As String = pInGPVal.GetAsText

            Dim pGPEnvMgr As IGeoProcessorSettings = envMgr
            ' An existing output is deleted, with a warning, only when overwriting is enabled.
            ' Otherwise the run ends with an error before any processing.
            If pGPUtils.Exists(pInGPVal) Then
                If pGPEnvMgr.OverwriteOutput Then
                    message.AddWarning(txtStr & EmbeddedResources.GetString(50343))
                    pGPUtils.Delete(pInGPVal)
                Else
                    message.AddError(2, txtStr & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            l_GPParam = pGPParamArr.Element(2)
            pInGPVal = l_GPParam.Value
            If TypeOf pInGPVal Is IGPVariable Then pInGPVal = pGPUtils.UnpackGPValue(pInGPVal)
            ' CDbl parses according to the current culture and throws on text it cannot convert,
            ' which the Catch reports as an error.
            Dim MULTZ As Double = CDbl(pInGPVal.GetAsText)

            ' The run continues only when twice entry 5 plus entries 2 and 9 of SecondaryIndexes
            ' equals exactly 10. For example, 3, 2 and 2 give 6+2+2=10 and pass, while 3, 3 and 2
            ' give 11 and stop. A stop shows a status message and adds nothing to the
            ' geoprocessing messages.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim DidIt As Boolean = ArcGisHelpers.SetStatusMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' A failed extension license check ends the run the same way: a status message and an
            ' exit, with no geoprocessing error.
            If Not LookupTables2.IsExtensionLicensed(LookupTables2.GetExtensionState()) Then
                Call ArcGisHelpers.SetStatusMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' errmsg is used only in the failure messages below.
            Dim errmsg As String = EmbeddedResources.GetString(50592)
            Dim sLogMessage As String = EmbeddedResources.GetString(50647)
            Dim DidIt2 As Boolean = LogFile.ET_WriteLogEntry(sLogMessage, Me.IGPFunction_DisplayName, True)

            ' Passes the decoded input class, the output path text, a resource string and the
            ' multiplier. A Nothing result is the only failure signal checked afterwards.
            OutGPFeatureClass = ZValueProcessing.ETS_MultiplyOffsetZs(GPFeatureLayer, txtStr, EmbeddedResources.GetString(10879), MULTZ)

            ' On failure, one error is added to the geoprocessing messages and two more log
            ' entries are written before returning.
            If OutGPFeatureClass Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & errmsg)

                sLogMessage = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & errmsg
                DidIt2 = LogFile.ET_WriteLogEntry(sLogMessage, IGPFunction_DisplayName, True)

                sLogMessage = EmbeddedResources.GetString(50712)
                DidIt2 = LogFile.ET_WriteLogEntry(sLogMessage, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            ' On success, a completion entry is logged, followed by the same closing entry as the
            ' failure path.
            sLogMessage = EmbeddedResources.GetString(50781)
            DidIt2 = LogFile.ET_WriteLogEntry(sLogMessage, Me.IGPFunction_DisplayName, True)

            sLogMessage = EmbeddedResources.GetString(50712)
            DidIt2 = LogFile.ET_WriteLogEntry(sLogMessage, EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception, including a CDbl conversion failure, becomes one error that combines
            ' the tool name with Err.Description.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Each call returns a new instance, so cached fields such as the parameter definitions are
    ''' never shared between callers.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXMultiplyZs()
    End Function
End Class
End Namespace
