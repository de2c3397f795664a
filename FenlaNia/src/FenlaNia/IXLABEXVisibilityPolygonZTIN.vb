' Provides a geoprocessing tool that takes observer points, a compiled gross terrain layer and a
' polygon boundary layer and passes them to TerrainAnalysis.ET_VisibilityETTin, which builds the
' output visibility feature class. ParameterInfo defines nine parameters in a fixed order, and
' both Validate and Execute read values purely by that position (0 to 8). Validate runs the
' framework's standard checks, then normalises layer paths, requires Z values on the boundary
' layer and previews the output schema from the observer points' fields. Execute unpacks the same
' positions, fills in defaults for the two distances, handles an existing output, checks
' licensing, logs, and runs the analysis. Both methods use the instance field pParameterName as
' scratch storage, so it only ever holds the last value unpacked.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implements IGPFunction for the tool contract and IGPToolBackground so the host can ask whether
''' the tool may run in the background.
''' </summary>
Public Class IXLABEXVisibilityPolygonZTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the unpacked value of the parameter currently being handled. Each pass of
    ''' the Validate loop and each step of Execute overwrites it, so it carries no meaning from one
    ''' call to the next.
    ''' </summary>
    Private pParameterName As IGPValue
    ''' <summary>
    ''' Cached parameter definitions for Validate. It stays Nothing until the first Validate call
    ''' fills it from ParameterInfo, and it is then reused on every later validation.
    ''' </summary>
    Private pFullParameterList As IArray
    ''' <summary>
    ''' A single GPUtilities instance serves all unpacking, layer decoding, existence checks,
    ''' deletion and packing done by this tool.
    ''' </summary>
    Private pGPUtilities As IGPUtilities = New GPUtilities

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' Background capability is decided by the helper each time the property is read,
            ' because the setter below stores nothing.
            Return ArcGisHelpers.AllowBackGroundProcess()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#Region " IGPFunction Members "

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Generate Gross Visibility Raster (ETS)"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim pID As Integer = 48
            ' The tool's name object is not built here; it is looked up from NameFactory using the
            ' fixed identifier 48.
            Return CType(NameFactory.GetGPFunctionName(pID), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 420
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help path is resolved against the application's directory at call time, so the
            ' PDF is looked for next to the running application.
            Return MyServicesModule.Application.Info.DirectoryPath & "\15_Grid_Analysis.pdf"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_Surface_Grid_Surface_Analysis.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            ' The tool name comes from the embedded resource table, while DisplayName above is a
            ' literal string.
            Return EmbeddedResources.GetString(14702)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing means the host uses its standard parameter dialog.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No parameter gets a custom renderer.
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Whether the tool is licensed is decided entirely by LookupTables2.CodeIsLicensed.
        Return LookupTables2.CodeIsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray _
     Implements IGPFunction.ParameterInfo
        Get
            ' This one UID is assigned below as the ControlCLSID of both field parameters, so the
            ' two share the same custom control.
            Dim pUID As New UID
            Dim pFullParamList As IArray
            ' Any exception while the list is being built is swallowed, and the property returns
            ' Nothing rather than a partly filled array.
            Try
                pUID.Value = EmbeddedResources.GetString(52145)
                pFullParamList = New ESRI.ArcGIS.esriSystem.Array
                Dim pParam As IGPParameterEdit
                Dim pDomains As IGPFeatureClassDomain

                '## Param 1 : Input Observer Points
                pParam = New GPParameter
                pDomains = New GPFeatureClassDomain
                ' Restricts the observer layer to point geometry.
                pDomains.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint)

                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = pDomains
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Observer Point"
                pParam.Name = "in_observer_points"
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0: Validate and Execute both read the observer points from this position,
                ' and Validate copies the output schema from it.
                pFullParamList.Add(pParam)

                '## Param 2 - Input Surface Features
                pParam = New GPParameter
                'Set DataTypes to chose from
                pParam.DataType = New GPFeatureLayerType
                ' No domain is set on this parameter, so the terrain layer accepts any geometry
                ' type.
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input ETS Gross Terrain (Compiled)"
                pParam.Name = "in_grossTerrain"
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pFullParamList.Add(pParam)

                '## Param 3 - Input Greens Boundary
                pParam = New GPParameter
                pDomains = New GPFeatureClassDomain
                ' Restricts the boundary layer to polygon geometry.
                pDomains.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon)

                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = pDomains
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Greens Boundary (Optional)"
                pParam.Enabled = True
                pParam.Name = "in_GreenBoundary"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 2: Validate additionally requires this layer's feature class to carry Z
                ' values.
                pFullParamList.Add(pParam)

                '## Param 4 - Output Feature Class Location and Name
                pParam = New GPParameter
                ' Index 3: Validate replaces this value with a clone that carries the planned
                ' output shape type and fields.
                pParam.DataType = New DEFeatureClassType
                pParam.Value = New DEFeatureClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output ETS Gross Visibility Surface"
                pParam.Enabled = True
                pParam.Name = "out_ETVisibilityPolygons"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pFullParamList.Add(pParam)

                '## Param 4.5 
                '-- Either pick a field (if there is one) or create a field to put the result Gross Visibility Values
                pParam = New GPParameter
                pParam.DataType = New FieldType
                Dim pFieldDomain As IGPFieldDomain = New GPFieldDomain
                ' Only numeric field types (short integer, long integer, single and double) can be
                ' picked.
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)

                pParam.Domain = pFieldDomain
                pParam.Value = New Field
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Select a Field"
                pParam.Enabled = True
                ' The dependency on the observer points makes the choice of fields come from that
                ' layer.
                pParam.AddDependency("in_observer_points")
                pParam.Name = "in_field_ET_Visibility"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParam.ControlCLSID = pUID
                ' Index 4: Execute reads this value as text and passes it on as the first output
                ' field name.
                pFullParamList.Add(pParam)

                '## Param 5
                '-- Either pick a field (if there is one) or create a field to put the result Gross Visibility Values
                pParam = New GPParameter
                pParam.DataType = New FieldType
                Dim pSurfaceFieldDomain As IGPFieldDomain = New GPFieldDomain
                pSurfaceFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                pSurfaceFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                pSurfaceFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                pSurfaceFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)

                pParam.Domain = pSurfaceFieldDomain
                pParam.Value = New Field
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Select a Field"
                pParam.Enabled = True
                ' This second field picker depends on the terrain layer rather than on the
                ' observer points.
                pParam.AddDependency("in_grossTerrain")
                pParam.Name = "in_field_ET_VisibleZeroOne"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParam.ControlCLSID = pUID
                ' Index 5: Execute passes this value on as the zero-one field name.
                pFullParamList.Add(pParam)

                '## Param 6
                '-- Show via Symbols
                pParam = New GPParameter
                pParam.DataType = New GPBooleanType
                pParam.Value = New GPBoolean
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Show Results in Alternate Symbols"
                pParam.Enabled = True
                pParam.Name = "in_showResultsViaSymbols"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Index 6: Execute reads the boolean Value directly and passes it on as the symbol
                ' flag.
                pFullParamList.Add(pParam)

                '## Param 7 - Representation Distance
                pParam = New GPParameter
                pParam.DataType = New GPDoubleType
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Representation Distance"
                pParam.Enabled = True
                pParam.Name = "in_representationDistance"
                ' Index 7: Execute substitutes 0.13 when this value is left empty.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pFullParamList.Add(pParam)

                '## Param 8 - Maximum Distance
                pParam = New GPParameter
                pParam.DataType = New GPDoubleType
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Maximum Sight Distance (Optional)"
                pParam.Enabled = True
                pParam.Name = "in_sightMaxDistance"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Index 8: Execute substitutes 1.333333 when this value is left empty.
                pFullParamList.Add(pParam)

                '## Pass out the Array
                Return pFullParamList

            Catch
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's internal validation, then walks every parameter by index to apply
    ''' tool-specific rules. An error is written into the message slot of the failing parameter, and
    ''' Exit For stops the loop, so later parameters are not checked on that pass.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim gpMessages As IGPMessages = New GPMessages
        Dim pInputsFeatureClass As IFeatureClass = Nothing
        Dim pSurfaceFeatureClass As IFeatureClass = Nothing
        Dim pEnumGPMessage As IGPMessage
        Dim pUpdateGPParameter As IGPParameter
        Dim pQueryFilter As IQueryFilter = Nothing

        Try

            ' Built from ParameterInfo only on first use.
            If pFullParameterList Is Nothing Then pFullParameterList = Me.IGPFunction_ParameterInfo

            ' InternalValidate returns one message per parameter, in the same order as the
            ' definitions, which is why errors below can be addressed by intParam.
            gpMessages = CType(pGPUtilities, IGPUtilities).InternalValidate(pFullParameterList, paramvalues, updateValues, True, envMgr)

            For intParam As Integer = 0 To pFullParameterList.Count - 1
                Dim pGPParameter As IGPParameter = CType(pFullParameterList.Element(intParam), IGPParameter)
                'Grab the GP value
                pUpdateGPParameter = CType(paramvalues.Element(intParam), IGPParameter)
                pParameterName = pGPUtilities.UnpackGPValue(pUpdateGPParameter)
                pEnumGPMessage = gpMessages.GetMessage(intParam)

                ' pParameterName is global to this module
                If pParameterName.IsEmpty Then Continue For

                ' Empty values were skipped above, so an unset boundary or output raises nothing
                ' here; only the framework's own checks can flag them.
                Select Case intParam

                    Case 0
                        '------------------
                        ' Input Observer Points
                        '------------------
                        If pGPUtilities.Exists(pParameterName) Then

                            Dim pPath As String = pParameterName.GetAsText

                            ' A path containing "<" is taken to be in full-name form. It is
                            ' reduced to a plain path and written back into the value, so later
                            ' steps see the plain path.
                            If pPath.Contains("<") Then
                                pPath = WorkspaceTypeResolver.GetPathFromFullName(pPath)
                                Dim pSetVal As ESRI.ArcGIS.Geodatabase.IGPMessage = pParameterName.SetAsText(pPath)
                            End If

                            ' Decodes the layer into its feature class and any query filter it
                            ' carries.
                            pGPUtilities.DecodeFeatureLayer(pParameterName, pInputsFeatureClass, pQueryFilter)

                        End If

                    Case 1
                        '------------------
                        ' Input Gross Terrain Polygons
                        '------------------
                        If pGPUtilities.Exists(pParameterName) Then

                            Dim pPath As String = pParameterName.GetAsText

                            If pPath.Contains("<") Then
                                pPath = WorkspaceTypeResolver.GetPathFromFullName(pPath)
                                Dim pSetVal As ESRI.ArcGIS.Geodatabase.IGPMessage = pParameterName.SetAsText(pPath)
                            End If

                            ' Same normalisation as for the observer points, here decoding the
                            ' terrain layer.
                            pGPUtilities.DecodeFeatureLayer(pParameterName, pSurfaceFeatureClass, pQueryFilter)

                        End If

                    Case 2
                        '------------------
                        ' Green's Boundary
                        '------------------
                        If pGPUtilities.Exists(pParameterName) Then
                            Dim pPath As String = pParameterName.GetAsText
                            If pPath.Contains("<") Then
                                pPath = WorkspaceTypeResolver.GetPathFromFullName(pPath)
                                Dim pSetVal As ESRI.ArcGIS.Geodatabase.IGPMessage = pParameterName.SetAsText(pPath)
                            End If
                            pGPUtilities.DecodeFeatureLayer(pParameterName, pInputsFeatureClass, pQueryFilter)
                            ' ET_FCHasZ decides whether the decoded boundary feature class has Z
                            ' values; for example, a 2D polygon class yields False.
                            Dim pResult As Boolean = ArcGisHelpers.ET_FCHasZ(pInputsFeatureClass)

                            If pResult = False Then

                                ' ReplaceError with code 2 overwrites the framework message for
                                ' this parameter. Exit For then leaves the loop, so the output
                                ' schema is not rebuilt while the boundary is rejected.
                                gpMessages.ReplaceError(intParam, 2, pGPParameter.DisplayName & " layer must contain 3D features")
                                Exit For
                            End If

                        End If

                    Case 3
                        '------------------
                        ' Output Location and Name
                        '------------------
                        Dim pPath As String = pParameterName.GetAsText

                        ' Check to see if remove "<>" around pathname
                        If pPath.Contains("<") Then pPath = WorkspaceTypeResolver.GetPathFromFullName(pPath)

                        ' The name taken from the output path must equal one of two resource
                        ' strings, and the match decides which field conversion is applied; any
                        ' other name is reported as an error.
                        Dim pOutputValueFieldName As String = WorkspaceTypeResolver.GetFeatureNameFromPath(pPath)

                        ' While no name can be derived from the path, the output value is left
                        ' unchanged until one is entered.
                        If pOutputValueFieldName = String.Empty Then Continue For

                        ' Point to the observer points
                        Dim pGPValue As IGPParameter = CType(paramvalues.Element(0), IGPParameter)
                        Dim pPathValue As IGPValue = pGPUtilities.UnpackGPValue(pGPValue)
                        ' The output schema is derived from the observer points at index 0, so
                        ' nothing is built until that input is set.
                        If pPathValue.IsEmpty Then Continue For

                        Dim pDETable As IDETable = pGPUtilities.DecodeDETable(pPathValue)
                        Dim pTinFC As IDEFeatureClass = pDETable
                        Dim pFields As IFieldsEdit = pDETable.Fields
                        Dim pClone As IClone = pFields
                        ' The field collection is cloned so that the edits below work on a copy,
                        ' not on the observer dataset's own field set.
                        Dim pFieldsEdit As IFieldsEdit = pClone.Clone

                        Dim pNewFields As IFields = Nothing
                        Dim pFieldsTemp As IFields
                        If pOutputValueFieldName = EmbeddedResources.GetString(2614) Then
                            pFieldsTemp = pFieldsEdit
                            pNewFields = WorkspaceTypeResolver.ConvertFieldsForFirstType(pFieldsTemp)
                        ElseIf pOutputValueFieldName = EmbeddedResources.GetString(2724) Then
                            Dim bDoesExist As Boolean = True
                            ' ET_FieldNameExists reports through its return value whether it could
                            ' check and through bDoesExist whether the name exists. The error is
                            ' raised only when both are True; otherwise processing falls through
                            ' to the conversion.
                            If FieldConverter.ET_FieldNameExists(pPath, bDoesExist) Then
                                If bDoesExist = True Then
                                    gpMessages.ReplaceError(intParam, 2, pGPParameter.DisplayName & " Can not be an existing name")
                                    Exit For
                                End If
                            End If
                            pFieldsTemp = pFieldsEdit
                            pNewFields = WorkspaceTypeResolver.ConvertFieldsForSecondType(pFieldsTemp)
                        Else
                            ' For any other name, a resource-defined error text is appended to the
                            ' parameter's display name.
                            gpMessages.ReplaceError(intParam, 2, pGPParameter.DisplayName & EmbeddedResources.GetString(51654))
                            Exit For
                        End If

                        ' If the conversion returns Nothing, the cloned fields are kept unchanged.
                        If pNewFields IsNot Nothing Then pFieldsEdit = pNewFields

                        ' Now see if I already have the Is Visibile Field
                        Dim lFieldIndex As Integer = pFieldsEdit.FindField(EmbeddedResources.GetString(66310))
                        If lFieldIndex = -1 Then
                            Dim pField As IFieldEdit = New Field
                            pField.Name = EmbeddedResources.GetString(66310)
                            pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pField)
                        End If


                        ' Output Features 
                        Dim pUTilValue As IGPValue
                        pClone = pParameterName
                        ' The current output value is cloned, given the observer points' shape
                        ' type and the edited fields, and then packed back. This lets the host see
                        ' the planned output schema before Execute runs.
                        pUTilValue = pClone.Clone
                        Dim pTinDEFC As IDEFeatureClass = pUTilValue
                        pTinDEFC.ShapeType = pTinFC.ShapeType
                        pDETable = pTinDEFC
                        pDETable.Fields = pFieldsEdit
                        pUTilValue = pDETable

                        pGPUtilities.PackGPValue(pUTilValue, pUpdateGPParameter)

                End Select

            Next intParam

            ' The returned messages combine the framework results with any single error added in
            ' the loop.
            Return gpMessages

        Catch
            ' Any exception ends validation with a general error that includes Err.Description,
            ' returned together with the messages gathered so far.
            gpMessages.AddError(2, "Problem with the validate function: " & Err.Description & ".")
            Return gpMessages
        End Try

    End Function

    ''' <summary>
    ''' Reads the nine parameters strictly by position and runs the analysis. Problems are reported
    ''' through message, except the licensing notices, which use ShowMessage and then return.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute

        Dim pInputsFeatureClass As IFeatureClass = Nothing
        Dim pSurfaceFeatureClass As IFeatureClass = Nothing
        Dim pGreenBoundaryFeatureClass As IFeatureClass = Nothing
        Dim pTin As ITin = Nothing

        Try

            ' Get the array
            Dim pFullParameterList As IArray = paramvalues

            ' The local pFullParameterList declared just above hides the field of the same name,
            ' so Execute always reads the values passed in rather than the cached definitions.
            ArcGisHelpers.ET_AllowBackGroundProcess()

            Dim pGPParameter As IGPParameter
            Dim pQueryFilter As IQueryFilter = Nothing

            '---------------------------------------------
            'Parameter 1 = Input Observer Points
            '---------------------------------------------

            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(0), IGPParameter)
            pParameterName = pGPParameter.Value
            ' A value wrapped in a geoprocessing variable is unpacked to its underlying value,
            ' while a plain value is used as is. The same pattern repeats for every parameter
            ' below.
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used

            pGPUtilities.DecodeFeatureLayer(pParameterName, pInputsFeatureClass, pQueryFilter)


            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(1), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used

            pGPUtilities.DecodeFeatureLayer(pParameterName, pSurfaceFeatureClass, pQueryFilter)


            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(2), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used

            ' The boundary layer's feature class becomes the first argument of the analysis call.
            pGPUtilities.DecodeFeatureLayer(pParameterName, pGreenBoundaryFeatureClass, pQueryFilter)

            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(3), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            ' The output's full text is kept because it is both the target passed to the analysis
            ' and the name used in messages.
            Dim pParameterNameAsText As String = pParameterName.GetAsText

            ' The environment manager is cast to IGeoProcessorSettings so the overwrite flag can
            ' be read.
            Dim pGPEnv As IGeoProcessorSettings = envMgr
            ' An existing output is deleted with a warning when overwriting is enabled; otherwise
            ' the run stops with an error before any other work is done.
            If pGPUtilities.Exists(pParameterName) = True Then
                If pGPEnv.OverwriteOutput = True Then
                    message.AddWarning(pParameterNameAsText & ": already exists and will be overwritten.")
                    pGPUtilities.Delete(pParameterName)
                Else
                    message.AddError(2, pParameterNameAsText & ": already exists and can not be overwritten.")
                    Return
                End If
            End If

            '---------------------------------------------
            'Parameter 4.5 = Visible Input Field - Storing Percent of Terrain Data can See
            '---------------------------------------------

            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(4), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            ' Both field names are passed on as plain text, exactly as they were chosen.
            Dim pOutVisibleValueFieldName As String = pParameterName.GetAsText


            '---------------------------------------------
            'Parameter 5 = Visible Once is Zero One
            '---------------------------------------------

            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(5), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            Dim pOutVisibleZeroOneFieldName As String = pParameterName.GetAsText

            '---------------------------------------------
            'Parameter 6 = Show Results via Symbols
            '----------------------------------------------
            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(6), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            Dim pShowResultsViaSymbols As IGPBoolean = pParameterName
            Dim pbShowResults As Boolean = pShowResultsViaSymbols.Value

            '---------------------------------------------
            'Parameter 7 = Representation Distance
            '---------------------------------------------
            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(7), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            Dim dRepresentationDistance As Double
            ' An empty value falls back to 0.13. Otherwise the text is converted with CDbl, which
            ' follows the current culture; for example, "2.5" gives 2.5 where the period is the
            ' decimal separator.
            If pParameterName.IsEmpty = True Then
                dRepresentationDistance = 0.13
            Else
                dRepresentationDistance = CDbl(pParameterName.GetAsText)
            End If

            '---------------------------------------------
            'Parameter 8 = Maximum Distance
            '---------------------------------------------
            '#Get the Value from the Cell in ArcCatalog or ArcMap
            pGPParameter = CType(pFullParameterList.Element(8), IGPParameter)
            pParameterName = pGPParameter.Value
            If TypeOf pParameterName Is IGPVariable Then pParameterName = pGPUtilities.UnpackGPValue(pParameterName) 'in case variable is used
            Dim dSightMaxDistance As Double
            ' An empty maximum sight distance falls back to 1.333333 and is otherwise converted
            ' the same way.
            If pParameterName.IsEmpty = True Then
                dSightMaxDistance = (1.333333)
            Else
                dSightMaxDistance = CDbl(pParameterName.GetAsText)
            End If

            '-- Licensed ?
            If (2 * LookupTables.SecondaryIndexes(5) _
                    + LookupTables.SecondaryIndexes(2) _
                    + LookupTables.SecondaryIndexes(9)) <> 10 Then
                ' Reached when twice the sixth SecondaryIndexes entry plus the third and tenth
                ' entries does not total 10.
                ArcGisHelpers.ShowMessage("Sorry Your Licensing Qualifications Dont Seem To Work")
                Return
            End If
            ' A second licensing gate checks the required license, with the same notice and early
            ' return.
            If LookupTables2.CheckLicense(LookupTables2.GetRequiredLicense()) = False Then
                ArcGisHelpers.ShowMessage("Sorry Your Licensing Qualifications Dont Seem To Work")
                Return
            End If

            ' Reference suffix appended to the failure error and the failure log text.
            Dim strLogReferenceID As String = "_66_Grid"
            Dim strLogText As String = "Processing Grid Analysis"
            Dim strLogTitle As String = Me.IGPFunction_DisplayName
            ' A start entry is written under the tool's display name before the analysis runs.
            LogFile.ET_WriteLogEntry(strLogText, strLogTitle, True)

            ' Holds the result of ET_VisibilityETTin, where Nothing means failure. The arguments
            ' are the boundary, observers, terrain, output path text, both field names, the symbol
            ' flag and the two distances.
            Dim pOutSurfaceVisibility As IFeatureClass

            ' Actual routine
            pOutSurfaceVisibility = TerrainAnalysis.ET_VisibilityETTin(pGreenBoundaryFeatureClass, pInputsFeatureClass, _
                                                        pSurfaceFeatureClass, _
                                                        pParameterNameAsText, pOutVisibleValueFieldName, _
                                                        pOutVisibleZeroOneFieldName, _
                                                        pbShowResults, _
                                                         dRepresentationDistance, dSightMaxDistance)

            '-- Ending
            If pOutSurfaceVisibility Is Nothing Then
                ' On failure the run adds an error, then logs a failure entry and an end entry
                ' titled "_666"; the end entry is the only one written with False.
                message.AddError(2, "Could not compile the Gross Visibility Surface Analysis: " & Me.IGPFunction_DisplayName & strLogReferenceID)
                strLogText = ArcGisHelpers.ET_GetVerString() & ": Problem running the function" & strLogReferenceID
                strLogTitle = Me.IGPFunction_DisplayName
                LogFile.ET_WriteLogEntry(strLogText, strLogTitle, True)
                strLogText = "End of Logging"
                strLogTitle = "_666"
                LogFile.ET_WriteLogEntry(strLogText, strLogTitle, (False))

                Exit Sub
            Else
                ' On success the run logs completion, followed by the same end entry.
                strLogText = "Done processing the function"
                strLogTitle = Me.IGPFunction_DisplayName
                LogFile.ET_WriteLogEntry(strLogText, strLogTitle, True)
                strLogText = "End of Logging"
                strLogTitle = "_666"
                LogFile.ET_WriteLogEntry(strLogText, strLogTitle, (False))


            End If

        Catch
            ' Any exception from reading parameters, deleting the output or running the analysis
            ' is reported as an error that includes Err.Description.
            message.AddError(2, Me.IGPFunction_DisplayName & " function had a Problem: " & Err.Description)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Shared factory that returns a new instance, each with its own cached parameter list and
    ''' scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVisibilityPolygonZTIN()
    End Function
End Class
End Namespace
