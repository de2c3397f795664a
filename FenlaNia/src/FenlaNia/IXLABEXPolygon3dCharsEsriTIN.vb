' Runs a geoprocessing tool that takes a polygon feature layer and a TIN, given as a dataset or a
' layer, and writes an output feature class by passing both to
' TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN. ParameterInfo defines three parameters in a fixed
' order: polygons, TIN, output. Validate and Execute both address them by index 0, 1 and 2, so
' reordering them breaks both methods. Validate cleans the input text, checks the TIN's data type,
' and builds the output schema from the polygon fields plus five double fields, so the output
' value carries its fields before the run. Execute unpacks the same values, resolves the TIN,
' handles an existing output according to the overwrite setting, runs license checks in release
' builds, then calls the calculator and logs the outcome.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXPolygon3dCharsEsriTIN
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the parameter value being examined. Validate and Execute each overwrite
    ''' it for every parameter, so its content after one call should not be relied on by the next.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Validate fills this from ParameterInfo on first use.
    ''' </summary>
    Private gaParameters As IArray
    ''' <summary>
    ''' Created in the constructor and shared by Validate and Execute for unpacking, decoding,
    ''' existence checks, deleting and packing values.
    ''' </summary>
    Private g_pGPUtils As GPUtilities

    Public Sub New()
        g_pGPUtils = New GPUtilitiesClass
    End Sub
    
    ''' <summary>
    ''' The setter discards its value, so the reported flag always comes from
    ''' ArcGisHelpers.GetBackgroundFlag.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.GetBackgroundFlag()

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property


    ''' <summary>
    ''' Execute also uses this in its log entries and error messages.
    ''' </summary>
    Private ReadOnly Property DisplayName AS String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(23901)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GetFullName(23), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext As Integer Implements IGPFunction.HelpContext
        Get
            Return 330
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The application directory and the resource string are joined with no separator
            ' added, so the path is correct only if the resource text begins with one.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(64885)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(13431)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.IsProductLicensed()
    End Function

    ''' <summary>
    ''' Builds a fresh array of three parameters on each read. Their order is the contract that
    ''' Validate and Execute index by. Any exception returns Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim [paramArray] As IArray = New ArrayClass
                Dim LayerFilter As IGPFeatureClassDomain
                Dim Layer As IGPParameterEdit = New GPParameterClass
                LayerFilter = New GPFeatureClassDomainClass
                ' The domain limits the first parameter to polygon feature classes.
                LayerFilter.AddType(esriGeometryType.esriGeometryPolygon)
                Layer.DataType = New GPFeatureLayerTypeClass
                Layer.Domain = LayerFilter
                Layer.Value = New GPFeatureLayerClass
                Layer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Layer.DisplayName = EmbeddedResources.GetString(50849)
                Layer.Name = EmbeddedResources.GetString(50876)
                Layer.Enabled = True
                Layer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(Layer)

                ' Second parameter: the required TIN input, with a DETin as its starting value.
                Layer = New GPParameterClass
                Layer.DataType = New DETinType
                Layer.DataType = New GPTinLayerType
                Layer.Value = New DETin
                Layer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Layer.DisplayName = EmbeddedResources.GetString(49847)
                Layer.Enabled = True
                Layer.Name = EmbeddedResources.GetString(49866)
                Layer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(Layer)

                ' Third parameter: the required output feature class, whose schema Validate fills
                ' in.
                Layer = New GPParameterClass
                Layer.DataType = New DEFeatureClassType
                Layer.Value = New DEFeatureClassClass
                Layer.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                Layer.DisplayName = EmbeddedResources.GetString(49885)
                Layer.Enabled = True
                Layer.Name = EmbeddedResources.GetString(49926)
                Layer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(Layer)
                Return [paramArray]
            Catch
                ' Nothing here leaves Validate's cached gaParameters unset, so its loop fails and
                ' ends in its Catch; the next Validate call tries again.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' First lets InternalValidate report generic problems for all three values, then adds checks
    ''' on the non-empty ones. For the output it builds and packs a schema derived from the polygon
    ''' input's fields.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        Dim i As Integer
        Dim Display As IFeatureClass = Nothing
        Dim pMSG As IGPMessage
        Dim pMsgs As IGPMessages = New GPMessagesClass

        Try
            Dim sText As String = String.Empty

            ' Cached after the first successful read. paramvalues must have at least as many
            ' elements as gaParameters, because the loop indexes both by i.
            If gaParameters Is Nothing Then
                gaParameters = ParameterInfo
            End If
            'Internally validate all the parameters. 
            pMsgs = g_pGPUtils.InternalValidate(gaParameters, paramvalues, updateValues, True, envMgr)

            ' One pass per defined parameter. Message i from InternalValidate is the one
            ' ReplaceError later overwrites for that parameter.
            For i = 0 To gaParameters.Count - 1
                Dim Param As IGPParameter = CType(gaParameters.Element(i), IGPParameter)
                Dim Paramvar As IGPParameter = CType(paramvalues.Element(i), IGPParameter)
                pGPValue = g_pGPUtils.UnpackGPValue(Paramvar)
                pMSG = pMsgs.GetMessage(i)
                ' Validation for value available only
                If Not pGPValue.IsEmpty Then
                    ' Only non-empty values reach these checks; empty ones keep whatever
                    ' InternalValidate reported.
                    Select Case i
                        Case 0
                            ''''''''-- Validate the polygons --''''''''''''
                            If (g_pGPUtils.Exists(pGPValue)) Then
                                sText = pGPValue.GetAsText()
                                ' When the text contains the resource 49799 string, RemoveQuotesSB
                                ' cleans it and SetAsText stores it back, so later reads see the
                                ' cleaned text. The message SetAsText returns is not examined.
                                If sText.Contains(EmbeddedResources.GetString(49799)) Then
                                    sText = WorkspaceTypeResolver.RemoveQuotesSB(sText)
                                    Dim setText As IGPMessage = pGPValue.SetAsText(sText)
                                End If
                                g_pGPUtils.DecodeFeatureLayer(pGPValue, Display, Nothing)
                            End If
                        Case 1
                            ''''''''-- VAlidate the tin ----''''''''''''''
                            If (g_pGPUtils.Exists(pGPValue)) Then
                                sText = pGPValue.GetAsText()
                                If sText.Contains(EmbeddedResources.GetString(49799)) Then
                                    sText = WorkspaceTypeResolver.RemoveQuotesSB(sText)
                                    Dim setText As IGPMessage = pGPValue.SetAsText(sText)
                                End If
                                ' The TIN passes only when its data type name equals one of two
                                ' resource names, the same two that Execute branches on. Any other
                                ' type replaces message 1 with an error.
                                If pGPValue.DataType.Name = EmbeddedResources.GetString(50099) Or pGPValue.DataType.Name = EmbeddedResources.GetString(50120) Then

                                Else
                                    pMsgs.ReplaceError(i, 2, Param.Name & EmbeddedResources.GetString(50131))
                                End If
                            End If
                        Case 2
                            '''''''-- CheckFull Path ----''''''''''
                            sText = pGPValue.GetAsText
                            ' Same cleaning as for the inputs, but here the cleaned text is used
                            ' only locally and is not written back into the value.
                            If (sText.Contains(EmbeddedResources.GetString(49799))) Then
                                sText = WorkspaceTypeResolver.RemoveQuotesSB(sText)
                            End If
                            ' CheckForFullPathSource yields a source-type string. An empty result
                            ' means no schema is built, and the output parameter keeps its current
                            ' value.
                            Dim ChkPath As String = WorkspaceTypeResolver.CheckForFullPathSource(sText)
                            If ChkPath = System.String.Empty Then
                            Else
                                'Validate the Field. 
                                Dim TinLayer As IGPParameter = paramvalues.Element(0)
                                Dim Flayer As IGPValue = g_pGPUtils.UnpackGPValue(TinLayer)
                                ' With no polygon input yet there is nothing to copy, so the
                                ' output parameter is left untouched and the loop moves on.
                                If Flayer.IsEmpty Then Continue For
                                Dim dETable As IDETable = g_pGPUtils.DecodeDETable(Flayer)
                                Dim fcd As IDEFeatureClass = CType(dETable, IDEFeatureClass)
                                Dim CloneFields As IClone
                                Dim fieldsEdit As IFieldsEdit = dETable.Fields
                                CloneFields = fieldsEdit
                                ' The fields are cloned, so the additions below change only the
                                ' output schema and never the input's field set.
                                Dim newFields As IFieldsEdit = CloneFields.Clone()
                                Dim Fields As IFields = Nothing
                                Dim flda As long

                                ' The source type is matched against two resource strings. The
                                ' first adapts the fields with CheckTinFields and the second with
                                ' CheckPoFields. Any other type, or the failing check in the
                                ' second branch, replaces the message and returns at once,
                                ' skipping any later parameter.
                                Select Case ChkPath
                                    Case EmbeddedResources.GetString(2614)
                                        Fields = WorkspaceTypeResolver.CheckTinFields(newFields)

                                    Case EmbeddedResources.GetString(2724)
                                        Dim bCheckOnly As Boolean = True
                                        ' The error is raised only when
                                        ' FieldConverter.CheckPoFields returns True and leaves
                                        ' bCheckOnly False. A False result, or bCheckOnly still
                                        ' True, lets validation continue.
                                        If Not FieldConverter.CheckPoFields(sText, bCheckOnly) OrElse bCheckOnly Then

                                        Else
                                            pMsgs.ReplaceError(i, 2, Param.DisplayName & EmbeddedResources.GetString(51285))
                                            Return pMsgs
                                        End If
                                        Fields = WorkspaceTypeResolver.CheckPoFields(newFields)

                                    Case Else
                                        pMsgs.ReplaceError(i, 2, Param.DisplayName & EmbeddedResources.GetString(51654))
                                        Return pMsgs
                                End Select

                                ' If either field check returns Nothing, the unmodified clone is
                                ' kept.
                                If Fields Is Nothing Then
                                Else
                                    newFields = CType(Fields, IFieldsEdit)
                                End If

                                ' Each of five names is added as a double only when FindField
                                ' returns -1, so running Validate again never duplicates a field.
                                ' For example, if the input already has the first name at index 3,
                                ' this step adds nothing and the next four checks still run.
                                flda = newFields.FindField(EmbeddedResources.GetString(11899))
                                If flda = -1 Then
                                    '--Here we add the Field as Double
                                    Dim fNew As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                    fNew.Name = EmbeddedResources.GetString(11899)
                                    fNew.Type = esriFieldType.esriFieldTypeDouble
                                    newFields.AddField(fNew)
                                End If
                                flda = newFields.FindField(EmbeddedResources.GetString(11916))
                                If flda = -1 Then
                                    '--Here we add the Field as Double
                                    Dim fNew As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                    fNew.Name = EmbeddedResources.GetString(11916)
                                    fNew.Type = esriFieldType.esriFieldTypeDouble
                                    newFields.AddField(fNew)
                                End If
                                flda = newFields.FindField(EmbeddedResources.GetString(52521))
                                If flda = -1 Then
                                    '--Here we add the Field as Double
                                    Dim fNew As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                    fNew.Name = EmbeddedResources.GetString(52521)
                                    fNew.Type = esriFieldType.esriFieldTypeDouble
                                    newFields.AddField(fNew)
                                End If
                                flda = newFields.FindField(EmbeddedResources.GetString(52544))
                                If flda = -1 Then
                                    '--Here we add the Field as Double
                                    Dim fNew As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                    fNew.Name = EmbeddedResources.GetString(52544)
                                    fNew.Type = esriFieldType.esriFieldTypeDouble
                                    newFields.AddField(fNew)
                                End If
                                flda = newFields.FindField(EmbeddedResources.GetString(12062))
                                If flda = -1 Then
                                    '--Here we add the Field as Double
                                    Dim fNew As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                    fNew.Name = EmbeddedResources.GetString(12062)
                                    fNew.Type = esriFieldType.esriFieldTypeDouble
                                    newFields.AddField(fNew)
                                End If

                                'Set the Field. 
                                CloneFields = pGPValue
                                ' The output value is cloned so the schema is set on a copy.
                                ' PackGPValue then stores that copy into paramvalues element 2,
                                ' which is what the tool framework sees.
                                Dim LayerDE As IGPValue = CType(CloneFields.Clone(), IGPValue)
                                Dim LayerDE2 As IDEFeatureClass = CType(LayerDE, IDEFeatureClass)
                                ' The shape type is set to polygon whichever source-type branch
                                ' was taken.
                                LayerDE2.ShapeType = esriGeometryType.esriGeometryPolygon
                                dETable = CType(LayerDE2, IDETable)
                                dETable.Fields = newFields
                                LayerDE = CType(dETable, IGPValue)

                                g_pGPUtils.PackGPValue((LayerDE), paramvalues.Element(2))
                            End If

                        Case Else
                    End Select
                End If

            Next
            Return pMsgs

        Catch
            ' Any exception, including one caused by ParameterInfo returning Nothing, becomes a
            ' single error with Err.Description wrapped between two resource strings.
            pMsgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pMsgs
        End Try

    End Function

    ''' <summary>
    ''' Resolves the three parameters in index order, stops with an error on a bad TIN or a
    ''' protected existing output, then runs the calculator and logs start, outcome and a closing
    ''' entry.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim Display As IFeatureClass = Nothing
        Dim TinLayer As ITin = Nothing

        Try
            ' This local shadows the class field; Execute reads only the paramvalues it is given.
            Dim gaParameters As IArray = paramvalues

            ' The extension is checked out before any parameter is read.
            ArcGisHelpers.CheckOutExtension()

            Dim Param As IGPParameter = CType(gaParameters.Element(0), IGPParameter)
            pGPValue = Param.Value
            ' A value passed as a variable is unpacked to its real value before decoding.
            ' Parameters 1 and 2 get the same treatment below.
            Dim gpvar As IGPVariable = TryCast(pGPValue, IGPVariable)
            If gpvar IsNot Nothing Then
                pGPValue = g_pGPUtils.UnpackGPValue(pGPValue)
            End If
            ' Fills Display with the polygon feature class that is later passed to the calculator.
            g_pGPUtils.DecodeFeatureLayer(pGPValue, Display, Nothing)
            Param = CType(gaParameters.Element(1), IGPParameter)
            pGPValue = Param.Value
            Dim gpvar2 As IGPVariable = TryCast(pGPValue, IGPVariable)
            If gpvar2 IsNot Nothing Then
                pGPValue = g_pGPUtils.UnpackGPValue(pGPValue)
            End If
            ' A dataset name is opened only if it exists, while a layer is decoded and its dataset
            ' taken. A dataset that does not exist adds an error and ends the run.
            If pGPValue.DataType.Name = EmbeddedResources.GetString(50120) Then
                If (g_pGPUtils.Exists(pGPValue)) Then
                    Dim ds As IDataset = g_pGPUtils.OpenDataset(pGPValue)
                    TinLayer = CType(ds, ITin)
                Else
                    message.AddError(2, Param.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
                End If
            ElseIf pGPValue.DataType.Name = EmbeddedResources.GetString(50099) Then
                ' For a layer, the TIN used is the layer's underlying Dataset, not the layer
                ' object itself.
                Dim ds2 As ITinLayer = CType(g_pGPUtils.DecodeLayer(pGPValue), ITinLayer)
                TinLayer = CType(ds2.Dataset, ITin)
            Else
                ' Any other type adds an error and ends the run.
                message.AddError(2, Param.Name & EmbeddedResources.GetString(50284))
                Exit Sub
            End If
            Param = CType(gaParameters.Element(2), IGPParameter)
            pGPValue = Param.Value
            If (TypeOf pGPValue Is IGPVariable) Then
                pGPValue = g_pGPUtils.UnpackGPValue(pGPValue)
            End If
            ' The output path text is used in the overwrite messages and is handed to the
            ' calculator.
            Dim sText As String = pGPValue.GetAsText()
            ' If envMgr does not implement IGeoProcessorSettings, this cast throws and the run
            ' ends in the Catch.
            Dim geo As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            ' An existing output is deleted only when overwrite is enabled in the environment.
            ' Otherwise an error is added and the run ends.
            If (g_pGPUtils.Exists(pGPValue)) Then
                If geo.OverwriteOutput Then
                    message.AddWarning(sText & EmbeddedResources.GetString(50343))
                    g_pGPUtils.Delete(pGPValue)
                Else
                    message.AddError(2, sText & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If
            'End Check the Layers.---------------------

#If DEBUG Then
#Else
' Compiled only into non-debug builds. A sum over three SecondaryIndexes entries must equal 10,
' and the registration key must then validate. Either failure shows a license message and ends
' Execute before anything is calculated or written.
If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
    Dim bValq As Boolean = ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
    Exit Sub
End If
If LookupTables2.IsRegistrationValid(LookupTables2.GetRegistrationKey()) = False Then
ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
Exit Sub
End If
#End If

            Dim SourceTypeSource As String
            ' This resource string is passed to the calculator and appended to the failure
            ' message.
            SourceTypeSource = EmbeddedResources.GetString(50592)
            ' A start entry is logged before calculation, and both outcomes finish with the same
            ' closing entry.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)

            ' The calculator gets the polygon class, the TIN, the output path and the source type.
            ' A Nothing result is treated as failure.
            Dim output As IFeatureClass = TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN(Display, TinLayer, sText, SourceTypeSource)
            If output Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & SourceTypeSource)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & SourceTypeSource, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
            End If

        Catch
            ' Any exception, such as a failed cast or decode, is reported as one error holding the
            ' display name and Err.Description. No further log entries are written in that case.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Shared factory that returns a new instance typed as IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolygon3dCharsEsriTIN()
    End Function
End Class
End Namespace
