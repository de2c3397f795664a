' Defines a geoprocessing tool that takes a polygon feature layer and a second polygon layer that
' must carry Z values, and writes a new polygon feature class produced by
' TinVolumeCalculator.ETS_Polygon3DCharsETTin. ParameterInfo builds the three parameter
' definitions in a fixed order: polygons, characteristics layer, output. Validate and Execute both
' read the values by those positions 0, 1 and 2, so the order must stay in step across all three
' members. Validate checks the inputs and derives the output schema from the first input's fields
' plus five extra fields. Execute decodes the same values, handles overwriting, runs two license
' checks, calls the builder and logs the outcome.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports FenlaNia
Imports ETSCommonApp
Imports System.Management
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implementing IGPToolBackground lets the host ask whether the tool may run in background
''' processing; the shared IXLABEXTool function at the end returns a fresh instance.
''' </summary>
Public Class IXLABEXPolygon3dCharsPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Working slot for whichever parameter value is being inspected; Validate and Execute both
    ''' overwrite it, so it carries nothing meaningful from one call to the next.
    ''' </summary>
    Dim pGPValue As IGPValue
    ''' <summary>
    ''' Validate fills this with the definitions.
    ''' </summary>
    Dim [paramArray] As IArray
    Public ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' A new array is built on every read, and any failure while building it returns
            ' Nothing instead of throwing.
            Try
                Dim arrOutArray As IArray = New Array
                Dim pGPParam As IGPParameterEdit = New GPParameter

                ' First parameter
                Dim pGPFeatureClassDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                ' Restricting the domain to polygon geometry lets the framework's internal
                ' validation reject layers of other geometry types.
                pGPFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)

                pGPParam.DataType = New GPFeatureLayerType
                pGPParam.Domain = pGPFeatureClassDomain
                ' Starting with an empty typed value is what lets Validate skip the parameter
                ' through IsEmpty until the user fills it in.
                pGPParam.Value = New GPFeatureLayer
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = pResourceManager.GetString("GPTools_IXLABEXPolygon3dCharsPolygonZTIN_polys")
                pGPParam.Name = "in_Polygon_Layer"
                pGPParam.Enabled = True
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                arrOutArray.Add(pGPParam)

                ' Second parameter
                pGPParam = New GPParameter
                ' A fresh domain object is created so the two input parameters do not share one
                ' domain instance.
                pGPFeatureClassDomain = New GPFeatureClassDomain
                pGPFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)

                pGPParam.DataType = New GPFeatureLayerType
                pGPParam.Domain = pGPFeatureClassDomain
                pGPParam.Value = New GPFeatureLayer
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = pResourceManager.GetString("GPTools_IXLABEXPolygon3dCharsPolygonZTIN_chars")
                pGPParam.Name = "in_Chars_Layer"
                pGPParam.Enabled = True
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                arrOutArray.Add(pGPParam)

                'Output Geometry
                pGPParam = New GPParameter
                ' The output has no domain; its field list and shape type are filled in later by
                ' the output branch of Validate.
                pGPParam.DataType = New DEFeatureClassType
                pGPParam.Value = New DEFeatureClass
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGPParam.DisplayName = pResourceManager.GetString("GPTools_IXLABEXPolygon3dWall_polysout")
                pGPParam.Enabled = True
                pGPParam.Name = "Output_polygon_features"
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                arrOutArray.Add(pGPParam)

                Return arrOutArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Shared helper for unpacking, decoding, existence checks, deletion and packing in both
    ''' Validate and Execute.
    ''' </summary>
    Dim m_gpUtilities As GPUtilities = New GPUtilities

    ''' <summary>
    ''' Combines the framework's generic checks with tool-specific ones, replacing the message at a
    ''' parameter's index when a rule fails. An Exit For stops the loop, so later parameters,
    ''' including the output schema, are not processed on that pass.
    ''' </summary>
    Public Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim i As Integer
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim outMsg As IGPMessage
        Dim outGPMsgs As IGPMessages = New GPMessages
        Dim parameter As IGPParameter
        Dim editParameter As IGPParameter
        Dim inLayerValue As String = String.Empty
        Try
            ' The definitions are cached on first use, and later calls match them to paramvalues
            ' purely by index.
            If [paramArray] Is Nothing Then [paramArray] = Me.ParameterInfo
            '  Let the GPUtilites object check for obvious errors.
            outGPMsgs = m_gpUtilities.InternalValidate([paramArray], paramvalues, updateValues, True, envMgr)
            For i = 0 To [paramArray].Count - 1
                parameter = [paramArray].Element(i)
                editParameter = paramvalues.Element(i)
                pGPValue = m_gpUtilities.UnpackGPValue(editParameter)
                outMsg = outGPMsgs.GetMessage(i)
                ' Unset parameters are skipped, so they carry only whatever InternalValidate
                ' reported.
                If pGPValue.IsEmpty() = False Then
                    Select Case i
                        Case 0 'in_Poly_Layer
                            If m_gpUtilities.Exists(pGPValue) Then
                                inLayerValue = pGPValue.GetAsText()
                                ' Apostrophes are rewritten and the new text is stored back into
                                ' the value, so any later read of the value sees the rewritten
                                ' path; the returned message is discarded.
                                If inLayerValue.Contains("'") = True Then
                                    inLayerValue = WorkspaceTypeResolver.ReplaceApostrophes(inLayerValue)
                                    Dim msg1 As IGPMessage = pGPValue.SetAsText(inLayerValue)
                                End If
                                Call m_gpUtilities.DecodeFeatureLayer(pGPValue, pFeatureClass, Nothing)
                            End If
                        Case 1 'in_chars_Layer
                            If m_gpUtilities.Exists(pGPValue) Then
                                inLayerValue = pGPValue.GetAsText()
                                If inLayerValue.Contains("'") = True Then
                                    inLayerValue = WorkspaceTypeResolver.ReplaceApostrophes(inLayerValue)
                                    Dim msg1 As IGPMessage = pGPValue.SetAsText(inLayerValue)
                                End If
                                ' pFeatureClass is shared with the first branch and is overwritten
                                ' here with the characteristics class before the Z test.
                                Call m_gpUtilities.DecodeFeatureLayer(pGPValue, pFeatureClass, Nothing)

                                ' A characteristics layer without Z values fails validation, and
                                ' leaving the loop means the output schema is not refreshed until
                                ' the error is resolved.
                                If ArcGisHelpers.ET_FCHasZ(pFeatureClass) = False Then
                                    outGPMsgs.ReplaceError(i, 2, parameter.DisplayName & pResourceManager.GetString("GPTools_IXLABEXToolConstants_chars"))
                                    Exit For
                                End If
                            End If

                        Case 2  ' Output dataset name
                            ' Unlike the inputs, the output is processed without an existence
                            ' check, since the target normally does not exist yet.
                            inLayerValue = pGPValue.GetAsText()
                            If inLayerValue.Contains("'") = True Then
                                inLayerValue = WorkspaceTypeResolver.ReplaceApostrophes(inLayerValue)
                            End If

                            ' Schema work happens only when ET_SplitGDBFCName returns a non-empty
                            ' string. That string then picks the field-setting route: "in_memory",
                            ' one embedded resource value, or anything else, which is an error.
                            Dim strPathName As String = WorkspaceTypeResolver.ET_SplitGDBFCName(inLayerValue)
                            If strPathName <> String.Empty Then
                                ' The schema source is the first input, the polygon layer, not the
                                ' characteristics layer; if that input is still empty the output
                                ' is left untouched for this pass.
                                Dim parameterOne As IGPParameter = paramvalues.Element(0)
                                Dim pFCGPValue As IGPValue = m_gpUtilities.UnpackGPValue(parameterOne)
                                If pFCGPValue.IsEmpty Then Continue For
                                Dim outDEFC As IDETable = m_gpUtilities.DecodeDETable(pFCGPValue)
                                Dim pDEFeatureClass As IDEFeatureClass = outDEFC

                                Dim inFields As IFieldsEdit = CType(outDEFC.Fields, IFieldsEdit)
                                Dim cloneObj As IClone = inFields
                                ' Cloning the input fields lets fields be added below without
                                ' altering the schema object of the input dataset.
                                Dim newInFields As IFieldsEdit = CType(cloneObj.Clone, IFieldsEdit)

                                Dim outFields As IFields = Nothing

                                If strPathName = "in_memory" Then
                                    outFields = WorkspaceTypeResolver.SetMemoryOutputFields(CType(newInFields, IFields))
                                ElseIf strPathName = EmbeddedResources.GetString(2724) Then
                                    Dim existFlag As Boolean = True
                                    ' The error is raised only when the existence check itself
                                    ' returns True and sets existFlag to False; other combinations
                                    ' continue to the field setup.
                                    If FieldConverter.DoesFeatureClassExist(inLayerValue, existFlag) AndAlso existFlag = False Then
                                        outGPMsgs.ReplaceError(i, 2, parameter.DisplayName & pResourceManager.GetString("GPTools_IXLABEXToolConstants_outdatasetDBErr"))
                                        Exit For
                                    End If
                                    outFields = WorkspaceTypeResolver.SetOutputFields(CType(newInFields, IFields))
                                Else
                                    ' Any workspace string other than the two accepted ones is
                                    ' reported as an error on the output parameter.
                                    outGPMsgs.ReplaceError(i, 2, parameter.DisplayName & EmbeddedResources.GetString(51654))
                                    Exit For
                                End If

                                ' When the helper returns Nothing, the cloned input fields are
                                ' used unchanged as the base schema.
                                If outFields Is Nothing = False Then
                                    newInFields = CType(outFields, IFieldsEdit)
                                End If

                                ' Each of the five fields is added only when FindField returns -1,
                                ' so repeated validation never duplicates them; for example, if
                                ' the input already has DimText, only the other four are appended.
                                Dim outFieldScale As Long = 0
                                outFieldScale = newInFields.FindField("ScaleTextFld")
                                If outFieldScale = -1 Then
                                    Dim outField As IFieldEdit = New Field
                                    outField.Name = "ScaleTextFld"
                                    outField.Type = esriFieldType.esriFieldTypeDouble
                                    newInFields.AddField(outField)
                                End If

                                outFieldScale = newInFields.FindField("DimText")
                                If outFieldScale = -1 Then
                                    Dim outField As IFieldEdit = New Field
                                    outField.Name = "DimText"
                                    outField.Type = esriFieldType.esriFieldTypeDouble
                                    newInFields.AddField(outField)
                                End If

                                outFieldScale = newInFields.FindField("SLODistpage")
                                If outFieldScale = -1 Then
                                    Dim outField As IFieldEdit = New Field
                                    outField.Name = "SLODistpage"
                                    outField.Type = esriFieldType.esriFieldTypeDouble
                                    newInFields.AddField(outField)
                                End If

                                outFieldScale = newInFields.FindField("SLOcontours")
                                If outFieldScale = -1 Then
                                    Dim outField As IFieldEdit = New Field
                                    outField.Name = "SLOcontours"
                                    outField.Type = esriFieldType.esriFieldTypeDouble
                                    newInFields.AddField(outField)
                                End If

                                outFieldScale = newInFields.FindField("LabelText")
                                If outFieldScale = -1 Then
                                    Dim outField As IFieldEdit = New Field
                                    outField.Name = "LabelText"
                                    outField.Type = esriFieldType.esriFieldTypeDouble
                                    newInFields.AddField(outField)
                                End If

                                'Reassign values to orig FC
                                cloneObj = CType(pGPValue, IClone)
                                ' The output value is cloned so the value packed back is a
                                ' separate object that carries the polygon shape type and the
                                ' extended field list.
                                Dim newValue As IGPValue = cloneObj.Clone

                                Dim outPutfc As IDEFeatureClass = newValue

                                outPutfc.ShapeType = esriGeometryType.esriGeometryPolygon

                                outDEFC = outPutfc
                                outDEFC.Fields = newInFields

                                newValue = outDEFC


                                ' Packing the modified value into the edit parameter is what makes
                                ' the derived schema visible to the host and to downstream tools.
                                m_gpUtilities.PackGPValue(newValue, CType(editParameter, Object))
                            End If
                    End Select
                End If
            Next i
            Return outGPMsgs
        Catch
            ' Any exception appends one error wrapping Err.Description between two resource
            ' strings, and messages collected before the failure are kept.
            outGPMsgs.AddError(2, pResourceManager.GetString("GPTools_Toolvalidation_error") & Err.Description & pResourceManager.GetString("GPTools_Toolvalidation_error1"))
            Return outGPMsgs
        End Try
    End Function


    ''' <summary>
    ''' Reads the three values in definition order, so parameter positions must match ParameterInfo.
    ''' Failures from the builder are reported as messages and log entries rather than exceptions.
    ''' </summary>
    Public Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim descLayerOne As IFeatureClass = Nothing
        Dim descLayerTwo As IFeatureClass = Nothing
        Dim parameter As IGPParameter
        Dim outputFC As IFeatureClass = Nothing
        Dim Tin As ITin = Nothing
        Dim pMessage As String
        Try
            ' From here on a local holds the run values, not the definitions.
            Dim [paramArray] As IArray = paramvalues
            ' This check runs before any parameter is read; if it throws, the Catch block reports
            ' the error.
            ArcGisHelpers.ET_VerifySupportedOS()
            ' Get input polygon layer
            parameter = [paramArray].Element(0)
            pGPValue = parameter.Value

            ' Values bound through model variables are unpacked to their underlying value before
            ' decoding; the same step is repeated for each parameter.
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = m_gpUtilities.UnpackGPValue(pGPValue)
            End If

            m_gpUtilities.DecodeFeatureLayer(pGPValue, descLayerOne, Nothing)

            ' Get characteristics layer
            parameter = [paramArray].Element(1)
            pGPValue = parameter.Value

            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = m_gpUtilities.UnpackGPValue(pGPValue)
            End If
            m_gpUtilities.DecodeFeatureLayer(pGPValue, descLayerTwo, Nothing)


            ' Get output feature class
            parameter = [paramArray].Element(2)
            pGPValue = parameter.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = m_gpUtilities.UnpackGPValue(pGPValue)
            End If
            Dim pTextOut As String = pGPValue.GetAsText
            Dim pGPENV As IGeoProcessorSettings = envMgr

            ' An existing output is deleted with a warning only when the environment allows
            ' overwriting; otherwise the run ends with an error before any work is done.
            If m_gpUtilities.Exists(pGPValue) = True Then
                If pGPENV.OverwriteOutput = True Then
                    message.AddWarning(pTextOut & pResourceManager.GetString("GPTools_IXLABEXToolConstants_outdatasetDBWarning"))
                    Call m_gpUtilities.Delete(pGPValue)
                Else
                    message.AddError(2, pTextOut & pResourceManager.GetString("GPTools_IXLABEXToolConstants_outdatasetDBErr"))
                    Exit Sub
                End If
            End If

            ' The run stops with a message unless this weighted sum of three SecondaryIndexes
            ' entries equals 10; the license check below shows the same message on failure.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Call ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            If LookupTables2.CheckLicense(LookupTables2.GetLicenseInfo()) = False Then
                Call ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' pMessage is handed to the builder, and its content is appended to the error text
            ' when no feature class comes back.
            pMessage = EmbeddedResources.GetString(50592)
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)

            ' create output polygon dataset
            outputFC = TinVolumeCalculator.ETS_Polygon3DCharsETTin(descLayerOne, descLayerTwo, pTextOut, pMessage)

            ' A Nothing result is the only failure signal from the builder: one error is added,
            ' two log entries are written and the method exits.
            If outputFC Is Nothing Then
                message.AddError(2, pResourceManager.GetString("GPTools_IXLABEXToolConstants_running") & DisplayName & pMessage)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & pMessage, DisplayName, True)
                Call LogFile.ET_WriteLogEntry(pResourceManager.GetString("GPTools_GPToolConstants_finish"), EmbeddedResources.GetString(3394), False)
                Exit Sub
            Else
                ' On success only log entries are written; no message is added to the
                ' geoprocessing results.
                Call LogFile.ET_WriteLogEntry(pResourceManager.GetString("GPTools_GPToolConstants_finishOutput"), DisplayName, True)
                Call LogFile.ET_WriteLogEntry(pResourceManager.GetString("GPTools_GPToolConstants_finish"), EmbeddedResources.GetString(3394), False)
            End If

        Catch
            ' Exceptions are reported as a single error with Err.Description, and this path writes
            ' no log entry.
            message.AddError(2, DisplayName & pResourceManager.GetString("GPTools_IXLABEXToolConstants_execErr") & Err.Description)

        End Try
    End Sub
    ''' <summary>
    ''' The setter ignores its value, so the answer always comes from
    ''' ArcGisHelpers.SupportsBackgroundProcessing.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.SupportsBackgroundProcessing()
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing means no custom dialog class is supplied for this tool.
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return pResourceManager.GetString("GPTools_IXLABEXPolygon3dCharsPolygonZTIN_Dialog")
        End Get
    End Property
    Public ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Dim lengthS As Integer = 24
            ' The integer is passed as-is to NameFactory.ET_FullName, which builds the name object
            ' the host uses to refer to the tool.
            Return CType(NameFactory.ET_FullName(lengthS), IName)
        End Get
    End Property
    Public ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 330
        End Get
    End Property
    Public ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help path is the application directory joined directly to a resource string, so
            ' that string must supply any separator.
            Return MyServicesModule.Application.Info.DirectoryPath & pResourceManager.GetString("GPTools_Toolshelp_file")
        End Get
    End Property
    Public Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is delegated wholly to LookupTables2; Execute runs its own separate license
        ' check as well.
        Return LookupTables2.IsLicensed()
    End Function
    Public ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return pResourceManager.GetString("GPTools_GPToolConstant_xml")
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return pResourceManager.GetString("GPTools_IXLABEXPolygon3dCharsPolygonZTIN_Name")
        End Get
    End Property
    Public Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is provided for any parameter.
        GetRenderer = Nothing
    End Function
    ''' <summary>
    ''' Shared factory that returns a new tool instance, so no validation cache or working value is
    ''' shared between callers.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolygon3dCharsPolygonZTIN()
    End Function
End Class
End Namespace
