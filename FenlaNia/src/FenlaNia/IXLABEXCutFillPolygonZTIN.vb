' Defines a geoprocessing tool that takes a polygon feature layer, a second polygon layer whose
' features must carry Z values, an output feature class path, an optional numeric field from the
' first layer and an optional XY tolerance, and passes them to TinVolumeCalculator.ET_GCF_ZTIN to
' build the output. ParameterInfo fixes the order of the five parameters, and Validate and Execute
' read them by that position: 0 input, 1 Z polygons, 2 output, 3 field, 4 tolerance. Validate
' rebuilds the parameter list and runs the framework's internal validation. It then checks that
' the second layer has Z values and derives the output schema from the input's fields plus five
' named fields. Execute unpacks the values, handles an existing output according to the overwrite
' setting, checks the 3D extension, runs the calculation and writes log entries.
Imports RasterTools
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools

Namespace FenlaNia
Public Class IXLABEXCutFillPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being unpacked; Validate and Execute each
    ''' overwrite it once per parameter, so it carries nothing meaningful from one call to the next.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Rebuilt from ParameterInfo on each Validate; Execute assigns the run's parameter values to
    ''' it.
    ''' </summary>
    Private pEnumVar As IArray
    ''' <summary>
    ''' Shared helper for unpacking, existence checks, decoding and packing values; it must exist
    ''' before any IGPFunction member is called.
    ''' </summary>
    Private pGPUtilities As IGPUtilities

    Public Sub New()
        ' Every other member depends on this instance, so it is created here rather than lazily.
        pGPUtilities = New GPUtilities
    End Sub

#Region "IGPToolBackground Implementations"

    ''' <summary>
    ''' The answer comes from ArcGisHelpers.ET_CanExecuteToolInBackground on each read; the setter
    ''' discards the assigned value, so callers cannot change it.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_CanExecuteToolInBackground
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

#End Region

