' Geoprocessing tool that gathers five inputs and passes them to ConversionFlags.ET_ModifyESRITIN:
' a TIN given as a dataset or a layer, a feature layer, an output TIN path, a surface mode string
' and a height field. ParameterInfo defines the five parameters in a fixed order, and both
' Validate and Execute read them by position 0 to 4, so that order must not change. Validate runs
' the standard framework checks, then checks the input TIN's data type and copies the feature
' layer's extent and spatial reference onto the output TIN value. Execute unpacks each value,
' checks the surface mode against the layer's shape type and resolves the height field. It then
' passes two lookup-table checks, calls the routine and writes log entries for the outcome. The
' m_InputTIN field is scratch storage that both methods reuse for every parameter in turn.
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXModifyESRITIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    ''' <summary>
    ''' Scratch slot reused for each parameter value in Validate and Execute, not only the TIN, so
    ''' after either call it holds whichever parameter was handled last.
    ''' </summary>
    Private m_InputTIN As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Cache of the ParameterInfo array, built on the first Validate call and reused by later calls
    ''' on the same instance.
    ''' </summary>
    Private m_parameterInfos As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' Utility object created once per instance; Validate and Execute both use it to unpack, pack,
    ''' decode and test for the existence of parameter values.
    ''' </summary>
    Private m_gpUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities
    Public Sub New()
        ' Must run before Validate or Execute, since both call through m_gpUtilities without a
        ' null check.
        Me.m_gpUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass
    End Sub
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The setter below discards its value, so background capability is decided only by
            ' this helper call.
            Return ArcGisHelpers.ET_CheckBackgroundCapability()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(40618)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim penum As Integer = 77
            ' The tool's function name is built from this integer code by NameFactory.
            Return NameFactory.CreateFunctionName(penum)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 120
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property
    Private ReadOnly Property MetadataFileIGPFunction() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(57691)
        End Get
    End Property
    Private ReadOnly Property NameIGPFunction() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(15954)
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' No custom dialog class is supplied here.
            Return Nothing
        End Get
    End Property
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The licence answer comes entirely from LookupTables2.LicenseOK.
        Return LookupTables2.LicenseOK()
    End Function
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' A single UID instance is created here and later assigned as the height field's
            ' control class, so its value must be set before that parameter is built.
            Dim aUID As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass()
            Try

                aUID.Value = EmbeddedResources.GetString(52145)

                Dim parameters As ESRI.ArcGIS.esriSystem.IArray
                ' Parameters are added in the order 0 input TIN, 1 feature layer, 2 output TIN, 3
                ' surface mode, 4 height field; Validate's Select Case and Execute's Element(i)
                ' calls depend on exactly these positions.
                parameters = New ESRI.ArcGIS.esriSystem.ArrayClass
                'param0: Input TIN
                Dim param As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                param.DataType = New ESRI.ArcGIS.DataSourcesFile.DETinTypeClass
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPTinLayerTypeClass
                param.Value = New ESRI.ArcGIS.DataSourcesFile.DETinClass
                param.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(49847)
                param.Enabled = True
                param.Name = EmbeddedResources.GetString(49866)
                param.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(param)

                '''''''''''''''''''''''''''''''''''''''''''
                'param1:Input Layer
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerTypeClass
                param.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerClass
                param.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(57738)
                param.Name = EmbeddedResources.GetString(57767)
                param.Enabled = True
                param.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(param)
                '''''''''''''''''''''''''''''''''''''''''''
                'param2: Output TIN
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                param.DataType = New ESRI.ArcGIS.DataSourcesFile.DETinTypeClass
                param.Value = New ESRI.ArcGIS.DataSourcesFile.DETinClass
                param.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = EmbeddedResources.GetString(52955)
                param.Enabled = True
                param.Name = EmbeddedResources.GetString(52976)
                param.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(param)

                '''''''''''''''''''''''''''''''''''''''''''
                'param3:  SurfaceDataMode
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringTypeClass()
                param.Value = New ESRI.ArcGIS.Geoprocessing.GPStringClass
                param.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(56668)
                param.Enabled = True
                param.Name = EmbeddedResources.GetString(56705)

                param.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                ' The coded domain limits the mode to three strings, each used as both name and
                ' value; Execute compares against two of them to decide whether the shape type
                ' check applies.
                Dim domain As ESRI.ArcGIS.Geodatabase.IGPCodedValueDomain = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomainClass()
                domain.AddStringCode(EmbeddedResources.GetString(56742), EmbeddedResources.GetString(56742))
                domain.AddStringCode(EmbeddedResources.GetString(56765), EmbeddedResources.GetString(56765))
                domain.AddStringCode(EmbeddedResources.GetString(57796), EmbeddedResources.GetString(57796))
                param.Domain = domain
                parameters.Add(param)

                ' '''''''''''''''''''''''''''''''''''''''''''
                'param4: Height Field
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                param.DataType = New ESRI.ArcGIS.Geodatabase.FieldTypeClass
                ' Only the small integer, integer, single, double and geometry field types are
                ' offered for the height field.
                Dim pFieldDomain As ESRI.ArcGIS.Geoprocessing.IGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomainClass
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry)
                param.Domain = pFieldDomain

                param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                param.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = EmbeddedResources.GetString(56503)
                param.Enabled = True
                ' The dependency names parameter 1, so the field list is filled from the chosen
                ' feature layer's fields.
                param.AddDependency(EmbeddedResources.GetString(57767))
                param.Name = EmbeddedResources.GetString(56637)
                param.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                param.ControlCLSID = aUID
                parameters.Add(param)
                Return parameters
            Catch ex As Exception
                ' Any failure while building yields Nothing, and a following Validate call then
                ' ends in its catch block instead of validating.
                Return Nothing
            End Try
        End Get
    End Property
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pGPMessages As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessagesClass
        Dim pFCParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim pTinParam As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim strPath As String = String.Empty
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pInputDS As ESRI.ArcGIS.Geodatabase.IGeoDataset = Nothing
        Dim pExtent As ESRI.ArcGIS.Geometry.IEnvelope = Nothing
        Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference = Nothing
        Try
            ' Built lazily so the parameter definitions are created once and then shared by all
            ' later validations.
            If m_parameterInfos Is Nothing Then
                m_parameterInfos = Me.ParameterInfo
            End If
            ' InternalValidate performs the framework's standard checks and returns the message
            ' set that the loop below indexes by parameter position with GetMessage(i).
            pGPMessages = m_gpUtilities.InternalValidate(m_parameterInfos, paramvalues, updateValues, True, envMgr)
            ' Each parameter value is unpacked into m_InputTIN in turn, and values that are empty
            ' are skipped entirely.
            For i As Integer = 0 To m_parameterInfos.Count - 1
                Dim pGPParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter = m_parameterInfos.Element(i)
                Dim uGPParam As ESRI.ArcGIS.Geoprocessing.IGPParameter = paramvalues.Element(i)
                m_InputTIN = m_gpUtilities.UnpackGPValue(uGPParam)
                Dim pMessage As ESRI.ArcGIS.Geodatabase.IGPMessage = pGPMessages.GetMessage(i)
                If Not m_InputTIN.IsEmpty Then
                    Select Case i
                        Case 0
                            If (m_gpUtilities.Exists(m_InputTIN)) Then
                                ' check Unicode characters
                                strPath = m_InputTIN.GetAsText
                                If strPath.Contains(EmbeddedResources.GetString(49799)) Then
                                    strPath = WorkspaceTypeResolver.SubstituteUnicodeCharacters(strPath)
                                    Dim ems As ESRI.ArcGIS.Geodatabase.IGPMessage = m_InputTIN.SetAsText(strPath)
                                End If
                                ' Only two data type names are accepted for the input TIN; any
                                ' other type replaces that parameter's message with an error of
                                ' code 2 built from the parameter's name.
                                If m_InputTIN.DataType.Name = EmbeddedResources.GetString(50099) Or m_InputTIN.DataType.Name = EmbeddedResources.GetString(50120) Then
                                Else
                                    pGPMessages.ReplaceError(i, 2, pGPParameter.Name & EmbeddedResources.GetString(50131))
                                End If
                            End If
                        Case 1 ' Input Layer
                            If (m_gpUtilities.Exists(m_InputTIN)) Then
                                ' check Unicode characters
                                strPath = m_InputTIN.GetAsText
                                If strPath.Contains(EmbeddedResources.GetString(49799)) Then
                                    strPath = WorkspaceTypeResolver.SubstituteUnicodeCharacters(strPath)
                                    Dim ems As ESRI.ArcGIS.Geodatabase.IGPMessage = m_InputTIN.SetAsText(strPath)
                                End If
                                Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter = Nothing
                                ' DecodeFeatureLayer fills pFC, and its extent and spatial
                                ' reference are kept in local variables for case 2 of this same
                                ' loop.
                                Call m_gpUtilities.DecodeFeatureLayer(m_InputTIN, pFC, pQueryFilter)
                                pInputDS = pFC
                                pExtent = pInputDS.Extent
                                pSR = pInputDS.SpatialReference
                            Else
                            End If
                        ' Relies on case 1 having run earlier in the loop; if the feature layer
                        ' was empty or missing, pExtent and pSR are still Nothing when they are
                        ' assigned to the output.
                        Case 2 ' Output TIN
                            ' check Unicode characters
                            Dim strOutTIN As String = m_InputTIN.GetAsText
                            If strOutTIN.Contains(EmbeddedResources.GetString(49799)) Then
                                strOutTIN = WorkspaceTypeResolver.SubstituteUnicodeCharacters(strOutTIN)
                                Dim ems As ESRI.ArcGIS.Geodatabase.IGPMessage = m_InputTIN.SetAsText(strOutTIN)
                            End If
                            ' Update the Extent of the Output TIN
                            Dim IOutTIN As ESRI.ArcGIS.esriSystem.IClone = m_InputTIN
                            ' The value is cloned, then given the layer's extent and spatial
                            ' reference, and then packed back into the caller's parameter so the
                            ' output TIN value carries them.
                            Dim m_outTIN As ESRI.ArcGIS.Geodatabase.IDEGeoDataset = IOutTIN.Clone
                            m_outTIN.Extent = pExtent
                            m_outTIN.SpatialReference = pSR
                            Dim dsTin As ESRI.ArcGIS.DataSourcesFile.IDETin = m_outTIN
                            Dim tinDE As ESRI.ArcGIS.Geodatabase.IDataElement = dsTin
                            Dim in_dataelem As ESRI.ArcGIS.Geodatabase.IGPValue = tinDE
                            m_gpUtilities.PackGPValue(in_dataelem, uGPParam)
                        ' Surface mode and height field get no checks beyond InternalValidate.
                        Case 3 ' Surface Data Mode
                        Case 4 ' Height Field
                    End Select
                End If
            Next
            Return pGPMessages
        Catch ex As Exception
            ' Err.Description carries the caught exception's text, which is wrapped between two
            ' resource strings as a single code 2 error.
            pGPMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pGPMessages
        End Try
    End Function
    Private Sub Execute1(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim itin As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim otin As ESRI.ArcGIS.Geodatabase.ITin
        Dim dataset_param As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim outpc As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim iTinDs As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim surface_mode As String
        Dim tintinName As String = String.Empty
        Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference = Nothing
        Dim pInputDs As ESRI.ArcGIS.Geodatabase.IGeoDataset = Nothing
        Try
            Dim m_parameterInfos As ESRI.ArcGIS.esriSystem.IArray = paramvalues

            ' The return value of this call is not examined, so it does not stop execution here.
            Call ArcGisHelpers.ET_CheckSpatialAnalyst()

            dataset_param = paramvalues.Element(0)
            m_InputTIN = dataset_param.Value
            ' Values supplied as variables are unpacked to their underlying value first; the same
            ' pattern repeats for each parameter below.
            Dim pVariable As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(m_InputTIN, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If pVariable IsNot Nothing Then
                m_InputTIN = m_gpUtilities.UnpackGPValue(m_InputTIN)
            End If
            Select Case m_InputTIN.DataType.Name
                Case EmbeddedResources.GetString(50120)
                    ' If the dataset does not exist, itin, tintinName, pInputDs and pSR keep their
                    ' initial values, and execution continues with them.
                    If m_gpUtilities.Exists(m_InputTIN) Then
                        Dim pTinDataset As ESRI.ArcGIS.Geodatabase.IDataset = m_gpUtilities.OpenDataset(m_InputTIN)
                        itin = pTinDataset
                        tintinName = pTinDataset.BrowseName
                        pInputDs = itin
                        pSR = pInputDs.SpatialReference
                    End If
                Case EmbeddedResources.GetString(50099)
                    Dim pTinLayer As ESRI.ArcGIS.Carto.ITinLayer = m_gpUtilities.DecodeLayer(m_InputTIN)
                    Dim iDs As ESRI.ArcGIS.Geodatabase.IDataset = pTinLayer.Dataset
                    itin = pTinLayer.Dataset
                    tintinName = iDs.BrowseName
                    pInputDs = itin
                    pSR = pInputDs.SpatialReference
                ' Any other data type name ends the tool with an error carrying the parameter's
                ' name.
                Case Else
                    ' This adds an error and leaves the method.
                    message.AddError(2, dataset_param.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
            End Select

            'param1:Input Layer
            dataset_param = paramvalues.Element(1)
            m_InputTIN = dataset_param.Value
            If TypeOf m_InputTIN Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_InputTIN = m_gpUtilities.UnpackGPValue(m_InputTIN)
            End If

            Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter = Nothing
            ' pFC is filled by reference here and is used by the shape type check, the Z test and
            ' the final call.
            m_gpUtilities.DecodeFeatureLayer(m_InputTIN, pFC, pQueryFilter)

            'param2:  Output TIN
            dataset_param = paramvalues.Element(2)
            m_InputTIN = dataset_param.Value
            Dim outputtin As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(m_InputTIN, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If outputtin IsNot Nothing Then
                m_InputTIN = m_gpUtilities.UnpackGPValue(m_InputTIN)
            End If
            ' The output is passed on only as its text path; no dataset is opened for it here.
            Dim sURFACE_OUT As String = m_InputTIN.GetAsText
            'param3: Surface Data Mode
            dataset_param = paramvalues.Element(3)
            m_InputTIN = dataset_param.Value
            Dim surfaceMode_variable As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(m_InputTIN, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If surfaceMode_variable IsNot Nothing Then
                m_InputTIN = m_gpUtilities.UnpackGPValue(m_InputTIN)
            End If
            surface_mode = m_InputTIN.GetAsText()

            ' The shape type check applies only to two of the three domain modes, and the third
            ' mode skips it. For example, with the mode string at code 56765 and a shape type
            ' matching neither string 3015 nor 3030, the tool adds error 57008 and stops.
            If (surface_mode = EmbeddedResources.GetString(56765)) Or _
                (surface_mode = EmbeddedResources.GetString(57796)) Then
                Dim shapeType As String = ArcGisHelpers.ET_GetShapeType(pFC)
                If (shapeType <> EmbeddedResources.GetString(3015)) And (shapeType <> EmbeddedResources.GetString(3030)) Then
                    message.AddError(2, EmbeddedResources.GetString(57008))
                    Exit Sub
                End If
            End If

            ' Check if an attribute field is specified for the height field
            dataset_param = paramvalues.Element(4)
            m_InputTIN = dataset_param.Value
            Dim TIN_Height_Field_Variable As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(m_InputTIN, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If TIN_Height_Field_Variable IsNot Nothing Then
                m_InputTIN = m_gpUtilities.UnpackGPValue(m_InputTIN)
            End If
            Dim pHeight_Field_name As String = m_InputTIN.GetAsText
            ' One special field value is replaced by another name, but only when the feature class
            ' has Z values; otherwise the tool stops with an error.
            If pHeight_Field_name = EmbeddedResources.GetString(56796) Then
                If ArcGisHelpers.ET_FCHasZ(pFC) Then
                    pHeight_Field_name = EmbeddedResources.GetString(56807)
                Else
                    message.AddError(2, EmbeddedResources.GetString(56842))
                    Exit Sub
                End If
            End If

            ' The weighted sum 2 times index 5, plus index 2, plus index 9, must equal 10;
            ' otherwise an error dialog is shown and the method exits without adding any GP
            ' message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + _
                LookupTables.SecondaryIndexes(9) <> 10 Then
                Call ArcGisHelpers.ET_Error_Dialog(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' A second gate on the XY tolerance parameter also shows the dialog and exits silently
            ' as far as the message set is concerned.
            If LookupTables2.ET_IsAnyValueInBin(LookupTables2.GetXYToleranceParameter()) = False Then
                Call ArcGisHelpers.ET_Error_Dialog(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim Process As String = EmbeddedResources.GetString(50592)
            Dim s As String = EmbeddedResources.GetString(50647)
            ' A log entry is written before the main call, so a run that fails still leaves a
            ' start record.
            Dim r As Boolean = LogFile.ET_WriteLogEntry(s, DisplayName, True)
            ' A Nothing result is treated as failure. Both branches below write an outcome entry
            ' and then the same closing entry with the False flag.
            iTinDs = ConversionFlags.ET_ModifyESRITIN(tintinName, pFC, sURFACE_OUT, pInputDs, pHeight_Field_name, surface_mode, Process)
            If iTinDs Is Nothing Then
                ' Process is appended to both the GP error and the failure log text.
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & Process)
                s = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & Process
                r = LogFile.ET_WriteLogEntry(s, DisplayName, True)
                s = EmbeddedResources.GetString(50712)
                r = LogFile.ET_WriteLogEntry(s, EmbeddedResources.GetString(3394), False)
            Else
                s = EmbeddedResources.GetString(50781)
                r = LogFile.ET_WriteLogEntry(s, DisplayName, True)
                s = EmbeddedResources.GetString(50712)
                r = LogFile.ET_WriteLogEntry(s, EmbeddedResources.GetString(3394), False)
            End If

        Catch ex As Exception
            ' Unexpected exceptions are reported as a code 2 error that prefixes the tool's
            ' display name to Err.Description, instead of being raised to the caller.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
        Return
    End Sub
    ''' <summary>
    ''' Shared factory that returns a new tool instance each time it is called, so instances share
    ''' no state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXModifyESRITIN()
    End Function
End Class
End Namespace
