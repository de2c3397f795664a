' Defines a geoprocessing tool that takes a polygon feature layer, a raster and an optional short
' string, and produces an output feature class through ModuleFlags.RunMyZoneStatistics.
' ParameterInfo fixes the order of the four parameters, and both Validate and Execute read them by
' index 0 to 3. Validate checks the inputs, normalises short path names and builds a preview
' schema for the output. That schema is the input's fields plus eleven statistic fields whose
' names start with a prefix taken from parameter 3. Execute unpacks the same values, deals with an
' existing output, runs two license checks, and then calls the statistics routine and writes log
' entries.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXZonalStatistics
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Scratch value reused by Validate and by Execute, each of which overwrites it once per
    ''' parameter, so it never carries meaning from one call to the next.
    ''' </summary>
    Private paraValue As IGPValue
    ''' <summary>
    ''' Cached parameter definitions from ParameterInfo, filled on the first Validate call; Validate
    ''' loops over its count and reads paramvalues at the same indexes.
    ''' </summary>
    Private args As IArray
    ''' <summary>
    ''' One shared utilities object used for unpacking, decoding, opening, existence checks,
    ''' deletion and packing of parameter values.
    ''' </summary>
    Private gp As IGPUtilities = New GPUtilitiesClass()
    ''' <summary>
    ''' Case 3 of Validate sets this, but case 2 runs earlier in the same loop. Case 2 therefore
    ''' reads parameter 3 directly from paramvalues. Case 2 also rewrites it with the default
    ''' suffix appended.
    ''' </summary>
    Private prefix As String = String.Empty

#Region "IGPToolBackground Member"

    ''' <summary>
    ''' The getter defers to the helper, and the setter ignores whatever value it is given.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
#End Region

#Region "IGPFunction Member"

    ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return ETTranslations.IXLABEXZonalStatistics()
        End Get
    End Property

    ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.GetETName(64)
        End Get
    End Property

    ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 840
        End Get
    End Property

    ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & ETTranslations.ETSHelp
        End Get
    End Property

    ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            ' The metadata file name is the translated tool name with ".xml" appended.
            Return ETTranslations.IXLABEXZonalStatistics() & ".xml"
        End Get
    End Property

    ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return ETTranslations.IXLABEXZonalStatistics()
        End Get
    End Property

    ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get

            Return Nothing
        End Get
    End Property

    Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer

        Return Nothing
    End Function

    Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ET_VerifyLicense()
    End Function

    ''' <summary>
    ''' Builds a fresh array of four parameters on every read, in the order input polygon features,
    ''' input raster, output feature class and optional string. If any step throws, Nothing is
    ''' returned instead of a partial array.
    ''' </summary>
    ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim ck As IGPParameterEdit = New GPParameterClass
                Dim d As IGPFeatureClassDomain = New GPFeatureClassDomainClass
                ' The domain accepts polygon feature classes only, so other geometry types are
                ' refused when the user picks the first input.
                d.AddType(esriGeometryType.esriGeometryPolygon)
                ck.DataType = New GPFeatureLayerTypeClass
                ck.Domain = DirectCast(d, IGPDomain)
                Dim inFeatures As IGPFeatureLayer = New GPFeatureLayerClass
                ck.Value = inFeatures
                ck.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                ck.DisplayName = ETTranslations.ETS_ZSInFC()
                ck.Name = ETTranslations.ETS_ZSInFC()
                ck.Enabled = True
                ck.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(ck)

                ck = New GPParameterClass


                ck.DataType = New DERasterDatasetType
                ck.DataType = New GPRasterLayerTypeClass
                Dim inraster As IGPValue = New DERasterDatasetClass
                ck.Value = inraster
                ck.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                ck.DisplayName = ETTranslations.ETS_ZSInRaster()
                ck.Enabled = True
                ck.Name = ETTranslations.ETS_ZSInRaster()
                ck.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(ck)

                ' The output parameter is a feature class value; Validate later replaces its value
                ' with a clone that carries the generated field list.
                ck = New GPParameterClass
                ck.DataType = New DEFeatureClassType
                Dim outfeat As IGPValue = New DEFeatureClassClass
                ck.Value = outfeat
                ck.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                ck.DisplayName = ETTranslations.ETS_ZSOutFC()
                ck.Enabled = True
                ck.Name = ETTranslations.ETS_ZSOutFC()
                ck.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(ck)
                ' Parameter 3 is an optional free-text string. Validate warns when it is longer
                ' than three characters and uses at most its first three characters as the field
                ' prefix.
                ck = New GPParameterClass
                ck.DataType = New GPStringType
                Dim inner As IGPString = New GPStringClass
                ck.Value = inner
                ck.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                ck.DisplayName = ETTranslations.ETS_SInField()
                ck.Enabled = True
                ck.Name = ETTranslations.ETS_SInField()
                ck.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(ck)
                Return parameterArray

            Catch
                Return Nothing

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Runs the standard internal validation first, then adds tool-specific checks per parameter.
    ''' On the output parameter it packs a schema preview back into paramvalues, so an updated value
    ''' reaches the dialog. Every error ends up in the returned messages; nothing is thrown to the
    ''' caller.
    ''' </summary>
    Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim ptype As Short
        Dim i As Integer
        Dim extent As IEnvelope = Nothing
        Dim fc As IFeatureClass = Nothing
        Dim spatialRef As ISpatialReference = Nothing
        Dim msgs As IGPMessages = New GPMessagesClass
        Dim myraster As IRaster = Nothing
        Dim rasterDataset As IRasterDataset2 = Nothing
        Dim rl As IRasterLayer = Nothing

        Try
            ' The parameter definitions are built once and cached.
            If args Is Nothing Then
                args = ParameterInfo
            End If
            ' The returned messages hold one entry per parameter, so later calls to ReplaceError
            ' and ReplaceWarning with index i attach to the matching parameter.
            msgs = gp.InternalValidate(args, paramvalues, updateValues, True, envMgr)

            For i = 0 To args.Count - 1
                Dim p As IGPParameter = args.Element(i)
                Dim pp As IGPParameter = paramvalues.Element(i)
                ' paramvalues is indexed in step with the cached definitions, so element i of both
                ' arrays describes the same parameter.
                paraValue = gp.UnpackGPValue(pp)
                Dim gperror As IGPMessage = msgs.GetMessage(i)
                ' An empty value skips all checks.
                If paraValue.IsEmpty() Then Continue For
                ' infeatures
                Select Case i
                    Case 0
                        ' A first input that does not exist is left to the internal validation
                        ' result, with no further checks.
                        If gp.Exists(paraValue) = False Then Continue For
                        Dim filename As String = paraValue.GetAsText
                        ' Only text containing a backslash is treated as a path; it is converted
                        ' to its long form and written back into the value.
                        If filename.Contains("\") Then
                            filename = WorkspaceTypeResolver.GetLongFileName(filename)
                            paraValue.SetAsText(filename)
                        End If
                        Dim queryFilter As IQueryFilter = Nothing
                        gp.DecodeFeatureLayer(paraValue, fc, queryFilter)

                        Continue For
                    Case 1
                        ' inraster
                        Dim rasterData As String = paraValue.GetAsText
                        If gp.Exists(paraValue) = True Then
                            If rasterData.Contains("\") Then ' Make sure that the string does not 
                                'contain an invalid path of the old 8.3 file names 
                                rasterData = WorkspaceTypeResolver.GetLongFileName(rasterData)
                                ' The return of SetAsText replaces the message fetched for this
                                ' parameter at the top of the loop.
                                gperror = paraValue.SetAsText(rasterData) 'note that the value was changed
                            End If
                            ' A raster layer is opened through its layer, and a raster dataset
                            ' through a full raster; with any other type name myraster stays
                            ' Nothing before the pixel-type query.
                            If paraValue.DataType.Name = ETTranslations.ETS_RasterLayer Then
                                rl = gp.OpenDataset(paraValue)
                                myraster = RasterOperations.ETG_OpenRasterFromLayer(rl)

                            ElseIf paraValue.DataType.Name = ETTranslations.ETS_RasterDatset Then
                                rasterDataset = gp.OpenDataset(paraValue)
                                myraster = rasterDataset.CreateFullRaster()


                            End If
                            Dim ret As String = RasterOperations.ETG_GetPixelType(myraster, ptype)
                            ' A pixel type of 99 from the query marks the raster as unusable here,
                            ' and the parameter gets an error built from its name.
                            If ptype = 99 Then
                                msgs.ReplaceError(i, 2, p.Name & ETTranslations.ETS_ZonalRaster())
                                Continue For

                            End If
                        Else 'can not get file information
                            ' When the raster does not exist yet, its extent and spatial reference
                            ' are read straight from the dataset value instead.
                            Dim gpds As IDEGeoDataset = paraValue
                            extent = gpds.Extent
                            spatialRef = gpds.SpatialReference
                        End If
                        Continue For

                    Case 2
                        Dim ZoneField As String = paraValue.GetAsText
                        If ZoneField.Contains("\") Then
                            ZoneField = WorkspaceTypeResolver.GetLongFileName(ZoneField)
                            'Do not set the value
                        End If
                        ' The string derived from the output text selects the schema helper below;
                        ' when it is empty, no preview schema is built.
                        Dim outlayerpath As String = WorkspaceTypeResolver.GetPathNameFromString(ZoneField)

                        If Not (outlayerpath = String.Empty) Then
                            ' The preview schema comes from the first input's fields, so an empty
                            ' first parameter leaves the output value untouched.
                            Dim par As IGPParameter = DirectCast(paramvalues.Element(0), IGPParameter)
                            Dim lval As IGPValue = gp.UnpackGPValue(par)
                            If lval.IsEmpty Then Continue For
                            Dim ttable As IDETable = gp.DecodeDETable(lval)
                            Dim mgeoclass As IDEFeatureClass = DirectCast(ttable, IDEFeatureClass)
                            Dim fields As IFieldsEdit = ttable.Fields
                            Dim icl As IClone = DirectCast(fields, IClone)
                            ' The fields are cloned so that the AddField calls below change only
                            ' the copy, not the input table's field list.
                            Dim infields As IFieldsEdit = DirectCast(icl.Clone(), IFieldsEdit)
                            Dim newfields As IFields = Nothing
                            Dim outField As IFieldEdit
                            Dim fieldsArg As IFields

                            ' Only the two recognised strings pass; any other value puts an error
                            ' on the output and Exit For stops checking any later parameter,
                            ' including parameter 3.
                            Select Case outlayerpath
                                Case ETTranslations.ETS_MajorityString
                                    fieldsArg = infields
                                    newfields = WorkspaceTypeResolver.MajorityString(fieldsArg)
                                Case ETTranslations.ETS_MinorityString
                                    Dim nameValid As Boolean = True
                                    ' The name check applies only in the minority branch; an
                                    ' invalid name also ends the loop through Exit For.
                                    If FieldConverter.ValidateName(ZoneField, nameValid) Then
                                        If Not nameValid Then
                                            msgs.ReplaceError(i, 2, p.DisplayName & ETTranslations.ETS_ZSInvalidName)
                                            Exit For
                                        End If
                                    End If
                                    fieldsArg = infields
                                    newfields = WorkspaceTypeResolver.MinorityString(fieldsArg)

                                Case Else
                                    msgs.ReplaceError(i, 2, p.DisplayName & ReservedWords.ETS_ZonalStatisticsIn)
                                    Exit For
                            End Select
                            ' When the chosen helper returns Nothing, the cloned input fields are
                            ' used unchanged.
                            If Not newfields Is Nothing Then infields = newfields

                            Dim rawPrefix As String = String.Empty
                            ' Parameter 3 is read here from paramvalues, because the loop has not
                            ' yet reached index 3 in this pass.
                            Dim prefixValue As IGPValue = gp.UnpackGPValue(paramvalues.Element(3))
                            If Not prefixValue.IsEmpty() Then rawPrefix = prefixValue.GetAsText
                            ' Example: "ABCDE" gives "ABC" plus the default suffix, "AB" gives
                            ' "AB" plus the suffix, and an empty string gives no prefix, so the
                            ' bare statistic names are used.
                            If Len(rawPrefix) > 3 Then
                                prefix = Left(rawPrefix, 3) & ReservedWords.ZonalStatisticsDefault
                            ElseIf Len(rawPrefix) <> 0 Then
                                prefix = rawPrefix & ReservedWords.ZonalStatisticsDefault
                            Else
                                prefix = String.Empty
                            End If
                            ' Each statistic field is added only when FindField returns -1, so a
                            ' field of that name already in the input is kept as it is and not
                            ' duplicated. Max is created as an integer field, and the ten fields
                            ' after it as doubles.
                            Dim fieldindex As Integer = infields.FindField(prefix & ReservedWords.ZonalStatisticsMax)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMax
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsMin)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMin
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsRange)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsRange
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsMean)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMean
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsStd)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsStd
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsSum)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsSum
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsVariety)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsVariety
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsMajority)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMajority
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsMedian)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMedian
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsMinority)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsMinority
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            fieldindex = infields.FindField(prefix & ReservedWords.ZonalStatisticsPercentile)
                            If fieldindex = -1 Then
                                outField = New ESRI.ArcGIS.Geodatabase.Field
                                outField.Name_2 = prefix & ReservedWords.ZonalStatisticsPercentile
                                outField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                infields.AddField(outField)
                            End If

                            ' The output value is cloned and given the input's shape type and the
                            ' generated fields, then packed back into the parameter, so the dialog
                            ' shows the schema the output will have.
                            icl = DirectCast(paraValue, IClone)
                            Dim eic As IGPValue = DirectCast(icl.Clone(), IGPValue)
                            Dim pDEFeatureClass As IDEFeatureClass = eic
                            pDEFeatureClass.ShapeType = mgeoclass.ShapeType
                            ttable = pDEFeatureClass
                            ttable.Fields = infields
                            eic = ttable
                            gp.PackGPValue(eic, pp)

                            Continue For

                        Else
                            Continue For
                        End If
                    ' Any string longer than three characters only draws a warning, which matches
                    ' the three-character cut applied in the output branch.
                    Case 3
                        prefix = paraValue.GetAsText
                        If Len(prefix) > 3 Then
                            msgs.ReplaceWarning(i, ETTranslations.ETS_ZonalStatTruncateString())
                        End If

                    Case Else
                        Continue For
                End Select
            Next
        Catch
            ' Any exception during the loop becomes one error that carries the runtime error
            ' description; the messages gathered so far are still returned.
            msgs.AddError(2, ETTranslations.ETS_ErrorDuringValidation() & Err.Description & ETTranslations.ETSContactSupport)
        End Try
        Return msgs
    End Function

    ''' <summary>
    ''' Reads the four parameters by index, unpacking variables into their values. It stops with an
    ''' error for an unsupported raster type or an existing output when overwriting is off.
    ''' Otherwise it runs both license checks and passes the features, raster dataset, output name
    ''' and string to the statistics routine, logging success or failure.
    ''' </summary>
    Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim inFeat As IFeatureClass = Nothing
        Dim param As IGPParameter
        Dim inraster As IRasterDataset2 = Nothing
        Dim insetFilter As IQueryFilter = Nothing
        Dim inlayer As IRasterLayer = Nothing
        inraster = Nothing
        Try
            ' A local holds the run's values; the field keeps the cached definitions.
            Dim args As IArray = paramvalues
            'we access the first value directly as a feature class, without needing to use the IGPValue
            ArcGisHelpers.Initialize()
            ' The first input is decoded into a feature class plus a query filter; the filter is
            ' not passed on to the statistics routine.
            param = paramvalues.Element(0)
            paraValue = param.Value
            If TypeOf paraValue Is IGPVariable Then
                paraValue = gp.UnpackGPValue(paraValue)
            End If
            gp.DecodeFeatureLayer(paraValue, inFeat, insetFilter)

            param = paramvalues.Element(1)
            paraValue = param.Value
            If TypeOf paraValue Is IGPVariable Then
                paraValue = gp.UnpackGPValue(paraValue)
            End If
            ' A raster layer is turned into its raster dataset, so the statistics routine always
            ' gets a dataset; any other type ends the run with an error.
            If paraValue.DataType.Name = ETTranslations.ETS_RasterLayer Then
                inlayer = gp.OpenDataset(paraValue)
                inraster = RasterOperations.ETG_RasterDatasetFromLayer(inlayer)
            ElseIf paraValue.DataType.Name = ETTranslations.ETS_RasterDatset Then
                inraster = gp.OpenDataset(paraValue)
            Else
                message.AddError(2, param.Name & ETTranslations.IXLABEXInvalidWorksSurface)
                Exit Sub
            End If

            param = paramvalues.Element(2)
            paraValue = param.Value
            If TypeOf paraValue Is IGPVariable Then
                paraValue = gp.UnpackGPValue(paraValue)
            End If
            Dim outname As String = paraValue.GetAsText
            Dim pGPSettings As IGeoProcessorSettings = envMgr
            ' With overwriting enabled, an existing output is deleted after a warning. Otherwise
            ' the run stops with an error before any license check.
            If gp.Exists(paraValue) Then
                If pGPSettings.OverwriteOutput = True Then
                    message.AddWarning(outname & " will be overwritten")
                    gp.Delete(paraValue)
                Else
                    message.AddError(2, outname & " : This output already exists.")
                    Exit Sub
                End If
            End If
            param = paramvalues.Element(3)
            paraValue = param.Value
            If TypeOf paraValue Is IGPVariable Then
                paraValue = gp.UnpackGPValue(paraValue)
            End If
            ' The text of parameter 3 is passed as is; the three-character cut happens only in
            ' Validate's schema preview.
            Dim fieldvalue As String = paraValue.GetAsText
            ' When this sum of three lookup entries is not 10, the license error routine is called
            ' and the run ends without any message being added here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim Errors As Boolean = ArcGisHelpers.ETS_LicenseError(ETTranslations.ETS_SurfaceAnalysis)
                Exit Sub
            End If
            ' A second check on the checked-out license; if it fails, the same license error
            ' routine runs and the tool stops.
            If Not LookupTables2.ETClassLicenseCheck(LookupTables2.LicenseCheckout()) Then
                ArcGisHelpers.ETS_LicenseError(ETTranslations.ETS_SurfaceAnalysis)
                Exit Sub
            End If
            Dim new_inmemory_featureclass_name As String = ETTranslations.ETS_ZonalStatistics()
            Dim InMemoryWorkspaceName As String = ETTranslations.ETS_TempDataWorkSpace()
            Dim logged As Boolean = LogFile.ET_WriteLogEntry(InMemoryWorkspaceName, DisplayName, True)
            ' The output path, the raw parameter 3 text and the translated in-memory name are
            ' passed on; a Nothing result means the routine did not produce the output.
            Dim out_feature_class As IFeatureClass = ModuleFlags.RunMyZoneStatistics(inFeat, inraster, outname, fieldvalue, new_inmemory_featureclass_name)

            ' On failure both an error message and two log entries are written, and the method
            ' returns without the completion entry.
            If out_feature_class Is Nothing Then
                message.AddError(2, ETTranslations.ETS_ToolError & DisplayName & new_inmemory_featureclass_name)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ETTranslations.ETS_DidNotComplete & new_inmemory_featureclass_name, DisplayName, True)
                Dim doneLogged As Boolean = LogFile.ET_WriteLogEntry(ETTranslations.ETS_ToolDone(), ETTranslations.ETS_Blank(), False)
                Exit Sub
            End If


            LogFile.ET_WriteLogEntry(ETTranslations.ETS_ToolCompletedWith(), DisplayName, True)
            LogFile.ET_WriteLogEntry(ETTranslations.ETS_ToolDone(), ETTranslations.ETS_Blank(), False)

        Catch
            ' Any exception in the run is reported as one error that includes the runtime error
            ' description.
            message.AddError(2, DisplayName & ETTranslations.CalculationError & Err.Description)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Factory that returns a new, separate tool instance on each call, so the cached definitions
    ''' and prefix are never shared between instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXZonalStatistics()
    End Function
End Class

End Namespace
