' Defines a geoprocessing tool that turns a polygon feature class carrying z-values into a slope
' feature class, reporting slope as percent or degrees and grouping it by class breaks from an
' optional text file or from defaults. The framework reads ParameterInfo for four parameters,
' calls Validate while the user edits them, then calls Execute with the final values, and all
' three rely on the same index order 0 to 3. Validate checks the input for z-values and packs a
' point schema with one string field into the output parameter. Execute unpacks the values,
' handles an existing output according to the overwrite setting, passes the license gates, then
' hands the work to TerrainAnalysis.ETS_SlopeFromETTin and logs the result. The myGPValue field is
' scratch space for both Validate and Execute, and the first Validate call builds
' myParametersArray.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXSlopeFromPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground

#Region "Class Level Variables"

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being examined; Validate and Execute both
    ''' overwrite it, so it carries no meaning between calls.
    ''' </summary>
    Private myGPValue As IGPValue
    ''' <summary>
    ''' Parameter definitions built once from ParameterInfo on the first Validate call and reused
    ''' after that; Validate pairs element i of this array with element i of the incoming values.
    ''' </summary>
    Private myParametersArray As IArray
    Private myGPUtilities As GPUtilities = New GPUtilities

#End Region

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Slope as percent from Polygon TIN"
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim pName As IName
            pName = NameFactory.CreateToolName(40)
            Return pName
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 390
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path depends on the running application's folder, so ETGPTools.html must
            ' sit beside the assembly.
            Return My.Application.Info.DirectoryPath & "\ETGPTools.html"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "IXLABEXSlopeFromPolygonZTIN"
        End Get
    End Property

    ' The tool's name, the key that IXLABEXFactory creates it by.
    Private Const toolname As String = "SlopeFromPolygonZTIN"
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return toolname
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Nothing means the tool supplies no custom dialog class.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsToolLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' Insertion order fixes the indices: 0 input polygons, 1 output, 2 units, 3 class
                ' breaks file. Validate's Select Case and Execute's Element calls rely on these
                ' positions, so any reordering must be matched in both places.
                Dim parameterArray As IArray = New ArrayClass

                'Input Polygon feature class
                Dim parameter0FCDom As IGPFeatureClassDomain
                Dim parameter0 As IGPParameterEdit = New GPParameter
                parameter0FCDom = New GPFeatureClassDomain
                ' Restricting the domain to polygon geometry keeps point and line layers out of
                ' the input.
                parameter0FCDom.AddType(esriGeometryType.esriGeometryPolygon)
                parameter0.DataType = New GPFeatureLayerType
                parameter0.Domain = parameter0FCDom
                parameter0.Value = New GPFeatureLayer
                parameter0.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter0.DisplayName = "Input Polygon Zone Feature Class"
                parameter0.Name = "Input_Feature_Class"
                parameter0.Enabled = True
                parameter0.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter0)

                'Output Feature Class
                Dim parameter1 As IGPParameterEdit = New GPParameter
                parameter1.DataType = New DEFeatureClassType
                parameter1.Value = New DEFeatureClass
                parameter1.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter1.DisplayName = "Output Feature Class"
                parameter1.Enabled = True
                parameter1.Name = "Output_Feature_Class"
                parameter1.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter1)

                'Slope units
                Dim parameter2 As IGPParameterEdit = New GPParameter
                parameter2.DataType = New GPStringType
                parameter2.Value = New GPString
                parameter2.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter2.DisplayName = "Units"
                parameter2.Enabled = True
                parameter2.Name = "Units"
                parameter2.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' A coded-value domain limits Units to the two constants, so Execute only ever
                ' compares against ET_Percent.
                Dim parameter2Domain As IGPCodedValueDomain = New GPCodedValueDomain
                parameter2Domain.AddStringCode(ET_Percent, ET_Percent)
                parameter2Domain.AddStringCode(ET_Degrees, ET_Degrees)
                parameter2.Domain = parameter2Domain
                parameterArray.Add(parameter2)

                'Class Breaks File
                Dim parameter3 As IGPParameterEdit = New GPParameter
                parameter3.DataType = New DETextFileType
                parameter3.Value = New DETextFile
                parameter3.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter3.DisplayName = "Class Breaks File"
                parameter3.Name = "Class Breaks File"
                parameter3.Enabled = True
                ' Optional, so Execute must cope with an empty path; it then falls back to the
                ' default breaks.
                parameter3.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter3)

                'Return the populated parameter array
                Return parameterArray
            Catch
                ' Any failure while building the definitions returns Nothing. Validate then stores
                ' Nothing, its use of the array throws into its own Catch, and the next Validate
                ' call tries again.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's generic checks first, then adds tool-specific checks. Index 0 must
    ''' point to a feature class with z-values, and index 1 gets an output schema packed back into
    ''' its parameter. Only parameters whose unpacked value is non-empty take part, so an unset
    ''' output is never given a schema.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pOutFeatClass As IFeatureClass = Nothing
        Dim i As Integer
        Dim paramvar As IGPParameter
        Dim gpparam As IGPParameter
        Dim gpMessage As IGPMessage
        Dim returnMessages As IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        Dim userWorkspace As String = String.Empty
        Dim newInput As String
        Try
            'Use the code provided by the tool dialog factory to
            '  check that all required parameters have been populated and that all
            '  input values meet the parameter data type requirements.
            If myParametersArray Is Nothing Then
                myParametersArray = Me.ParameterInfo
            End If
            ' InternalValidate produces the message collection that later checks overwrite by
            ' index, so message i always belongs to parameter i.
            returnMessages = myGPUtilities.InternalValidate(myParametersArray, paramvalues, updateValues, True, envMgr)

            'Check that there is a z-value or the required fields in the input as a TIN.
            For i = 0 To myParametersArray.Count - 1
                paramvar = myParametersArray.Element(i)
                gpparam = paramvalues.Element(i)
                ' Unpacking resolves variables and layers to the underlying value. The result goes
                ' into the shared field, replacing whatever Execute or an earlier iteration left
                ' there.
                myGPValue = myGPUtilities.UnpackGPValue(gpparam)
                gpMessage = returnMessages.GetMessage(i)

                'Only do checks on the required parameters if parameters can be unpacked.
                If myGPValue.IsEmpty = False Then
                    'Check for valid Input Feature Class with Z-values.
                    Select Case i
                        Case 0
                            ' The z-value check runs only when the input actually exists; a
                            ' missing input is left to the messages InternalValidate produced.
                            If myGPUtilities.Exists(myGPValue) Then
                                newInput = myGPValue.GetAsText
                                ' Input text containing the ET_Percent string is passed through
                                ' ET_CleanName and written back into the value before decoding.
                                If newInput.Contains(ET_Percent) Then
                                    newInput = WorkspaceTypeResolver.ET_CleanName(newInput)
                                    myGPValue.SetAsText(newInput)
                                End If
                                ' Fills pOutFeatClass with the input's feature class, which
                                ' ET_FCHasZ then inspects.
                                myGPUtilities.DecodeFeatureLayer(myGPValue, pOutFeatClass, Nothing)
                                If Not ArcGisHelpers.ET_FCHasZ(pOutFeatClass) Then
                                    returnMessages.ReplaceError(i, 2, paramvar.DisplayName & " does not have z-values or is not a TIN.")
                                    ' Stopping the loop here means the output parameter at index 1
                                    ' gets no schema while the input is rejected.
                                    Exit For
                                End If
                            End If
                            Exit Select
                        Case 1
                            'Set up the schema of the output Feature Class.
                            newInput = myGPValue.GetAsText
                            If newInput.Contains(ET_Percent) Then
                                newInput = WorkspaceTypeResolver.ET_CleanName(newInput)
                            End If
                            ' The output schema is built only when ET_SplitPath yields a non-empty
                            ' result; otherwise the output value is left untouched.
                            Dim splits As String = WorkspaceTypeResolver.ET_SplitPath(newInput)
                            If Not splits = String.Empty Then
                                'Create the field structure for the output fc.
                                Dim pFieldsEdit As IFieldsEdit = Nothing
                                Dim outFields As IFields = New FieldsClass
                                If Not outFields Is Nothing Then pFieldsEdit = CType(outFields, IFieldsEdit)
                                ' outFields was just created empty, so FindField returns -1 and
                                ' the string field named ET_OIDFieldName is always added.
                                Dim idx As Long = pFieldsEdit.FindField(ET_OIDFieldName)
                                If idx = -1 Then
                                    Dim pFieldFeatSLOPED As IFieldEdit = New FieldClass
                                    pFieldFeatSLOPED.Name = ET_OIDFieldName
                                    pFieldFeatSLOPED.Type = esriFieldType.esriFieldTypeString
                                    pFieldsEdit.AddField(pFieldFeatSLOPED)
                                End If

                                ' The schema is set on a clone, and the clone is packed back into
                                ' gpparam, so the parameter ends up holding a new value object.
                                Dim outputDEPath As IClone = CType(myGPValue, IClone)
                                Dim outputValue As IGPValue = CType(outputDEPath.Clone, IGPValue)
                                Dim pOutDEFeatClass As IDEFeatureClass = CType(outputValue, IDEFeatureClass)
                                ' The output is described as a point feature class whose only
                                ' listed field is that string field, and the parameter carries
                                ' this description before Execute runs.
                                pOutDEFeatClass.ShapeType = esriGeometryType.esriGeometryPoint
                                Dim pOutDETable As IDETable = CType(pOutDEFeatClass, IDETable)
                                pOutDETable.Fields = pFieldsEdit
                                outputValue = CType(pOutDETable, IGPValue)
                                myGPUtilities.PackGPValue(outputValue, gpparam)
                            End If
                            Exit Select
                    End Select

                End If
            Next i

            Return returnMessages
        Catch
            ' Any exception adds one error carrying Err.Description; messages gathered before the
            ' failure are still returned.
            returnMessages.AddError(2, "An error occurred: " & Err.Description & "")
            Return returnMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads the four parameters by index and settles the output's existence and the unit flag. It
    ''' picks class breaks, passes the license gates, then calls ETS_SlopeFromETTin with the output
    ''' path. Every failure is reported through message or the log, and nothing is rethrown.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pPolygonFC As IFeatureClass = Nothing
        Dim gpParameter As IGPParameter
        Dim outputFC As IFeatureClass = Nothing

        Dim slopeFile As String
        Dim overwrite As Boolean
        Dim checkedIn As Boolean
        'Slope measurement is true for percent and false for degrees.
        Dim slopeMeasure As String
        Dim breakFileName As String
        Dim theBreaks As Dictionary(Of Double, String)
        'Returned slope feature class.
        Dim returnedFC As IFeatureClass
        Dim retMessage As String

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim myParametersArray As IArray = paramvalues

            'Input polygon feature layer
            gpParameter = paramvalues.Element(0)
            myGPValue = gpParameter.Value
            ' Values coming from model variables arrive wrapped as IGPVariable and are unwrapped
            ' to the real value; the same pattern repeats for each parameter.
            If TypeOf myGPValue Is IGPVariable Then
                myGPValue = myGPUtilities.UnpackGPValue(myGPValue)
            End If
            myGPUtilities.DecodeFeatureLayer(myGPValue, pPolygonFC, Nothing)

            'Output feature class
            gpParameter = paramvalues.Element(1)
            myGPValue = gpParameter.Value
            If TypeOf myGPValue Is IGPVariable Then
                myGPValue = myGPUtilities.UnpackGPValue(myGPValue)
            End If

            slopeFile = myGPValue.GetAsText
            Dim pGPEnvironmentMgr As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            ' With the OverwriteOutput setting on, an existing output is deleted after a warning.
            ' With it off, the method stops with an error before any slope work.
            If myGPUtilities.Exists(myGPValue) Then
                If pGPEnvironmentMgr.OverwriteOutput = True Then
                    message.AddWarning(slopeFile & " already exists and will be overwritten.")
                    myGPUtilities.Delete(myGPValue)
                Else
                    message.AddError(2, slopeFile & " already exists. Use a different output name or enable overwrite output")
                    Exit Sub
                End If
            End If

            'Units
            gpParameter = paramvalues.Element(2)
            myGPValue = gpParameter.Value
            If TypeOf myGPValue Is IGPVariable Then
                myGPValue = myGPUtilities.UnpackGPValue(myGPValue)
            End If
            slopeMeasure = myGPValue.GetAsText
            ' Only an exact match with ET_Percent sets overwrite to True; the other unit sets
            ' False. Despite its name, overwrite carries the unit choice into the class-break
            ' lookup and the slope call, while output overwriting was settled above from the
            ' environment.
            If slopeMeasure = ET_Percent Then
                overwrite = True
            Else
                overwrite = False
            End If

            'Class Breaks Text File
            gpParameter = paramvalues.Element(3)
            myGPValue = gpParameter.Value
            If TypeOf myGPValue Is IGPVariable Then
                myGPValue = myGPUtilities.UnpackGPValue(myGPValue)
            End If
            breakFileName = myGPValue.GetAsText
            ' A blank or whitespace-only path uses the default breaks. A named file whose reading
            ' returns Nothing also falls back to the defaults, without any message.
            If Len(Trim(breakFileName)) > 0 Then
                theBreaks = ClassBreakTools.ET_GetClassBreaks(breakFileName, overwrite)
                If theBreaks Is Nothing Then
                    theBreaks = ClassBreakTools.ET_GetDefaultClassBreaks(overwrite)
                End If
            Else
                theBreaks = ClassBreakTools.ET_GetDefaultClassBreaks(overwrite)
            End If

            ArcGisHelpers.CheckForTerrainOrTinLic()

            ' Three SecondaryIndexes entries are combined as twice entry 5 plus entries 2 and 9.
            ' For example, 3, 2 and 2 give 6 + 2 + 2 = 10 and pass. Any total other than exactly
            ' 10 checks the tool's license back in and returns without output or a message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                checkedIn = ArcGisHelpers.CheckInETLicense(toolname)
                Exit Sub
            End If

            'Check out the required extension licenses.
            If Not LookupTables2.CheckOutFenlaNiaLicense(LookupTables2.GetLicenseName()) Then
                ' A failed extension checkout also checks the tool license back in and returns
                ' silently, adding nothing to message.
                ArcGisHelpers.CheckInETLicense(toolname)
                Exit Sub
            Else
                retMessage = "ET Extensions Eval Licensing"
            End If

            Dim logstring As String = "Check out Extensions check: "
            Dim threadStatus As String = DisplayName
            LogFile.ET_WriteLogEntry(logstring, threadStatus, True)

            ' retMessage goes in holding the licensing text. A Nothing result is treated as
            ' failure, and retMessage is then appended directly after DisplayName in the error
            ' text.
            returnedFC = TerrainAnalysis.ETS_SlopeFromETTin(pPolygonFC, slopeFile, theBreaks, overwrite, retMessage)
            If returnedFC Is Nothing Then
                message.AddError(2, "An error has occurred in " & DisplayName & retMessage)
                logstring = ArcGisHelpers.ET_GetVerString() & "Execution Error:  " & retMessage
                threadStatus = DisplayName
                LogFile.ET_WriteLogEntry(logstring, threadStatus, True)
                ' The failure path still writes the same completion entry as a successful run, so
                ' the log shows the end of every run that reaches the slope call.
                logstring = "Execution of " & ETpluginID & " Geoprocessing tool complete."
                threadStatus = ETpluginID
                LogFile.ET_WriteLogEntry(logstring, threadStatus, False)
                Exit Sub
            End If

            logstring = "Successful execution of " & toolname & " geoprocessing tool."
            threadStatus = DisplayName
            LogFile.ET_WriteLogEntry(logstring, threadStatus, True)

            logstring = "Execution of " & ETpluginID & " Geoprocessing tool complete."
            threadStatus = ETpluginID
            LogFile.ET_WriteLogEntry(logstring, threadStatus, False)
        Catch
            ' Exceptions from any step become one error prefixed with the tool's display name; the
            ' method never throws to the framework.
            message.AddError(2, DisplayName & ": " & Err.Description)
        End Try

    End Sub


#Region "IGPToolBackground"


    ''' <summary>
    ''' The setter ignores its value, so the answer always comes from ET_IsBackgroundable at the
    ''' time it is read.
    ''' </summary>
    Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_IsBackgroundable()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Each call returns a new instance with its own myGPValue and myParametersArray, so instances
    ''' share no state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXSlopeFromPolygonZTIN()
    End Function
End Class
End Namespace
