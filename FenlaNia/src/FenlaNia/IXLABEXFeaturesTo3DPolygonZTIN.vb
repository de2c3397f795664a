' Defines a geoprocessing tool that reads a feature layer and a polygon-only boundary layer and
' writes a new output feature class, with one optional Boolean flag; the conversion itself is
' handed to ConversionFlags.Utils_FeaturesTo3DPolygonZTIN. ParameterInfo fixes the parameter order
' (0 input features, 1 boundary, 2 output, 3 flag), and Validate and Execute both read paramvalues
' by those same indexes, so reordering means changing all three together. Validate caches the
' schema, runs the standard internal checks, requires Z values on the boundary, and rewrites the
' output's schema from a copy of the input's fields with HasZ set. Execute unpacks each value,
' handles an existing output, passes license gates, calls the converter and writes log entries
' around the call.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXFeaturesTo3DPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground


#Region "Class Level Members"
    ''' <summary>
    ''' Built on first use in Validate from ParameterInfo.
    ''' </summary>
    Private pArgArray As IArray
    ''' <summary>
    ''' A single helper instance serves every unpack, pack, decode, exists and delete call in both
    ''' Validate and Execute.
    ''' </summary>
    Private pGpHelper As New GPUtilitiesClass
    ''' <summary>
    ''' Shared by Validate and Execute and overwritten for each parameter read, so after either call
    ''' it simply holds the last value unpacked.
    ''' </summary>
    Private pInputValue As IGPValue
#End Region

#Region "Background Properties"

    ''' <summary>
    ''' The value always comes from ArcGisHelpers; the setter's body is empty, so assigning this
    ''' property has no effect on what the getter returns.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
#End Region

#Region "IGPFunction Properties"
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            ' The display name also appears in Execute's error messages and log entries, so
            ' changing this resource changes those texts too.
            Return EmbeddedResources.GetAString(25236)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Dim i As Integer = 28
            Return NameFactory.GetToolInfo(i)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 160
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource string is appended directly to the application directory, with no
            ' separator added here.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetAString(12139)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Dim SS As String = EmbeddedResources.GetAString(51720)
            Return SS
        End Get
    End Property
    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetAString(13738)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing supplies no custom dialog class for the tool.
            Return Nothing
        End Get
    End Property
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2.IsLicensed.
        Return LookupTables2.IsLicensed()
    End Function

    ''' <summary>
    ''' A new array is built on every read, and any exception makes the property return Nothing;
    ''' Validate only caches a non-Nothing result, because it checks for Nothing again on the next
    ''' call.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                '0.
                Dim pIN_Features As IGPParameterEdit = New GPParameter
                With pIN_Features
                    ' Unlike parameter 1, no feature class domain is attached here, so the input
                    ' layer may have any geometry type.
                    .DataType = New GPFeatureLayerType
                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetAString(50849)
                    .Name = EmbeddedResources.GetAString(50876)
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(pIN_Features)

                '1. Define Input_Boundary
                pIN_Features = New GPParameter
                Dim pFCDomain1 As IGPFeatureClassDomain
                pFCDomain1 = New GPFeatureClassDomain
                ' The domain limits the boundary parameter to layers with polygon geometry.
                pFCDomain1.AddType(esriGeometryType.esriGeometryPolygon)
                With pIN_Features
                    .DataType = New GPFeatureLayerType
                    .Domain = pFCDomain1
                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetAString(49847)
                    .Name = EmbeddedResources.GetAString(51787)
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With

                pArray.Add(pIN_Features)

                '2: Output Features
                Dim pOutFeatures As IGPParameterEdit = New GPParameter
                With pOutFeatures
                    ' The output is a data-element feature class; Validate later replaces its
                    ' shape type, HasZ and fields.
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = EmbeddedResources.GetAString(49885)
                    .Enabled = True
                    .Name = EmbeddedResources.GetAString(49926)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(pOutFeatures)

                '3: CheckBox to use inferring
                Dim pInferIt As IGPParameterEdit
                pInferIt = New GPParameter
                With pInferIt
                    .DataType = New GPBooleanType
                    .Value = New GPBoolean
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetAString(51550)
                    .Enabled = True
                    .Name = EmbeddedResources.GetAString(51627)
                    ' Optional, so it may arrive empty; Execute reads its value through
                    ' IGPBoolean.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                pArray.Add(pInferIt)

                Return pArray
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
#End Region

