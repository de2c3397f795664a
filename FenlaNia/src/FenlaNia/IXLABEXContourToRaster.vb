' Implements an ArcGIS geoprocessing tool that turns a polyline feature layer into a single-band
' raster dataset, using a numeric field and a double-valued parameter. ParameterInfo defines four
' parameters in a fixed order: input layer, output raster, field, then number. Validate and
' Execute both address them by that index. Validate runs the framework's own validation and copies
' the input layer's extent and spatial reference onto the output description. Execute unpacks the
' same values, handles an existing output according to the overwrite setting, checks licensing,
' calls the conversion, builds pyramids and writes log entries. The field m_pGPRasterValue is
' shared scratch for both methods and holds only the last value read.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXContourToRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Holds the unpacked value currently being examined. It is overwritten for every parameter in
    ''' Validate and Execute, so it carries nothing meaningful between calls.
    ''' </summary>
    Private m_pGPRasterValue As IGPValue
    ''' <summary>
    ''' Caches the parameter definitions on the first Validate call so later validations reuse the
    ''' same array. Execute declares a local of the same name and does not touch this field.
    ''' </summary>
    Private m_pArray As IArray
    Private m_gpUtilities As IGPUtilities

    Public Sub New()
        ' Created once per instance and used for unpacking, packing, existence checks, deletion
        ' and layer decoding.
        m_gpUtilities = New GPUtilitiesClass
    End Sub

