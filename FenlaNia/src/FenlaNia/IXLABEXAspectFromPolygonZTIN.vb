' Wraps a terrain routine as a geoprocessing tool that takes a polygon feature layer with Z values
' and produces a new feature class of aspect results. ParameterInfo defines two parameters by
' position, the input layer at index 0 and the output feature class at index 1, and both Validate
' and Execute read them by those positions. Validate checks user values against the definitions
' cached in the pArrayInfo field, and it describes the derived output as point features with an
' ASPECT text field. Execute handles an existing output according to the overwrite setting, passes
' two licence gates, calls TerrainAnalysis.ETS_AspectFromETTin and logs the start and the outcome.
' The paramvar field is scratch storage shared by Validate and Execute and holds whichever value
' was unpacked last.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

#Region "Aspect From ETTin (Object Model)"
Namespace FenlaNia
Public Class IXLABEXAspectFromPolygonZTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground


    Private paramvar As ESRI.ArcGIS.Geodatabase.IGPValue
    Private pArrayInfo As ESRI.ArcGIS.esriSystem.IArray
    Private pUtils As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities
    ''' <summary>
    ''' The setter discards its value, so callers cannot switch background execution; the getter
    ''' always defers to the shared helper.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return My.Resources.ETS_AspectFromPolygonZTIN_Box
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            'returns the fullname of this tool this is used to launch this tool 
            Return CType(NameFactory.GetName(38), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 370
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The resource path is appended directly to the application directory with no
            ' separator inserted, so it has to carry its own leading separator.
            Return My.Application.Info.DirectoryPath & My.Resources.ETS_HelpFile_Path
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return My.Resources.ETS_AspectFromPolygonZTIN_mextension
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return My.Resources.ETS_AspectFromPolygonZTINName
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing here and from GetRenderer leaves the dialog and the rendering to
            ' the geoprocessing framework.
            Return Nothing
        End Get
    End Property
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsLicensed()
    End Function
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        ' define the parameters of your custom geoprocessing tool here
        Get

            ' Each read builds new parameter objects; on any exception the property returns
            ' Nothing rather than a partial array.
            Try
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.Array

                ' input shape/coverage
                Dim inParam As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Dim fcDomain As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomain
                ' The domain admits only polygon geometry, so other geometry types are rejected
                ' before the Z check in Validate runs.
                fcDomain.AddType(esriGeometryType.esriGeometryPolygon)

                inParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                inParam.Domain = CType(fcDomain, IGPDomain)
                inParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                inParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                inParam.DisplayName = My.Resources.ETS_ParameterNames_InputPolygonFeatureLayer
                inParam.Name = My.Resources.ETS_ParameterNames_InputPolygonFeatureLayer
                inParam.Enabled = True
                inParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(inParam)

                'output feature class
                inParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                inParam.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
                ' The output value starts as an empty feature class element, and Validate fills in
                ' its shape type and fields at index 1.
                inParam.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
                inParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                inParam.DisplayName = My.Resources.ETS_ParameterNames_OutputTIN
                inParam.Enabled = True
                inParam.Name = My.Resources.ETS_ParameterNames_OutputTIN
                inParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(inParam)

                ' The order of Add calls fixes the indices 0 and 1 that Validate and Execute rely
                ' on.
                Return parameterArray
            Catch
                Return Nothing
            End Try


        End Get
    End Property


    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        'UI Code
        Dim alocFClass As IFeatureClass = Nothing
        Dim msg As IGPMessage
        Dim gpMessages As IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        ' check the internal validate, which will check if the parameters are present and if they are valid
        Try
            'get the correct array of parameters
            If pArrayInfo Is Nothing Then pArrayInfo = ParameterInfo

            'internal validation
            gpMessages = pUtils.InternalValidate(pArrayInfo, paramvalues, updateValues, True, envMgr)

            ' The loop walks the definitions and indexes the user values at the same positions, so
            ' both arrays are expected to have the same count and order.
            For i = 0 To pArrayInfo.Count - 1
                Dim pTargetParam As IGPParameter = CType(pArrayInfo.Element(i), IGPParameter)
                Dim pUserParam As IGPParameter = CType(paramvalues.Element(i), IGPParameter)

                ' Each iteration overwrites the shared paramvar field, which therefore holds the
                ' last examined value once the loop ends.
                paramvar = pUtils.UnpackGPValue(pUserParam)

                'get the error message if there is one from the internal validate above
                msg = gpMessages.GetMessage(i)

                ' Empty values are left to the internal validation messages and get no further
                ' checks.
                If paramvar.IsEmpty() Then Continue For

                'Input polygon feature layer must have Z values
                If i = 0 Then
                    ' A missing input is skipped here because decoding it below would fail.
                    If Not pUtils.Exists(paramvar) Then Continue For

                    Dim inFC As String = paramvar.GetAsText()
                    ' A placeholder in the path is resolved, and the result is written back into
                    ' the value so later steps see the resolved text.
                    If inFC.Contains(My.Resources.ETS_ReplaceStringWithFunctionName) Then
                        inFC = WorkspaceTypeResolver.ReplaceFunctionName(inFC)
                        paramvar.SetAsText(inFC)
                    End If

                    ' DecodeFeatureLayer fills alocFClass with the layer's feature class, which
                    ' the Z check then inspects.
                    pUtils.DecodeFeatureLayer(paramvar, alocFClass, Nothing)
                    If ArcGisHelpers.ET_FCHasZ(alocFClass) Then Continue For

                    ' The message at this position becomes an error with code 2, and Exit For
                    ' skips the output step, so no derived schema is built while the input lacks
                    ' Z.
                    gpMessages.ReplaceError(i, 2, pTargetParam.DisplayName & EmbeddedResources.GetString(50903))
                    Exit For

                'Derived Output feature Class being added
                ElseIf i = 1 Then
                    ' Unlike the input, the resolved output path is kept only locally and is not
                    ' written back into the value.
                    Dim outFC As String = paramvar.GetAsText()
                    If outFC.Contains(My.Resources.ETS_ReplaceStringWithFunctionName) Then _
                        outFC = WorkspaceTypeResolver.ReplaceFunctionName(outFC)

                    Dim outName As String = WorkspaceTypeResolver.GetObjectFromInput(outFC)
                    ' An empty object name means the path gave nothing to build a schema for, so
                    ' this parameter is left unchanged.
                    If outName = String.Empty Then Continue For

                    Dim outElevFields As IFields = Nothing
                    ' The collection starts empty, so FindField below returns -1 and the ASPECT
                    ' field is always added.
                    Dim fClassFields As IFields = New Fields
                    Dim fieldsEdit As IFieldsEdit = fClassFields

                    If Not fieldsEdit Is Nothing Then
                        outElevFields = CType(fieldsEdit, IFields)
                    End If

                    Dim idfSlope As Long = outElevFields.FindField(My.Resources.CommonFieldName_Aspect)
                    If idfSlope = -1 Then
                        Dim slopeFieldEdit As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                        slopeFieldEdit.Name = "ASPECT"
                        slopeFieldEdit.Type = esriFieldType.esriFieldTypeString
                        fieldsEdit.AddField(slopeFieldEdit)
                    End If

                    ' The user's value is cloned so that the edits apply to a copy, and the copy
                    ' is then packed back into the parameter.
                    Dim outputFeatureClass As IClone = CType(paramvar, IClone)
                    Dim derivedOutput As IGPValue = CType(outputFeatureClass.Clone(), IGPValue)
                    Dim featureClass As IDEFeatureClass = CType(derivedOutput, IDEFeatureClass)
                    ' The derived output is declared as point features whose field list holds only
                    ' the ASPECT string field built above.
                    featureClass.ShapeType = esriGeometryType.esriGeometryPoint
                    Dim table As IDETable = CType(featureClass, IDETable)
                    table.Fields = CType(fieldsEdit, IFields)


                    derivedOutput = CType(table, IGPValue)

                    'Packing the feature class object with the new fields back to the parameter
                    pUtils.PackGPValue(derivedOutput, pUserParam)
                End If
            Next
            ' The messages are returned even when an error was placed at index 0, so the framework
            ' sees the Z failure.
            Return gpMessages
        Catch ex As Exception
            ' Any exception becomes an error message with code 2 instead of propagating out of
            ' validation.
            gpMessages.AddError(2, My.Resources.ETS_ExceptionCode & Err.Description & My.Resources.ETS_ExceptionCodeFinal)
            Return gpMessages
        End Try
    End Function
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, _
         ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
         ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, _
         ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim aoiInFC As IFeatureClass = Nothing
        Dim aoiOutFC As IFeatureClass
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pArrayInfo As ESRI.ArcGIS.esriSystem.IArray = paramvalues
            ' Position 0 holds the input polygon layer, matching the order set in ParameterInfo.
            Dim paramsurf As IGPParameter = CType(pArrayInfo.Element(0), IGPParameter)

            paramvar = paramsurf.Value
            ' Values supplied through model variables are unpacked to the value they carry before
            ' decoding; position 1 below gets the same treatment.
            Dim var As IGPVariable = TryCast(paramvar, IGPVariable)
            If var IsNot Nothing Then
                paramvar = pUtils.UnpackGPValue(paramvar)
            End If

            ' DecodeFeatureLayer fills aoiInFC, which is handed to the terrain routine unchanged.
            pUtils.DecodeFeatureLayer(paramvar, aoiInFC, Nothing)

            paramsurf = CType(pArrayInfo.Element(1), IGPParameter)
            paramvar = paramsurf.Value
            If TypeOf paramvar Is IGPVariable Then
                paramvar = pUtils.UnpackGPValue(paramvar)
            End If
            ' Only the text of the output is passed on, and the terrain routine creates the
            ' feature class from that name.
            Dim aoiOutFCName As String = paramvar.GetAsText

            Dim gp As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' With overwrite enabled an existing output is deleted after a warning; otherwise the
            ' run stops with an error before any work starts.
            If pUtils.Exists(paramvar) Then
                If gp.OverwriteOutput Then
                    message.AddWarning(aoiOutFCName & My.Resources.ETS_OutputAlreadyExists)
                    pUtils.Delete(paramvar)
                Else
                    message.AddError(2, aoiOutFCName & " already exists")
                    Exit Sub
                End If
            End If

            ' Helper objects are released before the licence checks and the extraction begin.
            ArcGisHelpers.ReleaseObjects()

            ' When the weighted sum of these three table entries is not 10, the licence status
            ' label is set and the run ends without adding an error message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.SetLicensedStatus(My.Resources.ETS_AdvLicensedStringLabel)
                Exit Sub
            End If

            ' The second gate behaves the same way: it updates the status label and exits quietly.
            If Not LookupTables2.IsLicensedFor(LookupTables2.GetIsLicensedString()) Then
                ArcGisHelpers.SetLicensedStatus(My.Resources.ETS_AdvLicensedStringLabel)
                Exit Sub
            End If

            ' errMessage is appended to the error and log text whenever the routine returns
            ' Nothing.
            Dim errMessage As String = My.Resources.ETS_NULL_String

            LogFile.ET_WriteLogEntry(My.Resources.ETS_MessageLogStart, DisplayName, True)

            'Call Extractor
            aoiOutFC = TerrainAnalysis.ETS_AspectFromETTin(aoiInFC, aoiOutFCName, errMessage)

            ' A Nothing result counts as failure, which produces one error message and two log
            ' entries, one for the tool and one for the model.
            If aoiOutFC Is Nothing Then
                message.AddError(2, My.Resources.ETS_ErrorTin & DisplayName & errMessage)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & My.Resources.ETS_MessageLogError & errMessage, DisplayName, True)
                LogFile.ET_WriteLogEntry(My.Resources.ETS_ModelNameTin, My.Resources.ETS_MessageLogFailure, False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry(My.Resources.ETS_MessageLogDone, DisplayName, True)
            LogFile.ET_WriteLogEntry(My.Resources.ETS_ModelNameTin, My.Resources.ETS_MessageLogSuccess, False)
        Catch ex As Exception
            ' Exceptions are reported as error messages, so Execute never throws to the framework.
            message.AddError(2, DisplayName & My.Resources.ETS_Exception & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' The shared factory returns a new instance on each call, so every tool object starts with its
    ''' own empty paramvar and pArrayInfo fields.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXAspectFromPolygonZTIN()
    End Function
End Class
End Namespace
#End Region
