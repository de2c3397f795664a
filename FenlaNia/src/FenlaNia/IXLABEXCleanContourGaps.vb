' Defines a geoprocessing tool that reads a polyline contour layer, a maximum gap distance and a
' numeric elevation field, and writes a cleaned contour feature class. ParameterInfo builds the
' four parameter definitions. Validate checks incoming values against those definitions and
' derives the output schema from the input layer's fields. Execute unpacks the same four values by
' index and passes them to ZValueProcessing.CleanContourGapsAndComplete. Positions 0 to 3 are
' shared by all three members, so reordering parameters in ParameterInfo needs matching changes in
' Validate's Select Case and in Execute's Element indexes.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXCleanContourGaps
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the most recently unpacked parameter value. Validate and Execute
    ''' overwrite it for each parameter, so its content only means something right after the line
    ''' that assigned it.
    ''' </summary>
    Private pValue As IGPValue
    ''' <summary>
    ''' Parameter definitions, cached lazily by Validate on its first call. Execute declares a local
    ''' with the same name that hides this field.
    ''' </summary>
    Private pParamsArray As IArray
    ''' <summary>
    ''' Shared helper instance used for unpacking and packing values, existence checks, deletion and
    ''' the standard internal validation.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New GPUtilities

#Region "IGPToolBackground Implementations"
    ''' <summary>
    ''' The setter discards its value, so callers cannot change background mode through this class.
    ''' Every read of the getter delegates to ArcGisHelpers.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.BackgroundProcessingEnabled()
        End Get
        Set(ByVal value As Boolean)
            'nothing needs to be done here
        End Set
    End Property
#End Region

#Region "IGPFunction Implementations"
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(26378)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateFunctionName(32), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 540
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath + EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(58313)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(13932)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' No custom renderer is supplied for any parameter.
    ''' </summary>
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the tool is licensed is decided entirely by LookupTables2.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.ValidateLicense()
    End Function

    ''' <summary>
    ''' Builds a fresh IArray on every read, holding four parameters in fixed order: input polyline
    ''' layer, output feature class, max gap distance and elevation field. If any step throws, the
    ''' catch returns Nothing rather than a partial array.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Dim pParamArray As IArray
            Dim pParameterArray As IArray
            Dim pFCDomain As IGPFeatureClassDomain
            Dim pFldDomain As IGPFieldDomain
            Dim pParameterEdit As IGPParameterEdit
            Dim pParamControl As New UID

            Try
                pParamControl.Value = EmbeddedResources.GetString(52145)

                pParameterArray = New ESRI.ArcGIS.esriSystem.ArrayClass

                '0: Feature Layer
                pParameterEdit = New GPParameterClass
                pFCDomain = New GPFeatureClassDomainClass
                ' Limiting the domain to polylines makes the input parameter reject point and
                ' polygon layers.
                pFCDomain.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)
                pParameterEdit.DataType = New GPFeatureLayerTypeClass
                pParameterEdit.Domain = pFCDomain
                pParameterEdit.Value = New GPFeatureLayerClass
                pParameterEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameterEdit.DisplayName = EmbeddedResources.GetString(50849)
                pParameterEdit.Name = EmbeddedResources.GetString(50876)
                pParameterEdit.Enabled = True
                pParameterEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParameterEdit)

                '1:Cleaned Feature Layer
                pParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' The output starts as an empty DEFeatureClass. Validate later fills in its shape
                ' type and fields, so the output's schema is known before the tool runs.
                pParameterEdit.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassTypeClass
                pParameterEdit.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClassClass
                pParameterEdit.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameterEdit.DisplayName = EmbeddedResources.GetString(49885)
                pParameterEdit.Name = EmbeddedResources.GetString(49926)
                pParameterEdit.Enabled = True
                pParameterEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParameterEdit)

                '2: Max Gap Distance
                pParameterEdit = New GPParameterClass
                pParameterEdit.DataType = New GPDoubleTypeClass
                pParameterEdit.Value = New GPDoubleClass
                pParameterEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameterEdit.DisplayName = EmbeddedResources.GetString(58366)
                pParameterEdit.Enabled = True
                pParameterEdit.Name = EmbeddedResources.GetString(58383)
                pParameterEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParameterEdit)

                '3: Elevation Field (must be filtered)
                pParameterEdit = New GPParameterClass
                pParameterEdit.DataType = New FieldTypeClass
                pFldDomain = New GPFieldDomainClass
                ' Only small integer, integer, single and double fields are allowed, so text or
                ' date fields cannot be picked as the elevation source.
                pFldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pParameterEdit.Domain = pFldDomain
                pParameterEdit.Value = New FieldClass
                pParameterEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameterEdit.DisplayName = EmbeddedResources.GetString(58400)
                pParameterEdit.Enabled = True
                'Dependency
                pParameterEdit.AddDependency(EmbeddedResources.GetString(50876))
                pParameterEdit.Name = EmbeddedResources.GetString(58425)
                pParameterEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterEdit.ControlCLSID = pParamControl
                pParameterArray.Add(pParameterEdit)

                'return
                pParamArray = pParameterArray
            Catch
                pParamArray = Nothing
            End Try

            'Finally
            Return pParamArray
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard internal validation first, then walks each parameter by index and adds
    ''' tool-specific checks. Messages are indexed like the parameters, so ReplaceError(i, ...)
    ''' attaches an error to the parameter at position i.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pMessages As IGPMessages = New GPMessagesClass
        Dim pMessage As IGPMessage
        Try
            'Internal Validation
            If pParamsArray Is Nothing Then
                ' Reusing ParameterInfo keeps validation tied to the same definitions the dialog
                ' shows. The array is built once and then kept in the field for later calls.
                pParamsArray = Me.IGPFunction_ParameterInfo
            End If
            pMessages = m_gpUtilities.InternalValidate(pParamsArray, paramvalues, updateValues, True, envMgr)
            'additional Validation
            Dim iCount As Integer = pParamsArray.Count - 1
            Dim pParameter As IGPParameter
            Dim pGPParameter As IGPParameter
            ' The loop bound comes from the definitions, so paramvalues is expected to hold at
            ' least as many elements as ParameterInfo defines.
            For i As Integer = 0 To iCount
                pParameter = pParamsArray.Element(i)
                pGPParameter = paramvalues.Element(i)
                pValue = m_gpUtilities.UnpackGPValue(pGPParameter)
                pMessage = pMessages.GetMessage(i)
                ' Empty values get no extra checks here; missing required values are reported by
                ' the internal validation above.
                If Not pValue.IsEmpty Then
                    Select Case i
                        Case 0 'Input Features
                            ' A nonexistent input skips the rest of case 0, so no prefix stripping
                            ' is tried on a path that does not resolve.
                            If m_gpUtilities.Exists(pValue) Then
                            Else
                                Exit Select
                            End If

                            'Strip Any Derived Layer Prefix
                            Dim pSourceName As String = pValue.GetAsText
                            ' When the text contains the prefix marker, the prefix is removed and
                            ' the stripped text is written back into the value, so later steps see
                            ' the source name.
                            If pSourceName.Contains(EmbeddedResources.GetString(49799)) Then
                                pSourceName = WorkspaceTypeResolver.StripLayerPrefix(pSourceName)
                                pMessage = pValue.SetAsText(pSourceName)
                            End If
                        Case 1 'Cleaned Output Features
                            Dim pFullDatasetname As String = pValue.GetAsText
                            If pFullDatasetname.Contains(EmbeddedResources.GetString(49799)) Then
                                pFullDatasetname = WorkspaceTypeResolver.StripLayerPrefix(pFullDatasetname)
                            End If
                            ' The stripped dataset name is used as a key for choosing the schema.
                            ' An empty result leaves the output schema underived for this
                            ' validation pass.
                            Dim pDataset As String = WorkspaceTypeResolver.StripDatasetName(pFullDatasetname)
                            If pDataset = String.Empty Then
                                Exit Select
                            End If

                            Dim InLayersPv As IGPParameter = paramvalues.Element(0)
                            Dim pInLayersVal As IGPValue = m_gpUtilities.UnpackGPValue(InLayersPv)
                            ' The output schema can only be derived once the input layer has a
                            ' value.
                            If pInLayersVal.IsEmpty Then Exit Select
                            Dim pInFds As IDETable = m_gpUtilities.DecodeDETable(pInLayersVal)
                            Dim pSourceFC As IDEFeatureClass = pInFds
                            '2 - Create a new fields schema based on the input FC
                            Dim pFieldsEdit As IFieldsEdit = pInFds.Fields
                            Dim cloneFld As IClone = pFieldsEdit
                            ' Cloning the input fields means the input layer's own field
                            ' collection is not altered while the new schema is assembled.
                            Dim pNewFieldsEdit As IFieldsEdit = cloneFld.Clone
                            Dim pNewFields As IFields = Nothing
                            ' The dataset key picks the schema builder. One key gets plain contour
                            ' fields, another gets snapshot contour fields after the layer is
                            ' checked, and any other key is reported as an error on the output
                            ' parameter.
                            Select Case pDataset
                                Case EmbeddedResources.GetString(2614)
                                    Dim pFieldsTmp As IFields = pNewFieldsEdit
                                    pNewFields = WorkspaceTypeResolver.GetContourFields(pFieldsTmp)
                                Case EmbeddedResources.GetString(2724)
                                    Dim bFound As Boolean = True
                                    If FieldConverter.DoesLayerContainCandidateSnapshots(pFullDatasetname, bFound) = True Then
                                        If bFound = False Then
                                            ' Exit For ends validation of all later parameters, so
                                            ' a distance error is not reported in the same pass.
                                            pMessages.ReplaceError(i, 2, pGPParameter.DisplayName & EmbeddedResources.GetString(51285))
                                            Exit For
                                        End If
                                    End If
                                    '2 - Create a new fields schema based on the input workspace
                                    Dim pFieldsTmp As IFields = pNewFieldsEdit
                                    pNewFields = WorkspaceTypeResolver.GetSnapshotContourFields(pFieldsTmp)
                                Case Else
                                    pMessages.ReplaceError(i, 2, pGPParameter.DisplayName & EmbeddedResources.GetString(51654))
                                    Exit For
                            End Select
                            ' If the chosen builder returns Nothing, the cloned input fields are
                            ' used unchanged.
                            If pNewFields Is Nothing = False Then
                                pNewFieldsEdit = pNewFields
                            End If
                            Dim pCloneLayer As ESRI.ArcGIS.esriSystem.IClone = pValue
                            ' The output value is cloned before its shape type and fields are set.
                            ' The result is packed back into the parameter, so the output reads as
                            ' a polyline feature class with the derived fields.
                            Dim pOutPrimaryRasterLayer As IGPValue = pCloneLayer.Clone
                            Dim pSrcFC As IDEFeatureClass = pOutPrimaryRasterLayer
                            pSrcFC.ShapeType = esriGeometryType.esriGeometryPolyline
                            pInFds = pSrcFC
                            pInFds.Fields = pNewFieldsEdit
                            pOutPrimaryRasterLayer = pInFds
                            m_gpUtilities.PackGPValue(pOutPrimaryRasterLayer, pGPParameter)
                        Case 2 'Max Gap Distance (return error if less than zero)
                            ' GetAsText returns a string that is converted implicitly for the
                            ' comparison with 0. A distance of 0 passes, while -0.5 gets an error
                            ' on this parameter.
                            If pValue.GetAsText < 0 Then
                                pMessages.ReplaceError(i, 2, pGPParameter.DisplayName & EmbeddedResources.GetString(58450))
                                Exit Select
                            End If
                        ' No extra checks are made here; the numeric-type restriction comes from
                        ' the field domain set in ParameterInfo.
                        Case 3 ' Elevation Field(Must be Numeric)
                    End Select
                End If
            Next i

            'Finally
            Return pMessages
        Catch
            ' Any exception during validation becomes a single error that wraps Err.Description in
            ' two resource strings. It is returned together with the messages gathered so far.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) + Err.Description + EmbeddedResources.GetString(50265))
            Return pMessages
        End Try

    End Function

    ''' <summary>
    ''' Reads the four parameter values in index order, handles an existing output, checks
    ''' licensing, writes a log heading and runs the cleaning routine. Failures are reported through
    ''' the message argument rather than thrown.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pInputCntrLayer As IFeatureClass = Nothing
        Dim pOutputCntrLayer As IFeatureClass
        Dim param As IGPParameter
        Dim pGeoProcessorSettings As IGeoProcessorSettings

        Dim dMaxDistance As Double
        Dim sElevationField As String = String.Empty
        Dim sOutFCName As String

        Try
            ' This local hides the pParamsArray field, so Execute always works on the values
            ' passed in, never on the cached definitions.
            Dim pParamsArray As IArray = paramvalues

            ''start background logging
            ArcGisHelpers.StartBackgroundRun()
            ' Input contour layer
            param = pParamsArray.Element(0)
            pValue = param.Value
            ' A parameter may hold a variable instead of a direct value, so each read unpacks it
            ' first; parameters 1 to 3 repeat the same pattern.
            If TypeOf pValue Is IGPVariable Then
                pValue = m_gpUtilities.UnpackGPValue(pValue)
            End If
            Dim pQueryFilter As IQueryFilter = Nothing
            ' DecodeFeatureLayer fills pInputCntrLayer and pQueryFilter through its by-reference
            ' arguments.
            m_gpUtilities.DecodeFeatureLayer(pValue, pInputCntrLayer, pQueryFilter)

            'output layer.
            param = pParamsArray.Element(1)
            pValue = param.Value
            If TypeOf pValue Is IGPVariable Then
                pValue = m_gpUtilities.UnpackGPValue(pValue)
            End If
            sOutFCName = pValue.GetAsText

            pGeoProcessorSettings = envMgr
            ' If the output exists and overwrite is enabled in the environment, the old output is
            ' deleted after a warning. Otherwise the run stops with an error before any processing
            ' starts.
            If m_gpUtilities.Exists(pValue) Then
                If pGeoProcessorSettings.OverwriteOutput Then
                    message.AddWarning(sOutFCName + EmbeddedResources.GetString(50343))
                    m_gpUtilities.Delete(pValue)
                Else
                    message.AddError(2, sOutFCName + EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            param = pParamsArray.Element(2)
            pValue = param.Value
            If TypeOf pValue Is IGPVariable Then
                pValue = m_gpUtilities.UnpackGPValue(pValue)
            End If
            ' The text is converted to Double implicitly; validation has already flagged negative
            ' values.
            dMaxDistance = pValue.GetAsText


            param = pParamsArray.Element(3)
            pValue = param.Value
            If TypeOf pValue Is IGPVariable Then
                pValue = m_gpUtilities.UnpackGPValue(pValue)
            End If
            sElevationField = pValue.GetAsText

            'Checking the validity of the ET license against the application being run
            Dim bResult As Boolean
            ' If either of the two license checks fails, the background run is ended with a
            ' resource message and Execute returns without adding anything to message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bResult = ArcGisHelpers.EndBackgroundRun(EmbeddedResources.GetString(137))
                Return
            End If
            If LookupTables2.IsLevelSupported(LookupTables2.GetLicenseLevel()) = False Then ArcGisHelpers.EndBackgroundRun(EmbeddedResources.GetString(137)) : Return

            'write first entry in the log file.
            Dim sMessage As String = EmbeddedResources.GetString(50592)
            Dim sArguments As String = EmbeddedResources.GetString(50647)
            Dim sDescription As String = Me.IGPFunction_DisplayName
            Dim bIsHeading As Boolean = True
            ' The log heading uses the tool's display name as its description.
            bResult = LogFile.ET_WriteLogEntry(sArguments, sDescription, bIsHeading)

            ' The routine receives the source feature class, the output name as text, the
            ' elevation field name and the distance. A Nothing result is treated as failure.
            pOutputCntrLayer = ZValueProcessing.CleanContourGapsAndComplete(pInputCntrLayer, sOutFCName, sElevationField, dMaxDistance)

            If pOutputCntrLayer Is Nothing Then
                ' sMessage holds the log-entry text read earlier, and it is appended to the
                ' failure text.
                message.AddError(2, EmbeddedResources.GetString(58521) & sMessage)
                Exit Sub
            End If

            'Else we're done here... finished
        Catch
            ' Any exception becomes one error built from the display name, a resource separator
            ' and Err.Description. The Sub then ends normally.
            message.AddError(2, Me.IGPFunction_DisplayName + EmbeddedResources.GetString(7839) + Err.Description)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Shared factory that returns a new instance on each call, so per-instance fields such as
    ''' pValue and pParamsArray are not shared between instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCleanContourGaps()
    End Function
End Class
End Namespace
