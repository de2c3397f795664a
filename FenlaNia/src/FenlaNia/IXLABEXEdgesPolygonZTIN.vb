' Defines a geoprocessing tool that takes a Z-enabled polygon feature class of triangle edges, an
' output path and an optional overwrite flag, and passes them to a core routine that writes edge
' features with edited Z values. ParameterInfo defines the three parameters in a fixed order, and
' both Validate and Execute read values by positions 0, 1 and 2. Validate caches those
' definitions, checks that the input exists and has Z values, and attaches a schema to the output
' so the dialog can show it before the run. Execute unpacks the values, deletes or refuses an
' existing output, runs license checks, calls the core routine and logs the start and the outcome.
' The pInGPValue field is reused as scratch by both methods.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.ADF

Imports RasterTools

Namespace FenlaNia
''' <summary>
''' The geoprocessing framework drives the tool through the IGPFunction members, and
''' IGPToolBackground reports whether it can run in the background.
''' </summary>
Public Class IXLABEXEdgesPolygonZTIN
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being examined. Validate and Execute both
    ''' overwrite it, so it carries no meaning from one call to the next.
    ''' </summary>
    Private pInGPValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached on the first Validate call and reused afterwards. Execute
    ''' leaves this field untouched.
    ''' </summary>
    Private pParameterInfo As IArray
    ''' <summary>
    ''' Helper used to unpack, pack, test existence of and delete geoprocessing values and to decode
    ''' layers into feature classes.
    ''' </summary>
    Private ETGPUtils As GPUtilities

    Public Sub New()
        ETGPUtils = New GPUtilitiesClass
    End Sub

    ''' <summary>
    ''' The setter discards its argument, so background support depends only on the core license
    ''' check each time the property is read.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return (ArcGisHelpers.ET_CheckCoreLicense())
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Also used as the method name in log entries and as part of Execute's error messages.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return ("Edit Z Values of Polygon ZTIN Edges")
        End Get
    End Property
    Private ReadOnly Property IGPFunction_FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateGPFunctionName(18), IName)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return (350)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is the application's directory followed directly by a stored name,
            ' with no separator added, so the stored name must supply its own leading separator.
            Return (My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139))
        End Get
    End Property
    Private ReadOnly Property IGPFunction_Metadatafile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return ("ZTIN_edges_prop.xml") 'set MetaData file name
        End Get
    End Property
    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return ("EditPolygonZTINEdges_ET")
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to use its default tool dialog.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' This check governs whether the tool is offered at all. Execute runs further license
        ' checks of its own before doing any work.
        Return (LookupTables2.ET_CheckSurfaceLicense())
    End Function

    ''' <summary>
    ''' Order matters: index 0 is the input polygons, 1 is the output feature class and 2 is the
    ''' overwrite flag, and Validate and Execute read values by these positions. A new array is
    ''' built on every read. Any exception during construction makes the property return Nothing
    ''' rather than a partial list.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParameters As IArray = New ArrayClass
                Dim pParameter As IGPParameterEdit

                'input
                Dim pFCDomain As IGPFeatureClassDomain
                pParameter = New GPParameterClass
                pFCDomain = New GPFeatureClassDomainClass
                ' Restricts the input domain to polygon geometry, so the dialog accepts only
                ' polygon layers.
                pFCDomain.AddType(esriGeometryType.esriGeometryPolygon)
                'must set the datatype as well
                pParameter.DataType = New GPFeatureLayerTypeClass
                pParameter.Domain = pFCDomain
                'must make up a new input value in order for the dialog to come up.
                pParameter.Value = New GPFeatureLayerClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = "Input ZTIN TriangleEdge Polygons"
                pParameter.Name = "InTriEdgePolys"
                pParameter.Enabled = True 'setting this false masks the parameter so the user can't use it. Don't use this option
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)

                'output
                pParameter = New GPParameterClass
                ' The output is typed as a data-element feature class so that Validate can give it
                ' a shape type and fields before the tool runs.
                pParameter.DataType = New DEFeatureClassTypeClass
                pParameter.Value = New DEFeatureClassClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = "Output Edge Polygons with Edited Z Values"
                pParameter.Enabled = True
                pParameter.Name = "OutEdgePolys"
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)

                'input Overwrite outputs option
                pParameter = New GPParameterClass
                pParameter.DataType = New GPBooleanTypeClass
                pParameter.Value = New GPBooleanClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = "Overwrite Outputs"
                pParameter.Enabled = True
                pParameter.Name = "OverwriteOut"
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional 'makes the parameter optional!!
                pParameters.Add(pParameter)

                Return pParameters

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Starts from the framework's standard checks, whose messages are indexed by parameter
    ''' position, then adds this tool's own checks. Empty values are passed over. The input must
    ''' exist and have Z values. A non-empty output name gets a schema packed back into its
    ''' parameter. A Z failure replaces the input's message and skips the remaining parameters, and
    ''' any exception returns the messages with one added error.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim i As Integer
        Dim pMessage As IGPMessage
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pGPParameter As IGPParameter
        Dim pGPParam As IGPParameter
        Dim pMessages As IGPMessages = New GPMessagesClass
        Dim OutName As String = String.Empty

        Try
            ' ParameterInfo builds a new array on every read, so it is built once and kept.
            If pParameterInfo Is Nothing Then pParameterInfo = ParameterInfo
            pMessages = ETGPUtils.InternalValidate(pParameterInfo, paramvalues, updateValues, True, envMgr)
            '******************now do what ArcToolbox and the standard NEW_ tool validation do*******************************************
            '*************go through each parameter, assuring that its value is OK*********************
            For i = 0 To pParameterInfo.Count - 1
                ' The definition and the supplied value at the same index describe the same
                ' parameter, which relies on ParameterInfo's fixed order.
                pGPParam = pParameterInfo.Element(i)
                pGPParameter = paramvalues.Element(i)
                pInGPValue = ETGPUtils.UnpackGPValue(pGPParameter)
                pMessage = pMessages.GetMessage(i)  'get the tool-supplied message for this parameter. Set the text below, as needed
                '******Start by doing any distinctive overall-type validation for this tool*********
                If pInGPValue.IsEmpty Then
                    GoTo ck_next_param 'empty input OK, keep checking other parameters
                ElseIf i = 0 Then 'check input data existence and type
                    ' A missing input keeps whatever message InternalValidate produced for it.
                    If ETGPUtils.Exists(pInGPValue) = False Then
                        GoTo ck_next_param  'keep the tool-provided message that says parameter value is required
                    Else
                        Dim strInput As String
                        strInput = pInGPValue.GetAsText
                        'strip out ".shp" if present
                        If strInput.Contains(".shp") Then
                            strInput = WorkspaceTypeResolver.ET_ReplaceDotShp(strInput)
                            ' The stripped text is written back into the unpacked value before
                            ' that value is decoded.
                            pInGPValue.SetAsText(strInput)
                        End If
                        'get the raw feature class for the input too
                        ETGPUtils.DecodeFeatureLayer(pInGPValue, pFeatureClass, Nothing)
                        'test for input being Z-enabled:
                        If ArcGisHelpers.ET_FCHasZ(pFeatureClass) = False Then
                            pMessages.ReplaceError(i, 2, (pGPParam.DisplayName & " must be a Z-enabled feature class"))
                            GoTo Check_done 'no use checking other parameter values
                        End If
                    End If
                ElseIf i = 1 Then  'check output data type and existence, if present
                    OutName = pInGPValue.GetAsText
                    'strip out ".shp" if present
                    If OutName.Contains(".shp") Then OutName = WorkspaceTypeResolver.ET_ReplaceDotShp(OutName)
                    'strip down to pathname if present
                    Dim strOutLayer As String = WorkspaceTypeResolver.ET_StripName(OutName)
                    ' If stripping leaves no name, the output value is left as entered and no
                    ' schema is built.
                    If strOutLayer = "" Then GoTo ck_next_param

                    Dim pFields As IFieldsEdit = Nothing
                    ' The collection starts empty, so each FindField below returns -1 and all five
                    ' fields are appended in order: three doubles, a string, then another double.
                    Dim pFieldsNew As IFields = New FieldsClass
                    If pFieldsNew IsNot Nothing Then
                        pFields = pFieldsNew
                    End If

                    Dim FieldExists As Long
                    Dim pField As IFieldEdit

                    FieldExists = pFields.FindField(EmbeddedResources.GetString(50188))
                    If FieldExists = -1 Then
                        pField = New FieldClass
                        pField.Name = EmbeddedResources.GetString(50188)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pFields.AddField(pField)
                    End If

                    FieldExists = pFields.FindField(EmbeddedResources.GetString(50209))
                    If FieldExists = -1 Then
                        pField = New FieldClass
                        pField.Name = EmbeddedResources.GetString(50209)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pFields.AddField(pField)
                    End If

                    FieldExists = pFields.FindField(EmbeddedResources.GetString(50226))
                    If FieldExists = -1 Then
                        pField = New FieldClass
                        pField.Name = EmbeddedResources.GetString(50226)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pFields.AddField(pField)
                    End If

                    FieldExists = pFields.FindField(EmbeddedResources.GetString(50243))
                    If FieldExists = -1 Then
                        pField = New FieldClass
                        pField.Name = EmbeddedResources.GetString(50243)
                        pField.Type = esriFieldType.esriFieldTypeString
                        pFields.AddField(pField)
                    End If

                    FieldExists = pFields.FindField(EmbeddedResources.GetString(11952))
                    If FieldExists = -1 Then
                        pField = New FieldClass
                        pField.Name = EmbeddedResources.GetString(11952)
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        pFields.AddField(pField)
                    End If

                    Dim cloner As IClone
                    ' The output value is cloned rather than edited in place. The copy is cast to
                    ' a data-element feature class so that its shape type and fields can be set.
                    cloner = CType(pInGPValue, IClone)
                    Dim pOutValue As IGPValue = CType(cloner.Clone, IGPValue)

                    Dim pOutFeatureClass As IDEFeatureClass = CType(pOutValue, IDEFeatureClass)
                    pOutFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline
                    Dim pOutTable As IDETable = CType(pOutFeatureClass, IDETable)
                    pOutTable.Fields = pFields

                    pOutValue = CType(pOutTable, IGPValue)

                    ' Packing the described feature class back into the parameter is what lets the
                    ' dialog and model tools see the output's schema before execution.
                    ETGPUtils.PackGPValue(pOutValue, pGPParameter)
                End If
