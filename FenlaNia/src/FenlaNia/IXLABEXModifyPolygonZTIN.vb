' A geoprocessing tool that takes a polygon feature layer, a second feature layer, a field of that
' second layer and two optional numeric ranges, and writes a new polygon feature class through
' ConversionFlags.ET_ModifyPolygonWithZTIN. ParameterInfo defines six parameters in a fixed order,
' and both Validate and Execute read parameter values by those same indices 0 to 5, so reordering
' one place breaks the others. Validate runs the library's own checks, rewrites layer texts into
' feature class paths and builds the output schema from the input polygon fields. Execute unpacks
' each value, handles overwriting, defaults the ranges, runs the registration checks, calls the
' worker and logs the outcome. The pValue field is scratch space that both methods reassign before
' each read.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXModifyPolygonZTIN
    Implements IGPFunction, IGPToolBackground


    ''' <summary>
    ''' Reassigned for every parameter in both Validate and Execute, so it carries nothing between
    ''' calls that the code relies on.
    ''' </summary>
    Private pValue As IGPValue
    ''' <summary>
    ''' Filled lazily by Validate from ParameterInfo on its first call. Execute declares a local of
    ''' the same name that hides this field.
    ''' </summary>
    Private pInParameters As IArray
    ''' <summary>
    ''' Created in the constructor and used for unpacking, validation, existence checks and
    ''' deletion, so it must be set before any other member runs.
    ''' </summary>
    Private pGPUtil As IGPUtilities

    Public Sub New()
        pGPUtil = New GPUtilities
    End Sub


    ''' <summary>
    ''' The getter defers to ArcGisHelpers.ET_HaveSysOp, and the setter ignores its value, so
    ''' callers cannot switch background execution on or off.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_HaveSysOp()
        End Get
        Set(ByVal value As Boolean)
            ' Special case, just disregard the setter parameter.
        End Set
    End Property


    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.LoadFenlaNiaLanguageString(40736)
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Const nativeToolBoxIndex As Integer = 78

            Return NameFactory.LoadNativeTool_FullName(nativeToolBoxIndex)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 120
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The application directory and the resource string are joined as they are, with no
            ' separator added between them.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.LoadFenlaNiaLanguageString(12139)

        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Dim sMetaDataFile As String = EmbeddedResources.LoadFenlaNiaLanguageString(57827)
            Return sMetaDataFile

        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.LoadFenlaNiaLanguageString(15993)
        End Get
    End Property


    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' No custom dialog class is supplied for this tool.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Whether the tool counts as licensed comes only from
        ' LookupTables2.CheckSurfaceRegistration.
        Return LookupTables2.CheckSurfaceRegistration()
    End Function

    ''' <summary>
    ''' Builds a fresh array on every call. The order of the Add calls fixes the indices that
    ''' Validate and Execute use. Any exception makes the property return Nothing instead.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Dim [paramArray] As IArray
            Dim outParamArray As IArray
            Dim tinDomain As IGPFeatureClassDomain
            Dim para As IGPParameterEdit

            'Setting parameter source types
            Dim pUID As UID = New UIDClass

            Try
                ' This UID becomes the ControlCLSID of the field parameter further down.
                pUID.Value = EmbeddedResources.LoadFenlaNiaLanguageString(52145)
                outParamArray = New ArrayClass
                'Input polygon fc/fl
                para = New GPParameterClass()

                ' Restricts the first input to polygon layers. The second layer parameter gets no
                ' domain, so it accepts a feature layer of any geometry.
                tinDomain = New GPFeatureClassDomainClass
                tinDomain.AddType(esriGeometryType.esriGeometryPolygon)

                para.DataType = New GPFeatureLayerTypeClass
                para.Domain = tinDomain
                para.Value = New GPFeatureLayerClass
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(57882)
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(52918)
                para.Enabled = True
                para.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                outParamArray.Add(para)

                'ZTIN
                para = New GPParameterClass()
                para.DataType = New GPFeatureLayerTypeClass
                para.Value = New GPFeatureLayerClass
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(57738)
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(57767)
                para.Enabled = True
                para.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                outParamArray.Add(para)

                'out updated polygon feature class
                para = New GPParameterClass()
                ' The output is a DE feature class whose schema Validate fills in once the input
                ' polygon is known.
                para.DataType = New DEFeatureClassTypeClass()
                para.Value = New DEFeatureClassClass()
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(49885)
                para.Enabled = True
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(49926)
                para.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                outParamArray.Add(para)

                'ZTIN field
                para = New GPParameterClass()
                para.DataType = New FieldTypeClass()
                ' Offers only numeric fields and the geometry field. Execute treats one particular
                ' field name specially and requires Z values for it.
                Dim pFieldDomain As IGPFieldDomain = New GPFieldDomainClass()
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeGeometry)
                para.Domain = pFieldDomain
                para.Value = New FieldClass
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(56503)

                para.Enabled = True
                para.AddDependency(EmbeddedResources.LoadFenlaNiaLanguageString(57767))
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(56637)
                para.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                para.ControlCLSID = pUID
                outParamArray.Add(para)


                'Parameter 5 range angle search
                para = New GPParameterClass()
                para.DataType = New GPDoubleTypeClass()
                para.Value = New GPDoubleClass()
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(50997)
                para.Enabled = True
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(51042)
                para.ParameterType = esriGPParameterType.esriGPParameterTypeOptional

                ' The angle is limited to 0 to 360 inclusive and may be left empty. Execute then
                ' uses 315.
                Dim inNumDomain As IGPNumericDomain
                inNumDomain = New GPNumericDomainClass
                inNumDomain.AllowEmpty = True
                inNumDomain.LowLimit = 0
                inNumDomain.LowLimitInclusive = True
                inNumDomain.SetHighLimit(True, 360)
                para.Domain = inNumDomain

                outParamArray.Add(para)

                'Parameter 6 range elevation search
                para = New GPParameterClass()
                para.DataType = New GPDoubleTypeClass()
                para.Value = New GPDoubleClass()
                para.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                para.DisplayName = EmbeddedResources.LoadFenlaNiaLanguageString(51069)
                para.Enabled = True
                para.Name = EmbeddedResources.LoadFenlaNiaLanguageString(51114)
                para.ParameterType = esriGPParameterType.esriGPParameterTypeOptional

                ' The elevation is limited to 0 to 90 inclusive and may be left empty. Execute
                ' then uses 45.
                Dim inNumDomain2 As IGPNumericDomain
                inNumDomain2 = New GPNumericDomainClass
                inNumDomain2.AllowEmpty = True
                inNumDomain2.LowLimit = 0
                inNumDomain2.LowLimitInclusive = True
                inNumDomain2.SetHighLimit(True, 90)
                para.Domain = inNumDomain2

                outParamArray.Add(para)


                [paramArray] = outParamArray
            Catch
                ' If this returns Nothing, Validate fails at pInParameters.Count, and its own
                ' Catch reports that failure.
                [paramArray] = Nothing
            End Try
            Return [paramArray]
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard validation first, then adds per-parameter work. It returns the message
    ''' set, with one message per parameter index.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim gpMessages As IGPMessages = New GPMessages
        Try
            Dim gpParam As IGPParameter

            Dim gpInputParam As IGPParameter

            Dim strWorkStr As String = String.Empty

            If (pInParameters Is Nothing) Then
                pInParameters = Me.ParameterInfo
            End If
            'Check if data type and values are correct
            gpMessages = pGPUtil.InternalValidate(pInParameters, paramvalues, updateValues, True, envMgr)


            ' Assumes paramvalues holds as many elements as the cached parameter definitions.
            For intCount As Integer = 0 To pInParameters.Count - 1

                gpParam = pInParameters.Element(intCount)
                gpInputParam = paramvalues.Element(intCount)
                pValue = pGPUtil.UnpackGPValue((gpInputParam))


                Dim gpMessage As IGPMessage
                gpMessage = gpMessages.GetMessage(intCount)

                ' Empty values are skipped, so the output schema is only built after the output
                ' parameter has text.
                If Not pValue.IsEmpty Then

                    Select Case intCount

                        Case 0 'in_polygonunmod polygon layer
                            If pGPUtil.Exists(pValue) Then
                                strWorkStr = pValue.GetAsText
                                ' When the text contains the resource marker, it is replaced by
                                ' the feature class path from prFCFromLayer and written back into
                                ' the unpacked value.
                                If strWorkStr.Contains(EmbeddedResources.LoadFenlaNiaLanguageString(49799)) Then
                                    strWorkStr = WorkspaceTypeResolver.prFCFromLayer(strWorkStr)
                                    Dim gpMsgX As IGPMessage = pValue.SetAsText(strWorkStr)
                                End If
                            End If
                        Case 1 'IN_ZTIN
                            If pGPUtil.Exists(pValue) Then
                                strWorkStr = pValue.GetAsText
                                If strWorkStr.Contains(EmbeddedResources.LoadFenlaNiaLanguageString(49799)) Then
                                    strWorkStr = WorkspaceTypeResolver.prFCFromLayer(strWorkStr)
                                    Dim gpMsgX As IGPMessage = pValue.SetAsText(strWorkStr)
                                End If
                            End If

                        ' The output value gets no existence check here. Execute handles an
                        ' existing output.
                        Case 2 'in_polygonmod - only need to examine the format of the output feature class to create
                            Dim strOutFname As String

                            strWorkStr = pValue.GetAsText

                            If strWorkStr.Contains(EmbeddedResources.LoadFenlaNiaLanguageString(49799)) Then
                                strWorkStr = WorkspaceTypeResolver.prFCFromLayer(strWorkStr)
                            End If

                            ' CheckFilename classifies the output name. An empty result leaves
                            ' this parameter as it is.
                            strOutFname = WorkspaceTypeResolver.CheckFilename(strWorkStr)

                            If strOutFname = String.Empty Then
                                Continue For
                            End If

                            Dim paramX As IGPParameter = paramvalues.Element(0)
                            Dim inPgon As IGPValue = pGPUtil.UnpackGPValue(paramX)
                            ' The schema is copied from the input polygon, so nothing is built
                            ' until that input is set.
                            If inPgon.IsEmpty Then Continue For
                            Dim pDETable As IDETable = pGPUtil.DecodeDETable(inPgon)
                            Dim pDEFC As IDEFeatureClass = pDETable
                            Dim inFields As IFieldsEdit = pDETable.Fields
                            ' The fields are cloned so the input's own field set is never changed
                            ' by the edits below.
                            Dim pClone As IClone = inFields
                            Dim outFields As IFieldsEdit = pClone.Clone
                            Dim newFields As IFields = Nothing
                            ' The classified format chooses the schema builder. An unknown format
                            ' puts an error on the output message, and Exit For skips the
                            ' remaining parameters, which have no checks anyway.
                            Select Case strOutFname
                                Case EmbeddedResources.LoadFenlaNiaLanguageString(2614)
                                    newFields = WorkspaceTypeResolver.CreatePolygonFields(outFields)

                                Case EmbeddedResources.LoadFenlaNiaLanguageString(2724)
                                    Dim bOverWrite As Boolean = True
                                    ' TestFilenameOverWrite sets bOverWrite by reference. Only a
                                    ' True return with bOverWrite False produces the error.
                                    If FieldConverter.TestFilenameOverWrite(strWorkStr, bOverWrite) Then
                                        If Not bOverWrite Then
                                            gpMessages.ReplaceError(intCount, 2, gpParam.DisplayName & EmbeddedResources.LoadFenlaNiaLanguageString(51285))
                                            Exit For
                                        End If
                                    End If
                                    newFields = WorkspaceTypeResolver.CreatePolygonFieldsModified(outFields)

                                Case Else
                                    gpMessages.ReplaceError(intCount, 2, gpParam.DisplayName & EmbeddedResources.LoadFenlaNiaLanguageString(51654))
                                    Exit For

                            End Select

                            ' If a builder returns Nothing, the cloned input fields are used
                            ' unchanged.
                            If Not (newFields Is Nothing) Then
                                outFields = newFields
                            End If

                            ' A clone of the output value gets polygon shape type and the chosen
                            ' fields, then is packed back into the parameter so the schema is
                            ' visible before the tool runs.
                            pClone = pValue
                            Dim outValue As IGPValue = pClone.Clone
                            Dim outFeatureClass As IDEFeatureClass = outValue
                            outFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon
                            pDETable = outFeatureClass
                            pDETable.Fields = outFields
                            outValue = pDETable

                            pGPUtil.PackGPValue(outValue, gpInputParam)

                        Case 3
                            'in_ztinfieldname         
                        Case 4
                            'rangeangle
                        Case 5
                            'rangeelev

                    End Select
                End If
            Next

            Return gpMessages
        Catch
            ' Any exception becomes one error wrapped around Err.Description, added to whatever
            ' messages already exist.
            gpMessages.AddError(2, EmbeddedResources.LoadFenlaNiaLanguageString(50258) & Err.Description & EmbeddedResources.LoadFenlaNiaLanguageString(50265))
            Validate = gpMessages
        End Try
    End Function 'Validate

    ''' <summary>
    ''' Reads the six parameters by index, checks the output and the registration, calls the worker
    ''' once and reports failure through message and the log.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim varElevLimit As Double
        Dim varAngleRange As Double

        Dim inPolygonUMFC As IFeatureClass = Nothing
        Dim inZTINFC As IFeatureClass = Nothing
        Try

            ' This local hides the field of the same name and holds the runtime values rather than
            ' the definitions.
            Dim pInParameters As IArray = paramvalues

            ' Reset the error count.
            ArcGisHelpers.ResetErrorCount()

            Dim gpParam As IGPParameter
            gpParam = pInParameters.Element(0) 'in_polygonunmod  

            pValue = gpParam.Value
            Dim pGPTemp1 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pGPTemp1 Is Nothing Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If
            Dim pQueryFilter As IQueryFilter = Nothing
            ' DecodeFeatureLayer fills inPolygonUMFC. The returned query filter is not passed on,
            ' so only the feature class reaches the worker.
            pGPUtil.DecodeFeatureLayer(pValue, inPolygonUMFC, pQueryFilter)

            gpParam = pInParameters.Element(1) 'in_ztin
            pValue = gpParam.Value
            Dim pGPTemp3 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pGPTemp3 Is Nothing Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If
            pQueryFilter = Nothing
            pGPUtil.DecodeFeatureLayer(pValue, inZTINFC, pQueryFilter)

            gpParam = pInParameters.Element(2) 'in_polygonmod
            pValue = gpParam.Value
            If TypeOf pValue Is IGPVariable Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If
            Dim pOutFName As String = pValue.GetAsText
            Dim pEnvSettings As IGeoProcessorSettings
            pEnvSettings = envMgr

            ' For an existing output, the OverwriteOutput environment decides the outcome. With it
            ' on, a warning is added and the output is deleted first. With it off, an error is
            ' added and the tool stops.
            If pGPUtil.Exists(pValue) Then
                If pEnvSettings.OverwriteOutput Then
                    message.AddWarning(pOutFName & EmbeddedResources.LoadFenlaNiaLanguageString(50343))
                    pGPUtil.Delete(pValue)
                Else
                    message.AddError(2, pOutFName & EmbeddedResources.LoadFenlaNiaLanguageString(50406))
                    Exit Sub
                End If
            End If


            gpParam = pInParameters.Element(3) 'ztinfieldname
            pValue = gpParam.Value
            Dim pGPTemp4 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pGPTemp4 Is Nothing Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If
            Dim pZTINFname As String = pValue.GetAsText


            ' This special field name requires the second layer to have Z values. If it does, the
            ' name is swapped for another resource string before being passed to the worker.
            If pZTINFname = EmbeddedResources.LoadFenlaNiaLanguageString(56796) Then

                If Not ArcGisHelpers.ET_FCHasZ(inZTINFC) Then
                    message.AddError(2, EmbeddedResources.LoadFenlaNiaLanguageString(56842))
                    Exit Sub
                Else
                    pZTINFname = EmbeddedResources.LoadFenlaNiaLanguageString(56807)
                End If
            End If

            gpParam = pInParameters.Element(4) 'rangangle
            pValue = gpParam.Value
            Dim pGPTemp5 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pGPTemp5 Is Nothing Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If
            ' An empty or non-numeric angle falls back to 315. For example, text "90" gives 90.0
            ' and text "abc" gives 315.
            If Not pValue.IsEmpty Then
                If IsNumeric(pValue.GetAsText) Then
                    varAngleRange = CDbl(pValue.GetAsText)
                Else
                    varAngleRange = 315
                End If
            Else
                varAngleRange = 315
            End If

            gpParam = pInParameters.Element(5) 'rangeelev
            pValue = gpParam.Value
            Dim pGPTemp6 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pGPTemp6 Is Nothing Then
                pValue = pGPUtil.UnpackGPValue(pValue)
            End If

            ' The elevation uses the same fallback rule with 45 as the default.
            If Not pValue.IsEmpty Then
                If IsNumeric(pValue.GetAsText) Then
                    varElevLimit = CDbl(pValue.GetAsText)
                Else
                    varElevLimit = 45
                End If
            Else
                varElevLimit = 45
            End If

            ' The sum of three table entries must equal 10. Otherwise the error handler is called
            ' and the tool stops before any output is written.
            Dim pPtZero As Integer = (2 * LookupTables.SecondaryIndexes(5)) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
            If pPtZero <> 10 Then
                Dim bErr As Boolean = ArcGisHelpers.ET_ErrorHandler(EmbeddedResources.LoadFenlaNiaLanguageString(137))
                Exit Sub
            End If

            ' A failed license test stops the tool with the same handler message as the check
            ' above.
            If Not (LookupTables2.ET_TestLicense(LookupTables2.ET_GPLicense())) Then

                ArcGisHelpers.ET_ErrorHandler(EmbeddedResources.LoadFenlaNiaLanguageString(137))
                Exit Sub
            End If


            ' pHistory is passed to the worker and then appears in the failure error and the
            ' failure log entry.
            Dim pHistory As String = EmbeddedResources.LoadFenlaNiaLanguageString(50592)
            Dim sMsg As String = EmbeddedResources.LoadFenlaNiaLanguageString(50647)
            LogFile.ET_WriteLogEntry(sMsg, DisplayName, True)
            Dim gpPolygonMod As IFeatureClass
            ' The worker creates the output at pOutFName. A Nothing result is the only failure
            ' signal checked here.
            gpPolygonMod = ConversionFlags.ET_ModifyPolygonWithZTIN(inPolygonUMFC, _
                                                     inZTINFC, _
                                                     pOutFName, _
                                                     pZTINFname, _
                                                     varAngleRange, _
                                                     varElevLimit, pHistory)

            ' On failure, one error is added and two log entries are written. On success, only two
            ' log entries are written and no message is added.
            If gpPolygonMod Is Nothing Then
                message.AddError(2, EmbeddedResources.LoadFenlaNiaLanguageString(50660) & DisplayName & pHistory)

                sMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.LoadFenlaNiaLanguageString(50695) & pHistory
                LogFile.ET_WriteLogEntry(sMsg, DisplayName, True)
                sMsg = EmbeddedResources.LoadFenlaNiaLanguageString(50712)
                LogFile.ET_WriteLogEntry(sMsg, EmbeddedResources.LoadFenlaNiaLanguageString(3394), False)

                Exit Sub
            Else

                sMsg = EmbeddedResources.LoadFenlaNiaLanguageString(50781)
                LogFile.ET_WriteLogEntry(sMsg, DisplayName, True)
                sMsg = EmbeddedResources.LoadFenlaNiaLanguageString(50712)
                LogFile.ET_WriteLogEntry(sMsg, EmbeddedResources.LoadFenlaNiaLanguageString(3394), False)


            End If
        Catch
            ' Any exception ends the run with a single error that joins the display name with
            ' Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.LoadFenlaNiaLanguageString(7839) & Err.Description)
            Exit Sub

        End Try
    End Sub
    ''' <summary>
    ''' A shared factory that returns a new instance with its own GPUtilities and an empty parameter
    ''' cache.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXModifyPolygonZTIN()
    End Function
End Class
End Namespace