#Region "IGPFunction Methods"

    ''' <summary>
    ''' InternalValidate produces one message per parameter, and the tool-specific checks below
    ''' overwrite the message at the same index with ReplaceError. Each Exit For stops the loop, so
    ''' parameters after a failing one get no extra checks on that pass. An exception adds one extra
    ''' error built around Err.Description and returns the messages collected so far.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, _
                             ByVal updateValues As Boolean, _
                             ByVal envMgr As IGPEnvironmentManager) _
                             As IGPMessages Implements IGPFunction.Validate
        Dim i As Integer
        Dim pInputWorksp_FC As IFeatureClass = Nothing
        Dim pQueryFilter As IQueryFilter
        Dim pMessage As IGPMessage
        Dim pMessages As IGPMessages = New GPMessages
        Dim pParams As IGPParameter
        Dim pPrivateParam As IGPParameter
        Dim sField As String
        Dim sName As String = ""
        Try


            ' The schema is built once per instance and then reused, so later Validate calls
            ' compare against the same parameter objects.
            If pArgArray Is Nothing Then
                pArgArray = IGPFunction_ParameterInfo
            End If

            pMessages = pGpHelper.InternalValidate(pArgArray, paramvalues, updateValues, True, envMgr)

            For i = 0 To pArgArray.Count - 1
                pParams = pArgArray.Element(i)
                pPrivateParam = paramvalues.Element(i)
                pInputValue = pGpHelper.UnpackGPValue(pPrivateParam)
                pMessage = pMessages.GetMessage(i)
                ' Empty values get only InternalValidate's messages; none of the extra checks run
                ' for them.
                If Not (pInputValue.IsEmpty) Then
                    Select Case i
                        Case 0 'Input Features
                            If pGpHelper.Exists(pInputValue) Then
                                sName = pInputValue.GetAsText
                                ' When the text contains the resource marker, Utils_StripGDB
                                ' rewrites it and the rewritten text is stored back into the
                                ' value, so the parameter itself changes.
                                If sName.Contains(EmbeddedResources.GetAString(49799)) Then
                                    sName = WorkspaceTypeResolver.Utils_StripGDB(sName)
                                    pMessage = pInputValue.SetAsText(sName)
                                End If
                                pQueryFilter = Nothing
                                ' Decoding fills pInputWorksp_FC with the input's feature class;
                                ' this branch runs no further check on it.
                                pGpHelper.DecodeFeatureLayer(pInputValue, pInputWorksp_FC, pQueryFilter)
                            End If

                        Case 1 'Input_Boundary
                            If pGpHelper.Exists(pInputValue) Then
                                sName = pInputValue.GetAsText
                                If sName.Contains(EmbeddedResources.GetAString(49799)) Then
                                    sName = WorkspaceTypeResolver.Utils_StripGDB(sName)
                                    pInputValue.SetAsText(sName)
                                End If
                                pQueryFilter = Nothing
                                pGpHelper.DecodeFeatureLayer(pInputValue, pInputWorksp_FC, pQueryFilter)
                                ' The boundary's feature class must carry Z values; otherwise
                                ' parameter 1 gets an error and the loop ends, so the output
                                ' schema at index 2 is not updated on this pass.
                                If ArcGisHelpers.ET_FCHasZ(pInputWorksp_FC) = False Then
                                    pMessages.ReplaceError(i, 2, _
                                        pParams.DisplayName & EmbeddedResources.GetAString(50903))
                                    Exit For
                                End If
                            End If

                        Case 2
                            ' The text of the output parameter is stripped the same way as the
                            ' inputs before Utils_GetNameOfFieldName derives the name that the
                            ' Select below compares.
                            sField = pInputValue.GetAsText  'Name Of the FIELD
                            If sField.Contains(EmbeddedResources.GetAString(49799)) Then
                                sField = WorkspaceTypeResolver.Utils_StripGDB(sField)
                            End If
                            sName = WorkspaceTypeResolver.Utils_GetNameOfFieldName(sField) 'Just the Name of the FIELD
                            ' An empty derived name skips the whole schema update and leaves the
                            ' output value as it was.
                            If Not (sName = vbNullString) Then   'Exit If no Field Name
                                Dim pDEField As IGPValue
                                Dim pInParam As IGPParameter
                                pInParam = paramvalues.Element(0)
                                pDEField = pGpHelper.UnpackGPValue(pInParam)
                                ' Without input features there is no schema to copy, so Exit
                                ' Select leaves the output parameter untouched.
                                If pDEField.IsEmpty Then Exit Select
                                Dim pOurFC As IDETable
                                pOurFC = pGpHelper.DecodeDETable(pDEField)
                                Dim pFC As IDEFeatureClass
                                pFC = pOurFC

                                Dim pFields As IFieldsEdit
                                pFields = pOurFC.Fields
                                Dim pClone1 As IClone
                                pClone1 = pFields
                                Dim pFields1 As IFieldsEdit
                                ' The field set is edited on a clone, so nothing below changes the
                                ' fields of the input's data element.
                                pFields1 = pClone1.Clone
                                Dim pReturnedFields As IFields = Nothing
                                ' The derived name must match one of two resource strings: the
                                ' first sends the fields through Utils_SetFields2D, the second
                                ' through Utils_SetFields3D after a check, and any other name puts
                                ' an error on parameter 2 and ends the loop.
                                Select Case sName
                                    Case EmbeddedResources.GetAString(2614)
                                        pReturnedFields = WorkspaceTypeResolver.Utils_SetFields2D(pFields1)
                                    Case EmbeddedResources.GetAString(2724)
                                        Dim bIsAdded As Boolean = True
                                        ' The error fires only when the call returns False and
                                        ' also sets bIsAdded to False; a False return that leaves
                                        ' bIsAdded True falls through to Utils_SetFields3D.
                                        If Not (FieldConverter.Fields_IsAlreadyInDETable(sField, bIsAdded)) Then
                                            If bIsAdded = False Then
                                                pMessages.ReplaceError(i, 2, _
                                                    pParams.DisplayName & EmbeddedResources.GetAString(51285))
                                                Exit For
                                            End If
                                        End If
                                        pReturnedFields = WorkspaceTypeResolver.Utils_SetFields3D(pFields1)

                                    Case Else
                                        pMessages.ReplaceError(i, 2, _
                                            pParams.DisplayName & EmbeddedResources.GetAString(51654))
                                        Exit For
                                End Select
                                ' If the helper returns Nothing, the cloned input fields are used
                                ' unchanged.
                                If pReturnedFields Is Nothing Then
                                    'Leave as is.
                                Else
                                    pFields1 = pReturnedFields
                                End If

                                Dim pPrivateOutputClone As IClone
                                pPrivateOutputClone = pInputValue
                                Dim pDEOut As IGPValue
                                ' The output value is cloned so that the edited copy is packed
                                ' back into the parameter in place of its current value.
                                pDEOut = pPrivateOutputClone.Clone
                                Dim pTargetFeature As IDEFeatureClass
                                Dim pTargetTable As IDETable

                                pTargetFeature = pDEOut
                                pTargetTable = pTargetFeature
                                ' The shape type is copied from the input's data element, while
                                ' HasZ is forced True whether or not the input has Z.
                                pTargetFeature.ShapeType = pFC.ShapeType
                                pTargetFeature.HasZ = True
                                pTargetTable.Fields = pFields1
                                pDEOut = CType(pTargetTable, IGPValue)

                                'Update the Parameters
                                pGpHelper.PackGPValue(pDEOut, pPrivateParam)
                            End If
                    End Select
                End If
            Next
            Return pMessages
        Catch
            ' Err.Description sits between two resource strings, and the messages gathered before
            ' the failure are still returned.
            pMessages.AddError(2, EmbeddedResources.GetAString(50258) & Err.Description & EmbeddedResources.GetAString(50265))
            Return pMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads parameters by the same indexes ParameterInfo defines, unpacking any that arrive as
    ''' variables. Work stops with Exit Sub when the output exists and overwriting is off, when
    ''' either license gate fails, or when the converter returns Nothing.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, _
                    ByVal trackcancel As ITrackCancel, _
                    ByVal envMgr As IGPEnvironmentManager, _
                    ByVal message As IGPMessages) _
                    Implements IGPFunction.Execute
        Try
            Dim pPrivateParam As IGPParameter
            ' This local array hides the class field, so Execute reads only the values passed in
            ' and never the schema cached by Validate.
            Dim pArgArray As IArray = paramvalues

            'Make sure EXT_DA License is Valid
            ArcGisHelpers.CheckInitEXTDA_License()

            '0. INPUTS Features
            pPrivateParam = pArgArray.Element(0)
            pInputValue = pPrivateParam.Value
            Dim pPrivateVar As IGPVariable
            ' Values supplied as variables (for example from a model) are unpacked to their
            ' underlying value before decoding; other values are used as they are.
            pPrivateVar = TryCast(pInputValue, IGPVariable)
            If Not pPrivateVar Is Nothing Then
                pInputValue = pGpHelper.UnpackGPValue(pInputValue)
            End If
            Dim pInputWorksp_FC As IFeatureClass = Nothing
            Dim pQueryFilter As IQueryFilter = Nothing
            pGpHelper.DecodeFeatureLayer(pInputValue, pInputWorksp_FC, pQueryFilter)

            '1.
            Dim pIn_BoundaryFC As IFeatureClass
            pPrivateParam = pArgArray.Element(1)
            pInputValue = pPrivateParam.Value
            pPrivateVar = TryCast(pInputValue, IGPVariable)
            If Not pPrivateVar Is Nothing Then
                pInputValue = pGpHelper.UnpackGPValue(pInputValue)
            End If
            pIn_BoundaryFC = Nothing
            pQueryFilter = Nothing
            pGpHelper.DecodeFeatureLayer(pInputValue, pIn_BoundaryFC, pQueryFilter)

            '2.
            Dim sOut_Feat As String
            pPrivateParam = pArgArray.Element(2)
            pInputValue = pPrivateParam.Value
            pPrivateVar = TryCast(pInputValue, IGPVariable)
            If Not pPrivateVar Is Nothing Then
                pInputValue = pGpHelper.UnpackGPValue(pInputValue)
            End If
            sOut_Feat = pInputValue.GetAsText
            'Check Overwrite flag
            Dim pGpEnv As IGeoProcessorSettings
            pGpEnv = envMgr
            ' If the output already exists, OverwriteOutput decides the outcome: True adds a
            ' warning and deletes it, False adds an error and returns before any conversion.
            If pGpHelper.Exists(pInputValue) Then
                If pGpEnv.OverwriteOutput = True Then
                    message.AddWarning(sOut_Feat & EmbeddedResources.GetAString(50343))
                    Call pGpHelper.Delete(pInputValue)
                Else
                    message.AddError(2, sOut_Feat & EmbeddedResources.GetAString(50406))
                    Exit Sub
                End If
            End If

            '3. Infer or not
            pPrivateParam = pArgArray.Element(3)
            pInputValue = pPrivateParam.Value
            If TypeOf pInputValue Is IGPVariable Then
                pInputValue = pGpHelper.UnpackGPValue(pInputValue)
            End If
            Dim InferIt As IGPBoolean
            ' The unpacked value is cast to IGPBoolean, and its Value becomes the flag passed to
            ' the converter.
            InferIt = pInputValue
            Dim Infer_It As Boolean = InferIt.Value

            Dim oStringNoUse As String
            Dim bNoUse_Brother As Boolean
            ArcGisHelpers.CheckInitEXTDA_License()

            ' When this combination of three LookupTables.SecondaryIndexes entries does not equal
            ' 10, one log entry is written and the method returns without adding any geoprocessing
            ' message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bNoUse_Brother = LogFile.ET_WriteLogEntry(EmbeddedResources.GetAString(137))
                Exit Sub
            End If

            ' A second gate with the same silent exit: a failed CheckLicense result only writes
            ' the same log entry.
            Dim IsBrown As Boolean = LookupTables2.CheckLicense(LookupTables2.GetLicenseInfo())
            If IsBrown = False Then
                bNoUse_Brother = LogFile.ET_WriteLogEntry(EmbeddedResources.GetAString(137))
                Exit Sub
            End If

            ' oStringNoUse starts as resource text, is handed to the converter, and is then
            ' appended to the failure message and failure log entry.
            oStringNoUse = EmbeddedResources.GetAString(50592)
            Dim XXX As String = EmbeddedResources.GetAString(50647)
            Dim ZZZ As String

            Dim pOM_FC As IFeatureClass
            ZZZ = IGPFunction_DisplayName
            ' A start entry keyed by the display name is logged before the converter runs.
            bNoUse_Brother = LogFile.ET_WriteLogEntry(XXX, ZZZ, True)
            ' A Nothing result is how the converter signals failure; any non-Nothing feature class
            ' counts as success.
            pOM_FC = ConversionFlags.Utils_FeaturesTo3DPolygonZTIN(pInputWorksp_FC, pIn_BoundaryFC, sOut_Feat, Infer_It, oStringNoUse)
            If pOM_FC Is Nothing Then
                ' On failure the tool reports an error, logs the version string with oStringNoUse,
                ' and then writes the same closing entry as the success branch.
                message.AddError(2, EmbeddedResources.GetAString(50660) & IGPFunction_DisplayName & oStringNoUse)
                ZZZ = ArcGisHelpers.ET_GetVerString & EmbeddedResources.GetAString(50695) & oStringNoUse
                XXX = IGPFunction_DisplayName
                bNoUse_Brother = LogFile.ET_WriteLogEntry(ZZZ, XXX, True)

                XXX = EmbeddedResources.GetAString(50712)
                Dim XXXX As String = EmbeddedResources.GetAString(3394)
                bNoUse_Brother = LogFile.ET_WriteLogEntry(XXX, XXXX, False)
                Exit Sub
            Else
                ' On success the tool only writes log entries: one naming the tool, then the
                ' closing entry shared with the failure branch.
                ZZZ = EmbeddedResources.GetAString(50781) & IGPFunction_DisplayName
                XXX = IGPFunction_DisplayName
                bNoUse_Brother = LogFile.ET_WriteLogEntry(ZZZ, XXX, True)

                XXX = EmbeddedResources.GetAString(50712)
                Dim XXXX As String = EmbeddedResources.GetAString(3394)
                bNoUse_Brother = LogFile.ET_WriteLogEntry(XXX, XXXX, False)
            End If

        Catch ex As Exception
            ' An exception anywhere in Execute becomes one error message with Err.Description, and
            ' no log entries are written from this handler.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetAString(51713) & Err.Description)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' A shared factory that returns a new tool instance typed as IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFeaturesTo3DPolygonZTIN()
    End Function
End Class

End Namespace