ck_next_param:
            Next
Check_done:
            'Return the updated messages to the caller
            Return pMessages

        Catch
            ' The caught error's description is appended so the user sees the underlying cause.
            pMessages.AddError(2, "Problem validating these parameter values: " & Err.Description & ". Try re-opening ArcCatalog/ArcMap")
            Return pMessages 'try to return something
        End Try

    End Function

    ''' <summary>
    ''' Reads the three values by position, unwrapping any model variable to its underlying value
    ''' first. An existing output is deleted only when the environment's overwrite setting is on;
    ''' otherwise the run stops with an error. The tool's own overwrite flag plays no part in that
    ''' decision and is only passed on to the core routine. Any exception lands in the catch and is
    ''' reported as a parameter problem.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pParameterInfo As IArray = paramvalues

            ArcGisHelpers.ET_GP_ValidateLicenses()

            Dim pInputFC As IFeatureClass = Nothing
            Dim pOutFC As IFeatureClass
            Dim OutBaseName As String
            Dim bOverwrite As Boolean
            Dim pTempFC As IFeatureClass = Nothing

            Dim pGPParameter As IGPParameter
            pGPParameter = pParameterInfo.Element(0)
            pInGPValue = pGPParameter.Value
            ' Within a model a parameter may hold a variable rather than a value. TryCast returns
            ' Nothing for plain values, which are then used as they are.
            Dim pGPVar = TryCast(pInGPValue, IGPVariable)
            If pGPVar IsNot Nothing Then
                pInGPValue = ETGPUtils.UnpackGPValue(pInGPValue) 'from variable to value
            End If
            'get the raw feature class for the input too
            ETGPUtils.DecodeFeatureLayer(pInGPValue, pInputFC, Nothing)

            ' Get output path
            pGPParameter = pParameterInfo.Element(1)
            pInGPValue = pGPParameter.Value
            Dim pGPVar2 = TryCast(pInGPValue, IGPVariable)
            If pGPVar2 IsNot Nothing Then
                pInGPValue = ETGPUtils.UnpackGPValue(pInGPValue) 'from variable to value
            End If
            ' The output's text is passed to the core routine as the destination path.
            OutBaseName = pInGPValue.GetAsText  'just the pathname...
            ' The environment manager is cast to the settings interface to read the session-wide
            ' overwrite setting.
            Dim pGeoProcessorSettings As IGeoProcessorSettings = envMgr
            If ETGPUtils.Exists(pInGPValue) Then 'output already exists
                If pGeoProcessorSettings.OverwriteOutput Then
                    message.AddWarning(OutBaseName & " already exists, overwriting it")
                    ETGPUtils.Delete(pInGPValue) 'remove it if geoprocessor Overwrite flag is set
                Else
                    message.AddError(2, OutBaseName & " already exists and you're not allowed to overwrite it. Try turning off the background processing option in the tool's menu, then try running the tool again")
                    'ArcGIS insists on showing some bogus index error in the dialog. Just ignore it. It goes away in later releases
                    Exit Sub
                End If
            End If

            pGPParameter = pParameterInfo.Element(2)
            pInGPValue = pGPParameter.Value
            Dim pGPVar3 = TryCast(pInGPValue, IGPVariable)
            If pGPVar3 IsNot Nothing Then
                pInGPValue = ETGPUtils.UnpackGPValue(pInGPValue) 'from variable to value
            End If
            Dim pGPBool As IGPBoolean
            ' If the optional flag was left out or is not a boolean, TryCast yields Nothing and
            ' bOverwrite stays False.
            pGPBool = TryCast(pInGPValue, IGPBoolean)

            If pGPBool IsNot Nothing Then
                bOverwrite = pGPBool.Value
            End If

            'now go do it in the core logic
            ArcGisHelpers.ET_GP_ValidateLicenses()
            ' Both license checks return after showing an alert but add no message, so the run
            ' ends without a geoprocessing error.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bAlerted As Boolean = ArcGisHelpers.ShowLicenseAlert(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If LookupTables2.IsLicenseValid(LookupTables2.GetLicenseCode()) = False Then
                ArcGisHelpers.ShowLicenseAlert(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' Prefix of the error text. The core routine receives errMessage, and after a failure
            ' its value is shown to the user and logged.
            Dim errMessage As String = "EditZValuesOfPolyEdges_ET failed: "
            Dim methodName As String = DisplayName
            ' The start entry is written before the core call, so a later failure entry can be
            ' matched to this start.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), methodName, True)

            pOutFC = ConversionFlags.ET_EditEdgePolygonZValues(pInputFC, OutBaseName, bOverwrite, errMessage)
            ' A Nothing result from the core routine is the only failure signal checked here.
            If pOutFC Is Nothing Then
                message.AddError(2, "ET_GPedgesPolygonsZTIN failed: " & DisplayName & errMessage)
                ' Only the logged copy is prefixed with the version string; the message shown to
                ' the user is not.
                errMessage = ArcGisHelpers.ET_GetVerString() & ": " & errMessage
                methodName = DisplayName
                LogFile.ET_WriteLogEntry(errMessage, methodName, True)
                methodName = EmbeddedResources.GetString(50712)
                ' Both branches end with the same closing log entry, so every completed run leaves
                ' a start entry and an end entry.
                LogFile.ET_WriteLogEntry(methodName, EmbeddedResources.GetString(3394), False)
                Exit Sub
            Else
                methodName = DisplayName
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), methodName, True)
                methodName = EmbeddedResources.GetString(50712)
                LogFile.ET_WriteLogEntry(methodName, EmbeddedResources.GetString(3394), False)
            End If
        Catch
            message.AddError(2, DisplayName & ": Problem with parameter values: " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a new tool instance, so each caller gets its own cached
    ''' parameter definitions and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXEdgesPolygonZTIN()
    End Function
End Class
End Namespace