#Region "IGPToolBackground Members"

    ''' <summary>
    ''' The getter delegates to ArcGisHelpers, and the setter discards whatever is assigned, so
    ''' callers cannot change the result.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundEnabled()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region

#Region "IGPFunction Members"

    Public ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(20697)
        End Get
    End Property

    Public ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim nameIndex As Integer = 13
            Return NameFactory.CreateName(nameIndex)
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 580
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is the application directory with a resource-supplied file name
            ' appended, so the help file has to sit beside the application.
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(57186)
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(12997)
        End Get
    End Property

    Public ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to use its default tool dialog.
            Return Nothing
        End Get
    End Property

    Public Function [GetRenderer](ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Public Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2; a False result makes the tool
        ' unavailable to the framework.
        Return LookupTables2.IsSurfaceLicensed()
    End Function

    Public ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim pDataTypeUID As UID
            ' The UID is created before the Try because it becomes the control class of the field
            ' parameter; its value comes from a resource string.
            pDataTypeUID = New UIDClass
            Try
                Dim pParameterArray As IArray
                Dim pParam As IGPParameterEdit

                pDataTypeUID.Value = EmbeddedResources.GetString(52145)

                'Set up the parameters
                pParameterArray = New ArrayClass
                Dim pFeatureClassDomain As IGPFeatureClassDomain

                'Polyline feature class is only supported
                pParam = New GPParameterClass
                ' Parameter 0 is a required input feature layer, and its domain admits only
                ' polyline geometry.
                pFeatureClassDomain = New GPFeatureClassDomainClass
                pFeatureClassDomain.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)
                pParam.DataType = New GPFeatureLayerTypeClass
                pParam.Domain = pFeatureClassDomain
                pParam.Value = New GPFeatureLayerClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(50849)
                pParam.Name = EmbeddedResources.GetString(50876)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Parameter 1 is the required output raster dataset; Validate later fills in its
                ' extent, spatial reference and band count.
                pParam = New GPParameterClass
                pParam.DataType = New DERasterDatasetTypeClass
                pParam.Value = New DERasterDatasetClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.GetString(51194)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(51221)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                pParam = New GPParameterClass
                ' Parameter 2 is a required field limited to short integer, long integer, single
                ' and double types.
                pParam.DataType = New FieldTypeClass
                Dim pFieldDomain As IGPFieldDomain
                pFieldDomain = New GPFieldDomainClass
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)

                pParam.Domain = pFieldDomain
                pParam.Value = New FieldClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(57237)
                pParam.Enabled = True
                ' The dependency uses the same resource string as parameter 0's Name, which ties
                ' the field list to the chosen layer; renaming parameter 0 means changing this
                ' too.
                pParam.AddDependency(EmbeddedResources.GetString(50876))
                pParam.Name = EmbeddedResources.GetString(56637)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParam.ControlCLSID = pDataTypeUID
                pParameterArray.Add(pParam)

                pParam = New GPParameterClass
                ' Parameter 3 is a required double; Validate also rejects non-numeric text, and
                ' Execute converts the text to Double.
                pParam.DataType = New GPDoubleTypeClass
                pParam.Value = New GPDoubleClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(51242)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(51261)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Assigning to the property name sets its return value; an exception anywhere
                ' while building makes the property return Nothing instead.
                ParameterInfo = pParameterArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pMessages As IGPMessages = New GPMessagesClass
        Dim pParam As IGPParameter

        Try
            If m_pArray Is Nothing Then
                m_pArray = ParameterInfo
            End If

            ' The framework validation runs first and yields one message per parameter; the loop
            ' below only replaces entries in this collection by index.
            pMessages = m_gpUtilities.InternalValidate(m_pArray, paramvalues, updateValues, True, envMgr)

            Dim pInputGeoDataset As IDEGeoDataset
            Dim pClone As IClone
            Dim pGPParam As IGPParameter
            Dim pInputFeatureClass As IFeatureClass = Nothing
            Dim pGeoDataset As IGeoDataset
            Dim pInputEnvelope As IEnvelope = Nothing
            Dim pInputSR As ESRI.ArcGIS.Geometry.ISpatialReference = Nothing

            Dim pMsg As IGPMessage

            Dim pGPValues As IGPValue
            Dim pOutRef As String = String.Empty

            ' Order matters here: case 0 captures the input extent and spatial reference, and case
            ' 1 then copies them onto the output. If the input is empty, both stay Nothing and are
            ' copied as Nothing.
            For i As Integer = 0 To m_pArray.Count - 1
                pParam = m_pArray.Element(i)
                pGPParam = paramvalues.Element(i)
                m_pGPRasterValue = m_gpUtilities.UnpackGPValue(pGPParam)

                pMsg = pMessages.GetMessage(i)
                ' An empty value skips every further check for this parameter; jumping to the
                ' label works as a continue.
                If m_pGPRasterValue.IsEmpty Then GoTo Shutdown
                Select Case i
                    Case 0 'Input Polyline Feature Class
                        ' For existing data the layer is decoded to its feature class to read
                        ' extent and spatial reference; otherwise the value itself is read as a
                        ' data element description.
                        If (m_gpUtilities.Exists(m_pGPRasterValue)) Then
                            Dim pString As String = m_pGPRasterValue.GetAsText
                            ' A path containing the resource-defined marker is rewritten by
                            ' WorkspaceTypeResolver and stored back into the value before it is
                            ' decoded.
                            If (pString.Contains(EmbeddedResources.GetString(49799))) Then
                                pString = WorkspaceTypeResolver.ResolvePath(pString)
                                Dim pMessage1 As IGPMessage = m_pGPRasterValue.SetAsText(pString)
                            End If
                            Call m_gpUtilities.DecodeFeatureLayer(m_pGPRasterValue, pInputFeatureClass, Nothing)
                            pGeoDataset = pInputFeatureClass
                            pInputEnvelope = pGeoDataset.Extent
                            pInputSR = pGeoDataset.SpatialReference

                        Else
                            pInputGeoDataset = m_pGPRasterValue
                            pInputEnvelope = pInputGeoDataset.Extent
                            pInputSR = pInputGeoDataset.SpatialReference
                        End If
                        GoTo Shutdown

                    Case 1 'Output raster dataset
                        Dim pOutRaster As String = String.Empty
                        Dim pOutFolder As String = String.Empty
                        Dim pWorkSpace As String = String.Empty
                        Dim pOutName As Boolean = False
                        Dim pString As String = m_pGPRasterValue.GetAsText
                        If (pString.Contains(EmbeddedResources.GetString(49799))) Then
                            pString = WorkspaceTypeResolver.ResolvePath(pString)
                            Dim pMessage1 As IGPMessage = m_pGPRasterValue.SetAsText(pString)
                        End If

                        Dim pOutVis As Boolean = True
                        ' ETG_IsValidRasterName splits the path into raster name, folder and
                        ' workspace, reports through pOutName and pOutVis, and returns a status
                        ' text.
                        pOutRef = TempRasterManager.ETG_IsValidRasterName(pString, pOutRaster, pOutFolder, pWorkSpace, pOutName, pOutVis)
                        ' A status other than the resource success text is an error in two cases.
                        ' If the name is acceptable but pOutVis is False, a resource message is
                        ' attached. If the name is unacceptable, the returned text is attached.
                        ' Either error leaves the loop, so later parameters get no extra checks.
                        If pOutRef <> EmbeddedResources.GetString(51280) Then
                            If pOutName = True Then
                                If pOutVis = False Then
                                    pMessages.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.GetString(51285))
                                    Exit For
                                End If
                            Else
                                pMessages.ReplaceError(i, 2, pParam.DisplayName & pOutRef)
                                Exit For
                            End If
                        End If

                        pClone = m_pGPRasterValue
                        ' The output description is cloned, given the input's extent, spatial
                        ' reference and one band, then packed back into the parameter so the
                        ' framework sees these properties before execution.
                        pInputGeoDataset = pClone.Clone()
                        pInputGeoDataset.Extent = pInputEnvelope
                        pInputGeoDataset.SpatialReference = pInputSR

                        Dim pDERDS As IDERasterDataset = pInputGeoDataset
                        pDERDS.BandCount = 1

                        Dim pDE As IDataElement = pDERDS
                        pGPValues = pDE
                        m_gpUtilities.PackGPValue(pGPValues, pGPParam)

                        GoTo Shutdown
                    ' Case 2 has no statements and VB does not fall through, so the field gets
                    ' only the framework's validation.
                    Case 2
                    Case 3

                        If (Not IsNumeric(m_pGPRasterValue.GetAsText)) Then
                            ' The message uses the parameter's Name rather than its DisplayName.
                            pMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(51437))
                        End If

                    Case Else
                        GoTo Shutdown
                End Select

Shutdown:
            Next
            Validate = pMessages

        Catch ex As Exception
            ' Any exception, such as a cast failing on an unexpected value type, adds one error
            ' built around Err.Description and still returns the messages gathered so far.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Validate = pMessages
        End Try

    End Function

    Public Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Try
            Dim sLogSource As String = String.Empty
            Dim pInExtractBR As IRasterDataset2 = Nothing
            Dim pGPParam As IGPParameter
            Dim pInputFeatureClass As IFeatureClass = Nothing
            Dim pQFilter As IQueryFilter = Nothing

            ' This local shadows the field; values are read at the indices fixed by ParameterInfo.
            Dim m_pArray As IArray = paramvalues
            ArcGisHelpers.PrepareTool()
            pGPParam = m_pArray.Element(0)
            m_pGPRasterValue = pGPParam.Value
            Dim pVar As IGPVariable
            ' A value bound to a model variable is unpacked to its underlying value before use;
            ' the same pattern repeats for each parameter.
            pVar = TryCast(m_pGPRasterValue, IGPVariable)
            If Not pVar Is Nothing Then
                m_pGPRasterValue = m_gpUtilities.UnpackGPValue(m_pGPRasterValue)
            End If


            Call m_gpUtilities.DecodeFeatureLayer(m_pGPRasterValue, pInputFeatureClass, pQFilter)
            pGPParam = m_pArray.Element(1)
            m_pGPRasterValue = pGPParam.Value
            Dim sVar As IGPVariable
            sVar = TryCast(m_pGPRasterValue, IGPVariable)
            If Not sVar Is Nothing Then
                m_pGPRasterValue = m_gpUtilities.UnpackGPValue(m_pGPRasterValue)
            End If
            Dim pOutRefe As String
            pOutRefe = m_pGPRasterValue.GetAsText

            Dim pGeopro As IGeoProcessorSettings
            pGeopro = envMgr

            ' If the output already exists, it is deleted with a warning when the environment
            ' allows overwriting. Otherwise an error is added and nothing is produced.
            If m_gpUtilities.Exists(m_pGPRasterValue) Then
                If pGeopro.OverwriteOutput Then
                    message.AddWarning(pOutRefe & EmbeddedResources.GetString(50343))
                    m_gpUtilities.Delete(m_pGPRasterValue)
                Else
                    message.AddError(2, pOutRefe & EmbeddedResources.GetString(50406))
                    Return
                End If
            End If

            pGPParam = m_pArray.Element(2)
            m_pGPRasterValue = pGPParam.Value
            If TypeOf m_pGPRasterValue Is IGPVariable Then m_pGPRasterValue = m_gpUtilities.UnpackGPValue(m_pGPRasterValue)

            Dim pClassName As String = m_pGPRasterValue.GetAsText

            pGPParam = m_pArray.Element(3)
            m_pGPRasterValue = pGPParam.Value
            If TypeOf m_pGPRasterValue Is IGPVariable Then m_pGPRasterValue = m_gpUtilities.UnpackGPValue(m_pGPRasterValue)

            ' Converts the text to Double implicitly; non-numeric text throws here and lands in
            ' the Catch.
            Dim pClassNum As Double = m_pGPRasterValue.GetAsText

            ' Check license
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' A failed licence check shows the user a resource message and returns without
                ' adding a geoprocessing error, so the tool ends quietly from the framework's
                ' view.
                ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Return
            End If

            ' Check license parameters
            If Not LookupTables2.CheckFeature(LookupTables2.GetFeatureCode()) Then
                ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Return
            End If
            ' sErrorText starts as a resource default, is handed to the conversion, and is
            ' appended to the failure message afterwards.
            Dim sErrorText As String = EmbeddedResources.GetString(50592)
            Dim sLogMessage As String = EmbeddedResources.GetString(50647)
            sLogSource = DisplayName
            Dim pWriteSuc As Boolean = True

            LogFile.ET_WriteLogEntry(sLogMessage, sLogSource, pWriteSuc)

            ' The conversion does all the raster work; a Nothing result is the only failure signal
            ' checked.
            pInExtractBR = ModuleFlags.ETS_ContourToRaster(pInputFeatureClass, pOutRefe, pClassName, pClassNum, sErrorText)

            If pInExtractBR Is Nothing Then
                ' On failure, an error naming the tool is added and two log entries are written,
                ' the second matching the closing entry of the success path, before returning.
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sErrorText)
                sLogMessage = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sErrorText
                sLogSource = DisplayName
                pWriteSuc = True

                LogFile.ET_WriteLogEntry(sLogMessage, sLogSource, pWriteSuc)
                sLogMessage = EmbeddedResources.GetString(50712)
                sLogSource = EmbeddedResources.GetString(3394)
                pWriteSuc = False

                LogFile.ET_WriteLogEntry(sLogMessage, sLogSource, pWriteSuc)
                Return

            End If

            ' The first two characters of the geoprocessing type, compared with a resource string,
            ' decide which pyramid interface is used. Either way, pyramids are built only when not
            ' already present.
            If Left(ArcGisHelpers.ETG_GetGeoProcessingType(), 2) = EmbeddedResources.GetString(51486) Then
                Dim pPyramid As IRasterPyramid2
                pPyramid = pInExtractBR
                If pPyramid.Present = False Then
                    pPyramid.Create()
                End If
            Else
                Dim pPyramid As IRasterPyramid
                pPyramid = pInExtractBR
                If pPyramid.Present = False Then
                    pPyramid.Create()
                End If
            End If
            sLogMessage = EmbeddedResources.GetString(50781)
            sLogSource = DisplayName
            pWriteSuc = True

            ' Writes the success entry and then the same closing entry, flagged False, that the
            ' failure path writes.
            LogFile.ET_WriteLogEntry(sLogMessage, sLogSource, pWriteSuc)
            sLogMessage = EmbeddedResources.GetString(50712)
            sLogSource = EmbeddedResources.GetString(3394)
            pWriteSuc = False

            LogFile.ET_WriteLogEntry(sLogMessage, sLogSource, pWriteSuc)
        Catch ex As Exception
            ' Any exception, such as a failed Double conversion or delete, becomes one error
            ' carrying the tool's name and Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns a new instance each time, so every tool gets its own utilities object and scratch
    ''' state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXContourToRaster()
    End Function
End Class
End Namespace