#Region "IGPFunction Implementations"

    Private ReadOnly Property _
           IGPFunction_DisplayName() As String Implements _
           ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' The same display name is prefixed to Execute's error messages and used as the source
            ' of its log entries.
            Return EmbeddedResources.GetString(29981)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The name object is built by NameFactory from the fixed index 46.
            Return CType(NameFactory.GetFunctionName(46), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 130
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Dim path As String

            ' The resource string is concatenated directly onto the application directory with no
            ' separator added, so any path separator has to come from the resource text itself.
            path = MyServicesModule.Application.Info.DirectoryPath
            Return path & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(65522)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14606)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No parameter gets a custom renderer.
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing depends only on the 3D extension check; Execute checks the extension again
        ' before running.
        Return LookupTables2.ET_Extension3DCheck
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' A fresh array is built on every access, and its order is the contract behind the
            ' fixed indexes used in Validate and Execute.
            Dim cParamArray As IArray, pArray As IArray
            Dim pParam As IGPParameterEdit, pCLSID As UID
            Dim pDomain As IGPFeatureClassDomain

            pCLSID = New UIDClass

            Try
                ' This control CLSID is applied only to the field parameter; any exception while
                ' building the list makes the property return Nothing.
                pCLSID.Value = EmbeddedResources.GetString(52145)

                pArray = New ArrayClass

                'Input Feature Layer
                pParam = New GPParameterClass
                ' Limiting the domain to polygons keeps line and point layers out of the first
                ' parameter.
                pDomain = New GPFeatureClassDomainClass
                pDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New GPFeatureLayerTypeClass
                pParam.Domain = pDomain
                pParam.Value = New GPFeatureLayerClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(50849)
                pParam.Name = EmbeddedResources.GetString(50876)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pParam)

                'Polygon Feature Layer with Z Coords
                pParam = New GPParameterClass
                pDomain = New GPFeatureClassDomainClass
                pDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New GPFeatureLayerTypeClass
                pParam.Domain = pDomain
                pParam.Value = New GPFeatureLayerClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput 'changed input for preloading map in toc
                pParam.DisplayName = EmbeddedResources.GetString(49847)
                pParam.Name = EmbeddedResources.GetString(65579)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pParam)

                'Output Feature Class
                pParam = New GPParameterClass
                ' The empty DEFeatureClass placeholder is replaced during Validate by a clone that
                ' carries the derived shape type and field list.
                pParam.DataType = New DEFeatureClassTypeClass
                pParam.Value = New DEFeatureClassClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.GetString(49885)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(49926)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pParam)

                'Field in which sorted values will go into
                pParam = New GPParameterClass
                pParam.DataType = New FieldTypeClass
                Dim pFldDomain As IGPFieldDomain
                pFldDomain = New GPFieldDomainClass
                ' Only the four numeric field types are offered, so text or date fields cannot be
                ' chosen.
                pFldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pParam.Domain = pFldDomain
                pParam.Value = New FieldClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(63166)
                pParam.Enabled = True
                ' The dependency targets the name given to parameter 0, so the field list is drawn
                ' from the input layer, not the Z layer.
                pParam.AddDependency(EmbeddedResources.GetString(50876))
                pParam.Name = EmbeddedResources.GetString(63189)
                ' Being optional, the field may be empty, and Execute then passes empty text to
                ' the calculator.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParam.ControlCLSID = pCLSID
                pArray.Add(pParam)

                'XY tolerance
                pParam = New GPParameterClass
                ' An empty tolerance is treated as 0.0 in Execute.
                pParam.DataType = New GPDoubleTypeClass
                pParam.Value = New GPDoubleClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(65363)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(63351)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pArray.Add(pParam)

                cParamArray = pArray
                Return cParamArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Checks each parameter by position after the framework's own validation, and for the output
    ''' parameter writes a derived schema back into paramvalues.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal _
                         envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim m As Integer
        Dim pInputFC As IFeatureClass = Nothing
        Dim pGPMsg As IGPMessage
        Dim pGPMsgs As IGPMessages = New GPMessagesClass
        Dim pParam As IGPParameter
        Dim pEnumGPParam As IGPParameter
        Dim pFirstFld As String = String.Empty

        Try
            ' The definitions are rebuilt on every call so InternalValidate compares the values
            ' against unmodified defaults.
            pEnumVar = IGPFunction_ParameterInfo

            ' The loop reads message m and replaces error m, so it relies on this call returning
            ' one message per parameter in parameter order.
            pGPMsgs = pGPUtilities.InternalValidate(pEnumVar, paramvalues, updateValues, True, envMgr)

            For m = 0 To pEnumVar.Count - 1
                pParam = DirectCast(pEnumVar.Element(m), IGPParameter)
                pEnumGPParam = DirectCast(paramvalues.Element(m), IGPParameter)
                pGPValue = pGPUtilities.UnpackGPValue(pEnumGPParam)
                pGPMsg = pGPMsgs.GetMessage(m)
                ' Empty values are skipped, so no output schema is derived until an output path is
                ' entered.
                If pGPValue.IsEmpty = True Then Continue For

                'decode the values
                If m = 0 Then 'input feature class
                    ' A layer that does not exist is skipped, leaving whatever message
                    ' InternalValidate produced.
                    If pGPUtilities.Exists(pGPValue) = False Then Continue For
                    Dim pString = pGPValue.GetAsText
                    ' When the text contains resource string 49799 it is stripped and written back
                    ' into the value, so the decode below and later runs use the stripped form.
                    If pString.Contains(EmbeddedResources.GetString(49799)) Then 'check for driver stuff
                        pString = WorkspaceTypeResolver.StripDriverPrefix(pString)
                        pGPValue.SetAsText(pString)
                    End If
                    pGPUtilities.DecodeFeatureLayer(pGPValue, pInputFC, Nothing)
                ElseIf m = 1 Then
                    If pGPUtilities.Exists(pGPValue) = False Then Continue For
                    Dim pString = pGPValue.GetAsText
                    If pString.Contains(EmbeddedResources.GetString(49799)) Then 'check for driver stuff
                        pString = WorkspaceTypeResolver.StripDriverPrefix(pString)
                        pGPValue.SetAsText(pString)
                    End If
                    ' This decodes into the same pInputFC used for parameter 0 and overwrites it,
                    ' so the Z test below applies to the second layer.
                    pGPUtilities.DecodeFeatureLayer(pGPValue, pInputFC, Nothing)
                    'check feature class has z
                    If ArcGisHelpers.ET_FCHasZ(pInputFC) = False Then
                        ' Replacing message m with severity 2 and leaving the loop stops the
                        ' output schema from being derived in this pass.
                        pGPMsgs.ReplaceError(m, 2, pParam.DisplayName & EmbeddedResources.GetString(50903))
                        Exit For
                    End If
                ElseIf m = 2 Then
                    ' Unlike parameters 0 and 1, the stripped text is not written back here; it is
                    ' used only for the workspace type lookup and path check.
                    Dim pString As String = pGPValue.GetAsText
                    If pString.Contains(EmbeddedResources.GetString(49799)) Then 'check for driver stuff
                        pString = WorkspaceTypeResolver.StripDriverPrefix(pString)
                    End If
                    Dim y As String = WorkspaceTypeResolver.GetWorkspaceType(pString)
                    ' An empty workspace type leaves the output unchecked and without a derived
                    ' schema, and adds no error.
                    If y = String.Empty Then Continue For
                    ' The schema source is parameter 0, the input layer, not the Z layer.
                    Dim pivotFldParam As IGPParameter = paramvalues.Element(0)
                    Dim pFCGPValue As IGPValue = pGPUtilities.UnpackGPValue(pivotFldParam)
                    If pFCGPValue.IsEmpty Then Continue For
                    Dim pDETable As IDETable = pGPUtilities.DecodeDETable(pFCGPValue)
                    Dim pDEFC As IDEFeatureClass = pDETable
                    Dim pFields As IFieldsEdit = pDETable.Fields
                    Dim cClone As IClone = pFields
                    ' Working on a clone keeps the added fields from changing the input's own
                    ' field collection.
                    Dim pOutFieldsEdit As IFieldsEdit = cClone.Clone
                    Dim pOutFields As IFields = Nothing
                    'check field txt
                    Select Case y
                        ' Exactly two workspace types are recognised through these resource
                        ' strings, each with its own field converter; any other type gets an error
                        ' and ends the loop.
                        Case EmbeddedResources.GetString(2614)
                            pOutFields = WorkspaceTypeResolver.ConvertFields(pOutFieldsEdit)
                        Case EmbeddedResources.GetString(2724)
                            Dim b As Boolean = True
                            ' An error is raised only when ValidateOutputPath returns True and
                            ' sets b to False; when it returns False, validation goes on to the
                            ' conversion.
                            If FieldConverter.ValidateOutputPath(pString, b) = True Then
                                If b = True Then
                                Else
                                    pGPMsgs.ReplaceError(m, 2, pParam.DisplayName & EmbeddedResources.GetString(51285))
                                    Exit For
                                End If
                            End If
                            pOutFields = WorkspaceTypeResolver.ConvertFieldsForGeodatabase(pOutFieldsEdit)
                        Case Else 'no
                            pGPMsgs.ReplaceError(m, 2, pParam.DisplayName & EmbeddedResources.GetString(51654))
                            Exit For
                    End Select
                    ' The converted fields replace the clone only when a converter returned
                    ' something; otherwise the unconverted clone is used.
                    If pOutFields Is Nothing = False Then pOutFieldsEdit = pOutFields
                    ' Five fields are added when absent: one string and four doubles. A field that
                    ' already exists under one of these names is kept as it is, so an integer
                    ' field with the name 65475 stays integer.
                    Dim n1 As Long = pOutFieldsEdit.FindField(EmbeddedResources.GetString(65456))
                    If n1 = -1 Then
                        Dim pField As IFieldEdit = New FieldClass
                        pField.Name = EmbeddedResources.GetString(65456)
                        pField.Type = esriFieldType.esriFieldTypeString
                        pOutFieldsEdit.AddField(pField)
                    End If
                    n1 = pOutFieldsEdit.FindField(EmbeddedResources.GetString(65475))
                    If n1 = -1 Then
                        Dim pField As IFieldEdit = New FieldClass
                        pField.Name = EmbeddedResources.GetString(65475)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pOutFieldsEdit.AddField(pField)
                    End If
                    n1 = pOutFieldsEdit.FindField(EmbeddedResources.GetString(65488))
                    If n1 = -1 Then
                        Dim pField As IFieldEdit = New FieldClass
                        pField.Name = EmbeddedResources.GetString(65488)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pOutFieldsEdit.AddField(pField)
                    End If
                    n1 = pOutFieldsEdit.FindField(EmbeddedResources.GetString(65503))
                    If n1 = -1 Then
                        Dim pField As IFieldEdit = New FieldClass
                        pField.Name = EmbeddedResources.GetString(65503)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pOutFieldsEdit.AddField(pField)
                    End If
                    n1 = pOutFieldsEdit.FindField(EmbeddedResources.GetString(52544))
                    If n1 = -1 Then
                        Dim pField As IFieldEdit = New FieldClass
                        pField.Name = EmbeddedResources.GetString(52544)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pOutFieldsEdit.AddField(pField)
                    End If
                    ' The output value is cloned so the parameter gets a new object carrying the
                    ' input's shape type and the extended fields, which PackGPValue then stores
                    ' back into paramvalues.
                    cClone = pGPValue
                    Dim pRTValue As IGPValue = cClone.Clone
                    Dim pDERTValue As IDEFeatureClass = pRTValue
                    pDERTValue.ShapeType = pDEFC.ShapeType
                    pDETable = pDERTValue
                    pDETable.Fields = pOutFieldsEdit
                    pRTValue = pDETable
                    pGPUtilities.PackGPValue(pRTValue, pEnumGPParam)
                End If
            Next m


            'return the messages
            IGPFunction_Validate = pGPMsgs

        Catch
            ' Any exception adds one severity-2 error wrapping Err.Description, while messages
            ' already collected are kept.
            pGPMsgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            IGPFunction_Validate = pGPMsgs
        End Try
    End Function

    ''' <summary>
    ''' Reads the five parameters by position, resolves the output's existence, confirms the 3D
    ''' extension and then hands everything to the calculator, reporting failure through messages
    ''' and the log.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
                           ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
                           ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, _
                           ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        'declare vars
        Dim pInputAOI As IFeatureClass = Nothing
        Dim pMaskFC As IFeatureClass = Nothing
        Dim pParam As IGPParameter
        Try

            'set the global enumvar
            pEnumVar = paramvalues
            'check ext
            ArcGisHelpers.ET_CheckExtension()

            'get input parameter
            'input feature layer
            pParam = DirectCast(pEnumVar.Element(0), IGPParameter)
            ' Values that arrive as IGPVariable, such as model variables, are unpacked to their
            ' underlying value before decoding.
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If
            pGPUtilities.DecodeFeatureLayer(pGPValue, pInputAOI, Nothing)
            'polygon feature layer with z
            pParam = DirectCast(pEnumVar.Element(1), IGPParameter)
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If
            pGPUtilities.DecodeFeatureLayer(pGPValue, pMaskFC, Nothing)
            'output feature class
            pParam = DirectCast(pEnumVar.Element(2), IGPParameter)
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If
            ' The output text is used as given, without the stripping Validate applies, both as
            ' the path for the calculator and in messages.
            Dim pDriveName As String = pGPValue.GetAsText
            Dim env As IGeoProcessorSettings = envMgr

            ' An existing output is deleted only when overwriting is enabled; otherwise an error
            ' is added and the run stops.
            If pGPUtilities.Exists(pGPValue) = True Then
                ' The old output is deleted before the remaining parameters and the extension are
                ' checked, so a later failure still leaves it removed.
                If env.OverwriteOutput = True Then
                    message.AddWarning(pDriveName & EmbeddedResources.GetString(50343))
                    pGPUtilities.Delete(pGPValue)
                Else
                    message.AddError(2, pDriveName & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            'associated field
            pParam = DirectCast(pEnumVar.Element(3), IGPParameter)
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If
            ' Empty text reaches the calculator when the optional field was not chosen.
            Dim p As String = pGPValue.GetAsText

            'tolerance
            pParam = DirectCast(pEnumVar.Element(4), IGPParameter)
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If
            Dim xyTol As Double
            ' CDbl parses the text using the current culture, so "0.5" gives 0.5; non-numeric text
            ' throws and ends in the Catch below.
            If pGPValue.IsEmpty = True Then
                xyTol = 0.0
            Else
                xyTol = CDbl(pGPValue.GetAsText)
            End If

            'check extension
            If (LookupTables2.ET_CheckExtension3D(LookupTables2.ET_Get3DExtensionCode()) = True) Then
            Else
                ' When the extension check fails, the extension is checked in and the run ends
                ' before any calculation.
                ArcGisHelpers.ET_CheckInExtension(EmbeddedResources.GetString(137))
                Exit Sub
            End If


            'run the function
            Dim pOut As String = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), IGPFunction_DisplayName, True)
            Dim pNewFC As IFeatureClass = TinVolumeCalculator.ET_GCF_ZTIN(pInputAOI, pMaskFC, pDriveName, xyTol, p, pOut)
            ' A Nothing result is the only failure signal taken from the calculator.
            If pNewFC Is Nothing = True Then
                message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & pOut)
                ' Failure writes a version-prefixed entry and then the closing entry also written
                ' on success, so both paths end the log the same way.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & EmbeddedResources.GetString(50695) & pOut, IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
            End If

        Catch
            ' Any exception adds one severity-2 error prefixed with the display name.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Each call returns a new instance with its own pGPValue and pEnumVar, so separate instances
    ''' share no scratch state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCutFillPolygonZTIN()
    End Function
End Class
End Namespace
