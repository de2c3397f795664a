' A geoprocessing tool that reads a multipatch feature layer and writes flattened 2D polygons to a
' new feature class. ParameterInfo defines two positional parameters: index 0 is the input
' multipatch layer and index 1 is the output feature class. Validate runs the framework's own
' checks first. For the output it then builds a polygon schema from the input's fields plus a set
' of extra fields, and packs that schema back into the output value. Execute unpacks both values,
' deals with an existing output and checks the license, then hands the input feature class and
' output path to TinConverter.ETS_MultipatchToPolygons. The field m_inputFC is reused for
' whichever parameter value is being handled, so its contents depend on the last step that ran.
Imports System.Text
Imports System.Xml
Imports System.IO

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile

Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXMultipatchToPolygon
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Holds the parameter value currently being processed. Validate reassigns it on every loop
    ''' pass, and Execute sets it first to the input and then to the output, so after Execute it
    ''' refers to the output value.
    ''' </summary>
    Private m_inputFC As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Validate fills this from ParameterInfo only when it is Nothing.
    ''' </summary>
    Private m_paramvarArray As IArray
    ''' <summary>
    ''' One GPUtilities instance serves every unpack, validate, exists, delete, decode and pack call
    ''' made by this tool instance.
    ''' </summary>
    Private m_gpUtillities As GPUtilities = New GPUtilitiesClass()
    ''' <summary>
    ''' The setter discards whatever is assigned, so the reported value always comes from
    ''' ArcGisHelpers.CanRunInBackground.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Besides titling the tool, this text prefixes the error messages and log entries written by
    ''' Execute.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Multipatch To Polygons"
        End Get
    End Property

    Private ReadOnly Property esriSystem_IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GetFunctionName(22), IName)
        End Get
    End Property

    Private ReadOnly Property esriSystem_IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 210
        End Get
    End Property

    ''' <summary>
    ''' The help file path is built from the running application's directory, so the .chm is looked
    ''' up beside the application.
    ''' </summary>
    Private ReadOnly Property esriSystem_IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & "\Surface_Toolbox.chm"
        End Get
    End Property

    Private ReadOnly Property esriSystem_IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "Multipatch_To_Polygons.xml"
        End Get
    End Property

    ''' <summary>
    ''' Geoprocessing refers to the tool by this identifier, which is separate from the display
    ''' name.
    ''' </summary>
    Private ReadOnly Property esriSystem_IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_MultipatchToPolygons"
        End Get
    End Property

    ''' <summary>
    ''' Returning Nothing lets the framework use its default parameter dialog.
    ''' </summary>
    Private ReadOnly Property esriSystem_IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Private Function esriSystem_IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' This only reports licensing to the framework; Execute makes its own license check before
    ''' doing any work.
    ''' </summary>
    Private Function esriSystem_IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.IsLicensed()
    End Function

    ''' <summary>
    ''' Builds a new array on every get. Validate and Execute index parameters by position, so the
    ''' input must stay first and the output second. Any exception returns Nothing instead of an
    ''' array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try

                Dim paramvarArray As IArray = New ArrayClass
                Dim gpParam As IGPParameterEdit = New GPParameterClass
                Dim featureClassDomain As IGPFeatureClassDomain
                featureClassDomain = New GPFeatureClassDomainClass
                ' Restricting the domain to multipatch lets InternalValidate reject layers of any
                ' other geometry type.
                featureClassDomain.AddType(esriGeometryType.esriGeometryMultiPatch)
                ' inpu (Multi-Patch)
                gpParam.DataType = New GPFeatureLayerType
                gpParam.Domain = featureClassDomain
                gpParam.Value = New GPFeatureLayer
                gpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParam.DisplayName = "Input 3D Multi-Patch Feature Class"
                gpParam.Name = "Input_3D_Multipatch_Feature_Class"
                gpParam.Enabled = True
                gpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramvarArray.Add(gpParam)
                ' outfc (Polygon)
                gpParam = New GPParameterClass
                ' A DEFeatureClass output has a schema (fields and shape type) that Validate can
                ' describe before the tool runs.
                gpParam.DataType = New DEFeatureClassType
                gpParam.Value = New DEFeatureClass
                gpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                gpParam.DisplayName = "2D Output Feature Class"
                gpParam.Enabled = True
                gpParam.Name = "Output_2D_Feature_Class"
                gpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                paramvarArray.Add(gpParam)
                Return paramvarArray

            Catch ex As Exception
                ' If this returns Nothing, Validate fails when reading m_paramvarArray.Count and
                ' ends in its Catch block, which adds an error message.
                Return Nothing
            End Try
        End Get
    End Property

    Private Function esriSystem_IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim gpMsgErr As ESRI.ArcGIS.Geodatabase.IGPMessage
        Dim gpMsgs As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessagesClass
        Dim gpParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim gpParamInput As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim layername As String = String.Empty

        Try
            ' The parameter definitions are built once and cached; later Validate calls reuse
            ' them.
            If m_paramvarArray Is Nothing Then
                m_paramvarArray = ParameterInfo
            End If
            ' InternalValidate returns messages whose indices line up with the parameters, and the
            ' GetMessage(i) and ReplaceError(i, ...) calls below depend on that alignment.
            gpMsgs = CType(m_gpUtillities, ESRI.ArcGIS.Geoprocessing.IGPUtilities).InternalValidate(m_paramvarArray, paramvalues, updateValues, True, envMgr)

            For i As Integer = 0 To m_paramvarArray.Count - 1
                gpParam = m_paramvarArray.Element(i)
                gpParamInput = paramvalues.Element(i)
                m_inputFC = CType(m_gpUtillities, ESRI.ArcGIS.Geoprocessing.IGPUtilities).UnpackGPValue(gpParamInput)
                gpMsgErr = gpMsgs.GetMessage(i)
                ' Unfilled parameters are skipped, so an empty input or output triggers none of
                ' the extra handling.
                If Not m_inputFC.IsEmpty Then
                    Select Case (i)
                        Case 0
                            ' The input is cleaned only if it exists. When its text contains the
                            ' resource string, the quote characters are removed and the cleaned
                            ' text is written back into the value before the layer is decoded.
                            If CType(m_gpUtillities, ESRI.ArcGIS.Geoprocessing.IGPUtilities).Exists(m_inputFC) Then
                                layername = m_inputFC.GetAsText
                                If layername.Contains(EmbeddedResources.GetString(49799)) Then
                                    layername = WorkspaceTypeResolver.RemoveQuoteCharacters(layername)
                                    m_inputFC.SetAsText(layername)
                                End If
                                m_gpUtillities.DecodeFeatureLayer(m_inputFC, pFClass, Nothing)
                            End If
                        ' For the output, the class name at the end of the path decides which
                        ' field set the output gets. If the name comes back empty, no schema is
                        ' built.
                        Case 1
                            Dim pInFullString As String = m_inputFC.GetAsText
                            If pInFullString.Contains(EmbeddedResources.GetString(49799)) Then
                                pInFullString = WorkspaceTypeResolver.RemoveQuoteCharacters(pInFullString)
                            End If
                            Dim pInName As String = WorkspaceTypeResolver.GetClassNameOnly(pInFullString)
                            If pInName <> String.Empty Then
                                Dim paramvar As IGPParameter
                                Dim arcSDEValue As IGPValue
                                Dim de As IDETable

                                Dim fc As IDEFeatureClass
                                Dim tableFields As IFieldsEdit
                                Dim pDeFields As IFieldsEdit, pClone As IClone
                                paramvar = paramvalues.Element(0)
                                arcSDEValue = m_gpUtillities.UnpackGPValue(paramvar)
                                ' Without an input there are no fields to derive from, so this
                                ' pass is skipped and the output keeps whatever schema it already
                                ' had.
                                If arcSDEValue.IsEmpty Then Continue For
                                de = m_gpUtillities.DecodeDETable(arcSDEValue)
                                fc = de
                                tableFields = de.Fields
                                pClone = tableFields
                                ' The input's field collection is cloned, so adding fields below
                                ' changes only the copy and not the input's description.
                                pDeFields = pClone.Clone
                                Dim pFieldsOut As IFields = Nothing
                                ' Three cases: a name equal to the resource string gets the
                                ' architectural symbol field list, "PointsOfInterest" gets the
                                ' feature-code fields after a dimension check, and any other name
                                ' replaces the output's message with an error. Exit For stops
                                ' validating the remaining parameters.
                                If pInName = EmbeddedResources.GetString(2614) Then
                                    pFieldsOut = WorkspaceTypeResolver.GetArchitecturalSymbolFieldList(CType(pDeFields, IFields))
                                ElseIf pInName = "PointsOfInterest" Then
                                    Dim hasDimensions As Boolean = True
                                    ' hasDimensions starts as True, so the error is raised only
                                    ' when the check returns True and also reports no dimensions.
                                    ' Example: a PointsOfInterest path whose check returns True
                                    ' with hasDimensions False fails here, and no schema is
                                    ' packed.
                                    If FieldConverter.CheckForDimensionInString(pInFullString, hasDimensions) AndAlso Not hasDimensions Then
                                        gpMsgs.ReplaceError(i, 2, gpParam.DisplayName + " is not a File Geodatabase with dimensions! Please use a File Geodatabase with dimensions!")
                                        Exit For
                                    End If
                                    pFieldsOut = WorkspaceTypeResolver.AddFeatureCodeFieldsToFields(CType(pDeFields, IFields))
                                Else
                                    gpMsgs.ReplaceError(i, 2, gpParam.DisplayName + " must have either a 'Window', 'Door' or 'PointsOfInterest' query end to the path!")
                                    Exit For
                                End If
                                ' When a helper returns Nothing, the cloned input fields are used
                                ' unchanged.
                                If Not pFieldsOut Is Nothing Then
                                    pDeFields = pFieldsOut
                                End If
                                Dim newField As IFieldEdit
                                Dim idx As Long
                                ' Each FindField/AddField pair adds a field only when the name is
                                ' absent. A field the input already has keeps its existing type,
                                ' and a new OBJECTID is created as an integer.
                                idx = pDeFields.FindField("OBJECTID")
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = "OBJECTID"
                                    newField.Type = esriFieldType.esriFieldTypeInteger
                                    pDeFields.AddField(newField)
                                End If
                                ' The remaining added fields are all doubles whose names come from
                                ' resource strings. They are appended in this order, which sets
                                ' their order at the end of the output schema.
                                idx = pDeFields.FindField(EmbeddedResources.GetString(11899))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(11899)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(11916))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(11916)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(52521))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(52521)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(11952))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(11952)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(11973))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(11973)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(12011))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(12011)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(52544))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(52544)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                idx = pDeFields.FindField(EmbeddedResources.GetString(12062))
                                If idx = -1 Then
                                    newField = New Field
                                    newField.Name = EmbeddedResources.GetString(12062)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    pDeFields.AddField(newField)
                                End If
                                Dim pClone1 As IClone
                                ' The output value is cloned, so the shape type and fields are set
                                ' on a copy that is then packed back into the output parameter.
                                pClone1 = m_inputFC
                                Dim arcSDEValue1 As IGPValue
                                arcSDEValue1 = pClone1.Clone

                                Dim pdefc As IDEFeatureClass


                                pdefc = arcSDEValue1
                                ' The output is declared as polygon even though the input is
                                ' multipatch, matching the flattened geometry Execute writes.
                                pdefc.ShapeType = esriGeometryType.esriGeometryPolygon
                                de = pdefc
                                de.Fields = pDeFields
                                arcSDEValue1 = de
                                ' gpParamInput is paramvalues.Element(1) on this pass, so the new
                                ' schema goes into the caller's output parameter.
                                m_gpUtillities.PackGPValue(arcSDEValue1, gpParamInput)
                            End If
                    End Select

                End If
            Next
            Return gpMsgs
        Catch
            ' Any failure keeps the messages gathered so far and adds one error carrying the
            ' exception description from Err.
            gpMsgs.AddError(2, "Error in Validate: " & Err.Description & " GP messages are returned with this warning!")
            Return gpMsgs
        End Try

    End Function
    Private Sub esriSystem_IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim ipSurfaceLayer As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Try
            ' This local variable shadows the cached field. Execute reads positions directly from
            ' the values the framework passed in, not from ParameterInfo.
            Dim m_paramvarArray As IArray = paramvalues
            ArcGisHelpers.ValidGisTools()

            Dim gpParamVar As IGPParameter
            gpParamVar = m_paramvarArray.Element(0)
            m_inputFC = gpParamVar.Value
            ' Values can arrive as variables, and unpacking yields the underlying value so it can
            ' be decoded or read as text.
            If TypeOf m_inputFC Is IGPVariable Then
                m_inputFC = m_gpUtillities.UnpackGPValue(m_inputFC)
            End If
            ' Decoding fills pFClass, which is the feature class later passed to the converter.
            m_gpUtillities.DecodeFeatureLayer(m_inputFC, pFClass, Nothing)
            gpParamVar = m_paramvarArray.Element(1)
            m_inputFC = gpParamVar.Value
            Dim pGPVariable As IGPVariable = TryCast(m_inputFC, IGPVariable)
            If pGPVariable IsNot Nothing Then
                m_inputFC = m_gpUtillities.UnpackGPValue(m_inputFC)
            End If
            Dim pOutFC As String = m_inputFC.GetAsText
            Dim pSettings As IGeoProcessorSettings
            pSettings = envMgr

            ' An existing output is deleted with a warning only when overwriting is enabled.
            ' Otherwise an error is added and Execute returns before any work.
            If m_gpUtillities.Exists(m_inputFC) Then
                If pSettings.OverwriteOutput Then
                    message.AddWarning(pOutFC & " exists and will be overwritten!")
                    m_gpUtillities.Delete(m_inputFC)
                Else
                    message.AddError(2, pOutFC & " exists and cannot be overwritten!")
                    Exit Sub
                End If
            End If

            ' On a failed license check, the extension named by the resource string is checked in
            ' and Execute returns without adding a message. This happens after any existing output
            ' has already been deleted.
            If LookupTables2.CheckLicense(LookupTables2.GetUserInfo()) = False Then
                ArcGisHelpers.CheckInExtension(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' The same resource-derived expression is passed to the converter and appended to the
            ' failure messages.
            Dim layerExpr As String = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry("Create the polygon feature class to store the flattened polygons from the input Multipatch polygon feature class", DisplayName, True)

            ' A Nothing result is treated as failure: an error is added to the messages and the
            ' version and expression are logged.
            ipSurfaceLayer = TinConverter.ETS_MultipatchToPolygons(pFClass, pOutFC, layerExpr)
            If ipSurfaceLayer Is Nothing Then
                message.AddError(2, "Error in " & DisplayName & layerExpr)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & layerExpr, DisplayName, True)
                ' This separator line ends each run's log entries, on both the failure and success
                ' paths.
                LogFile.ET_WriteLogEntry("------------ ", "------------", False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry("Successfully created the polygon feature class", DisplayName, True)
            LogFile.ET_WriteLogEntry("------------ ", "------------", False)
        Catch
            ' Any exception becomes a single error prefixed with the display name, so the
            ' framework reports it instead of failing unhandled.
            message.AddError(2, DisplayName & ": " & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Each call returns a new instance, so cached parameters and the shared value field are never
    ''' shared between tool instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXMultipatchToPolygon()
    End Function
End Class
End Namespace
