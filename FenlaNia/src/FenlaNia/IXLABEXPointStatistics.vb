' Implements a geoprocessing tool that hands point features, a raster surface, a statistic method,
' a sample distance and a field prefix to ETX_CreatePointStatistics, which produces an output
' point feature class. ParameterInfo defines six parameters in a fixed order (points, surface,
' output, method, sample distance, prefix), and both Validate and Execute read them by those
' indexes. Validate runs while values are edited: it checks the inputs, normalizes the sample
' distance, and builds the output schema by cloning the input point fields and appending prefixed
' statistic fields. Execute unpacks each value, handles an existing output, applies a rights check
' and then calls the creator. The prefix passes between Validate passes through a class field.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Registers with the geoprocessing framework through IGPFunction. IGPToolBackground lets the
''' framework ask whether the tool may run in the background.
''' </summary>
Public Class IXLABEXPointStatistics
	Implements IGPFunction, IGPToolBackground

#Region "Class wide memebers and constructors"

    'member access variables
    Private m_TmpParameterVals As IGPValue
    ''' <summary>
    ''' Parameter definitions built by the first Validate call and reused by later calls. Execute
    ''' declares a local of the same name and leaves this field alone.
    ''' </summary>
    Private m_pIParameters As IArray 'local collection for parameters

    ' Member objects.
    Private m_gpUtilities As GPUtilities
    ''' <summary>
    ''' Written at index 5 during Validate and read when index 2 builds output field names. Index 2
    ''' is visited before index 5 in the loop, so the schema uses the prefix stored by the previous
    ''' Validate pass.
    ''' </summary>
    Private m_strPreFix As String = String.Empty                  ' Statistic field name prefix

    Public Sub New()
        ' All unpacking, existence checks, dataset opening and deletion in this class go through
        ' this helper.
        m_gpUtilities = New GPUtilities
    End Sub

#End Region

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter below ignores its value, so the answer always comes from
            ' ArcGisHelpers.IsUsingBackground at the moment it is read.
            Return ArcGisHelpers.IsUsingBackground()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

#Region "IGPFunction Members"
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Point Statistics"
        End Get
    End Property
    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return GetFullName(73)
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 860
        End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help file is expected beside the running application, with the name joined to
            ' the directory path by a backslash.
            Return MyServicesModule.Application.Info.DirectoryPath & "\" & "FenlaNiaHelp.chm"
        End Get
    End Property
    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "tool_pointstatistics.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            'return the command name i.e. what you would type when calling the tool from the cmd window
            Return "PointStatistics_ETS"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' License availability is delegated to LicenseAvail each time the framework asks.
        Return LicenseAvail()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' Builds a new array on every read. The order of the Add calls fixes indexes 0 to 5,
            ' which Validate and Execute use, so inserting a parameter shifts every later index.
            ' Any exception returns Nothing rather than a partial list.
            Try
                Dim allParams As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim gpParamTemp As IGPParameterEdit
                Dim featIn As IGPFeatureClassDomain

                'pt feat class 0
                gpParamTemp = New GPParameter
                featIn = New GPFeatureClassDomain

                ' The domain accepts only point geometry, so the framework itself rejects layers
                ' of any other shape type.
                featIn.AddType(esriGeometryType.esriGeometryPoint)

                gpParamTemp.DataType = New GPFeatureLayerType
                gpParamTemp.Domain = featIn
                gpParamTemp.Value = New GPFeatureLayer
                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParamTemp.DisplayName = "in_point_features"
                gpParamTemp.Name = "in_point_features"
                gpParamTemp.Enabled = True
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                allParams.Add(gpParamTemp)

                'PARAMETER NAME:	in_surface
                'DATA TYPE:	Raster Layer

                gpParamTemp = New GPParameter
                gpParamTemp.DataType = New DERasterDatasetType()
                ' This assignment replaces the DERasterDatasetType set just above, so the
                ' parameter is typed as a raster layer while its initial value is a
                ' DERasterDataset. Validate and Execute branch on both type names.
                gpParamTemp.DataType = New GPRasterLayerType
                gpParamTemp.Value = New DERasterDataset
                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParamTemp.DisplayName = "in_surface"
                gpParamTemp.Enabled = True
                gpParamTemp.Name = "in_surface"
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                allParams.Add(gpParamTemp)


                ' dest point feat class 2
                gpParamTemp = New GPParameter
                gpParamTemp.DataType = New DEFeatureClassType
                gpParamTemp.Value = New DEFeatureClass
                ' The output is a new feature class, and Validate fills in its field list before
                ' execution.
                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                gpParamTemp.DisplayName = "out_feature_class"
                gpParamTemp.Enabled = True
                gpParamTemp.Name = "out_feature_class"
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                allParams.Add(gpParamTemp)

                '3 Statistic method	DEFAULT: Mean
                '	DATA TYPE:	String
                gpParamTemp = New GPParameter
                gpParamTemp.DataType = New GPStringType
                gpParamTemp.Value = New GPString

                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParamTemp.DisplayName = "ET_GPMETHOD"
                gpParamTemp.Enabled = True
                gpParamTemp.Name = "ET_GPMETHOD"
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The coded domain limits the method to Mean or Median. Execute passes the chosen
                ' text unchanged to ETX_CreatePointStatistics.
                Dim vMethod As IGPCodedValueDomain = New GPCodedValueDomain
                vMethod.AddStringCode("Mean", "Mean")
                vMethod.AddStringCode("Median", "Median")
                gpParamTemp.Domain = vMethod
                allParams.Add(gpParamTemp)

                gpParamTemp = New GPParameter

                ' Held as a long in the dialog, but Validate and Execute narrow it to Int16.
                gpParamTemp.DataType = New GPLongType
                gpParamTemp.Value = New GPLong
                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParamTemp.DisplayName = "Sample Distance"
                gpParamTemp.Enabled = True
                gpParamTemp.Name = "Sample_Dist"
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                allParams.Add(gpParamTemp)

                '5	Statistic Field Name Prefix
                '	DATA TYPE:	String
                '	DETAILS:	This optional prefix is used to avoid duplicate field names.  Only the first three letters are used.
                gpParamTemp = New GPParameter
                gpParamTemp.DataType = New GPStringType
                gpParamTemp.Value = New GPString
                gpParamTemp.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                gpParamTemp.DisplayName = "ET_Prefix"
                gpParamTemp.Enabled = True
                gpParamTemp.Name = "ET_Prefix"
                ' This is the only optional parameter, and an empty value leaves the prefix empty.
                gpParamTemp.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                allParams.Add(gpParamTemp)

                Return allParams
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The framework calls this whenever values change and before execution. InternalValidate's
    ''' checks come first. Each value is then checked by index, and any problem replaces the message
    ''' at that index so it shows beside the matching parameter.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim intPntFC As IFeatureClass = Nothing               ' points feature class
        Dim IDEGeoDS As IDEGeoDataset                         ' Interface containing the extent of the data layer
        Dim DatasetIn As IDataset = Nothing                   ' Raster dataset
        Dim EnvelopeIn As IEnvelope = Nothing                 ' extent of the data layer
        Dim outputSpatialRef As ISpatialReference = Nothing   ' Spatial reference of the output raster

        Dim aMessage As IGPMessage
        Dim msgs As IGPMessages = New GPMessages

        Dim gpParam As IGPParameter
        Dim gpParamValue As IGPParameter
        Dim aField As IFieldEdit

        Dim rasterDsCustom As IRasterDataset2 = Nothing    ' Rasterdataset
        Dim rasterLayer As IRasterLayer = Nothing
        Dim rasterSurf As IRaster = Nothing              ' Rasterdataset from IRasterLayer
        Dim strPixelType As String
        Dim eResult As Int16
        Dim iParam As Integer

        Try
            ' Definitions are built once per tool instance and reused for every later validation.
            If m_pIParameters Is Nothing Then
                m_pIParameters = Me.ParameterInfo
            End If

            msgs = m_gpUtilities.InternalValidate(m_pIParameters, paramvalues, updateValues, True, envMgr)

            ' Check each parameter value
            For iParam = 0 To m_pIParameters.Count - 1
                ' Definitions and values are paired by index. The loop length comes from the
                ' definitions, so paramvalues must hold at least six elements.
                gpParam = CType(m_pIParameters.Element(iParam), IGPParameter)
                gpParamValue = CType(paramvalues.Element(iParam), IGPParameter)

                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(gpParamValue)
                aMessage = msgs.GetMessage(iParam)
                ' Cleared before index 5 is read, so an emptied prefix parameter does not keep the
                ' last non-empty prefix.
                If iParam = 5 Then m_strPreFix = String.Empty

                ' If empty input is OK, then check data type
                If (m_TmpParameterVals.IsEmpty() = False) Then
                    ' 0 is the point feature class
                    If iParam = 0 Then
                        ' Check to see that the workspace/source layer is valid and exists
                        If m_gpUtilities.Exists(m_TmpParameterVals) = True Then
                            ' Get the full path to the layer including the workspace path
                            Dim Name As String
                            Name = m_TmpParameterVals.GetAsText()
                            ' VB does not escape backslashes, so this looks for a literal double
                            ' backslash as in a network path. The shortened name is written back
                            ' into the value.
                            If Name.Contains("\\") Then ' Network path shortcut
                                Name = ETShortFileName(Name)
                                m_TmpParameterVals.SetAsText(Name)
                            End If
                            ' Must be an observation point feature layer
                            m_gpUtilities.DecodeFeatureLayer(m_TmpParameterVals, intPntFC, Nothing)
                        End If
                    ElseIf iParam = 1 Then ' in surface
                        ' Get the full path to the layer including the workspace path
                        Dim Name As String
                        Name = m_TmpParameterVals.GetAsText()
                        ' Check to see that the workspace/source layer is valid and exists
                        If m_gpUtilities.Exists(m_TmpParameterVals) = True Then
                            If Name.Contains("\\") Then ' Network path shortcut
                                Name = ETShortFileName(Name)
                                Dim tmpMesg As IGPMessage = m_TmpParameterVals.SetAsText(Name)
                            End If
                            ' A raster layer goes through ETG_OpenRasterFromLayer, and a dataset
                            ' path is opened directly and turned into a full raster. Either route
                            ' ends in rasterSurf for the pixel type check.
                            If m_TmpParameterVals.DataType.Name = "GPRasterLayerType" Then
                                rasterLayer = m_gpUtilities.OpenDataset(m_TmpParameterVals)               ' Stats Pred
                                rasterSurf = ETG_OpenRasterFromLayer(rasterLayer)               ' Stats Pred
                            ElseIf m_TmpParameterVals.DataType.Name = "DERasterDatasetType" Then               ' Raster
                                rasterDsCustom = CType(m_gpUtilities.OpenDataset(m_TmpParameterVals), IRasterDataset2)   ' Model 
                                rasterSurf = rasterDsCustom.CreateFullRaster()                                           ' Error Surf
                            End If

                            ' ETG_GetPixelType reports through eResult. The value 99 is the only
                            ' one treated as unsupported, and the error is attached to the surface
                            ' parameter.
                            strPixelType = ETG_GetPixelType(rasterSurf, eResult)
                            If eResult = 99 Then
                                msgs.ReplaceError(iParam, 2, gpParam.Name + " must be floating-point (TIFF) or Integer (IMG) raster layer, contact ET TalnoRo technical support.")
                            End If

                        Else ' Not an existing dataset, read its extent and spatial reference
                            IDEGeoDS = m_TmpParameterVals
                            EnvelopeIn = IDEGeoDS.Extent
                            outputSpatialRef = IDEGeoDS.SpatialReference
                        End If
                    ElseIf iParam = 2 Then ' 2 is the output
                        ' Stop adding an extension to the output name
                        Dim strName As String = m_TmpParameterVals.GetAsText
                        If strName.Contains("\\") Then ' Network path shortcut
                            strName = ETShortFileName(strName)
                        End If
                        ' make sure it is a valid name
                        Dim Parsed_Name As String = ParseName(strName)

                        ' ParseName's result selects the statistic branch below. An empty result
                        ' skips all schema building for the output.
                        If Parsed_Name <> String.Empty Then
                            Dim gpParam2 As IGPParameter
                            Dim tmpPntIn As IGPValue
                            Dim tmpDE As IDETable
                            Dim tmpDEPntFC As IDEFeatureClass
                            Dim tmpFields As IFieldsEdit
                            Dim newFields As IFieldsEdit

                            Dim tmpClone As IClone
                            Dim tmpGPValue2 As IGPValue
                            Dim newDEPntFC As IDEFeatureClass
                            Dim FieldIndex As Integer

                            ' The output schema starts from the input point fields, so if the
                            ' point parameter is still empty, the loop moves on without touching
                            ' the output value.
                            gpParam2 = paramvalues.Element(0)
                            tmpPntIn = m_gpUtilities.UnpackGPValue(gpParam2)
                            If tmpPntIn.IsEmpty Then Continue For
                            tmpDE = m_gpUtilities.DecodeDETable(tmpPntIn)
                            tmpDEPntFC = tmpDE
                            tmpFields = tmpDE.Fields
                            tmpClone = tmpFields
                            ' The field collection is cloned so that statistic fields can be added
                            ' without altering the input table's fields.
                            newFields = tmpClone.Clone
                            Dim pFields As IFields = Nothing
                            ' Only PERCENTILE and HISTOGRAM are accepted. Any other parsed name
                            ' reports an error, and Exit For ends the loop, so indexes 3 to 5 go
                            ' unchecked in this pass and the stored prefix is not refreshed.
                            Select Case Parsed_Name
                                Case "PERCENTILE"
                                    pFields = ETG_SetFieldsStats(newFields)

                                Case "HISTOGRAM"
                                    Dim IsGood As Boolean = True
                                    ' Check that we have a valid number of bins
                                    If ETG_ValidHistogram(strName, IsGood) = True Then
                                        If IsGood = False Then ' too many bins
                                            msgs.ReplaceError(iParam, 2, gpParam.DisplayName + " Histogram has too many bins, should be 25 or less")
                                            Exit For
                                        End If
                                    End If
                                    pFields = ETG_SetFieldsHistogram(newFields)

                                Case Else
                                    msgs.ReplaceError(iParam, 2, gpParam.DisplayName + " Unknown statistic:  Output feature not initialized.")
                                    Exit For
                            End Select

                            ' If a helper returns Nothing, the cloned fields stay in use
                            ' unchanged.
                            If Not pFields Is Nothing Then
                                newFields = pFields
                            End If

                            'Check to see how long the prefix string is, truncate it to 3 characters if it is larger 
                            If Len(m_strPreFix) > 3 Then
                                m_strPreFix = Left$(m_strPreFix, 3) + "_"
                            ElseIf Len(m_strPreFix) Then
                                m_strPreFix = m_strPreFix + "_"
                            End If

                            ' Each statistic field is added only when FindField returns -1, so a
                            ' name that already exists, from the input or from a helper, is never
                            ' duplicated. With prefix ab_ this looks for ab_CENTERROW.
                            FieldIndex = newFields.FindField(m_strPreFix + "CENTERROW")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "CENTERROW"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "NEIGHBRROW")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "NEIGHBRROW"
                                ' This is the only added field typed Integer; every other added
                                ' field is Double.
                                aField.Type = esriFieldType.esriFieldTypeInteger
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "CENTERCOL")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "CENTERCOL"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "NEIGHBRCOL")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "NEIGHBRCOL"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "NEIGHBCNT")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "NEIGHBCNT"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "VALID_PTS")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "VALID_PTS"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "SURF_X")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "SURF_X"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If


                            FieldIndex = newFields.FindField(m_strPreFix + "SURF_Y")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "SURF_Y"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "SURF_Z")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "SURF_Z"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "DEV_Z")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "DEV_Z"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "SMPL_DIST")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "SMPL_DIST"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            FieldIndex = newFields.FindField(m_strPreFix + "MAX_SRCH_ITERATIONS")
                            If (FieldIndex = -1) Then
                                aField = New FieldClass
                                aField.Name() = m_strPreFix + "MAX_SRCH_ITERATIONS"
                                aField.Type = esriFieldType.esriFieldTypeDouble
                                newFields.AddField(aField)
                            End If

                            ' The output value is cloned rather than edited in place. The clone
                            ' gets the input's shape type and the new field list, and is then
                            ' packed back into the output parameter so the expected schema is
                            ' visible before execution.
                            tmpClone = m_TmpParameterVals
                            tmpGPValue2 = tmpClone.Clone
                            newDEPntFC = tmpGPValue2
                            newDEPntFC.ShapeType = tmpDEPntFC.ShapeType
                            tmpDE = newDEPntFC
                            tmpDE.Fields = newFields
                            tmpGPValue2 = tmpDE

                            m_gpUtilities.PackGPValue(tmpGPValue2, gpParamValue)

                        End If
                    ElseIf iParam = 4 Then ' Sample distance
                        Dim sampleDist As Int16
                        Dim bIsEven As Boolean
                        ' Int truncates the text, and assigning to Int16 fails for values outside
                        ' its range. Non-numeric or oversized text therefore ends in the Catch as
                        ' a validation error.
                        sampleDist = Int(m_TmpParameterVals.GetAsText())
                        bIsEven = False
                        ' Even values are raised to the next odd number, and 1 becomes 3, so 3 is
                        ' the smallest size. For example, 4 gives 5, 0 gives 1 and then 3, and 7
                        ' is unchanged. The warning reports the adjusted value.
                        If (sampleDist Mod 2) = 0 Then
                            sampleDist = sampleDist + 1
                            bIsEven = True
                        End If
                        Select Case sampleDist
                            Case 1
                                sampleDist = 3
                                bIsEven = True
                        End Select
                        If bIsEven = True Then
                            msgs.ReplaceWarning(iParam, "Sample distance must be odd. Increased to " & sampleDist & ".")
                        End If
                    ElseIf iParam = 5 Then ' Prefix
                        ' Stored untruncated here; the three-character cut and the underscore are
                        ' applied when index 2 builds fields on a later pass.
                        m_strPreFix = m_TmpParameterVals.GetAsText
                        If Len(m_strPreFix) > 3 Then
                            msgs.ReplaceWarning(iParam, "Prefix is too long and will be truncated.")
                        End If
                    End If
                End If
            Next iParam
            Return msgs
        Catch
            ' Any exception adds one general error carrying the error description, alongside the
            ' messages already set for earlier indexes.
            msgs.AddError(2, "Validation error: " + Err.Description + ".")
            Return msgs

        End Try
    End Function

    ''' <summary>
    ''' Reads the six values by the same indexes ParameterInfo defines, and unpacks each one when it
    ''' arrives as a model variable. Every detected problem adds a message and ends the run.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim intPntFC As IFeatureClass = Nothing               ' points feature class
        Dim TinSurf As ITin = Nothing                         ' tin surface 

        Dim gpParam As IGPParameter                           ' parameters

        Dim pFClass As IFeatureClass                         ' output feature class
        Dim rasterLayer As IRasterLayer = Nothing
        Dim rasterDsCustom As IRasterDataset2 = Nothing              ' Rasterdataset

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_pIParameters As IArray = paramvalues
            Call GpInitialize()

            Dim pFeatClass As IFeatureClass = Nothing
            gpParam = m_pIParameters.Element(0)
            m_TmpParameterVals = gpParam.Value

            ' INPUT_IN_FEATURES
            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If
            ' The decoded point feature class in intPntFC is what ETX_CreatePointStatistics
            ' receives.
            m_gpUtilities.DecodeFeatureLayer(m_TmpParameterVals, intPntFC, Nothing)


            ' INPUT_IN_SDATA
            gpParam = m_pIParameters.Element(1)
            m_TmpParameterVals = gpParam.Value

            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If
            ' Unlike Validate, a layer is resolved to its raster dataset here, because the creator
            ' takes a dataset. Any other data type stops the run with an error.
            If m_TmpParameterVals.DataType.Name = "GPRasterLayerType" Then
                rasterLayer = m_gpUtilities.OpenDataset(m_TmpParameterVals)               ' Stats Pred
                rasterDsCustom = ETG_RasterDatasetFromLayer(rasterLayer)               ' Stats Pred
            ElseIf m_TmpParameterVals.DataType.Name = "DERasterDatasetType" Then               ' Raster
                rasterDsCustom = CType(m_gpUtilities.OpenDataset(m_TmpParameterVals), IRasterDataset2)   ' Model 
            Else
                message.AddError(2, gpParam.Name + " must be floating-point (TIFF) or Integer (IMG) raster layer, contact ET TalnoRo technical support.")
                Exit Sub
            End If

            ' OUTPUT_POINTS 2
            gpParam = m_pIParameters.Element(2)
            m_TmpParameterVals = gpParam.Value

            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If
            Dim strOutPnts As String = m_TmpParameterVals.GetAsText
            Dim pGeoProcessorSettings2 As IGeoProcessorSettings = envMgr

            ' An existing output is deleted only when the environment allows overwriting.
            ' Otherwise the run stops before any work is done.
            If (m_gpUtilities.Exists(m_TmpParameterVals) = True) Then
                If pGeoProcessorSettings2.OverwriteOutput = True Then
                    message.AddWarning(strOutPnts + " exists, these data will be overwritten.")
                    m_gpUtilities.Delete(m_TmpParameterVals)
                Else
                    message.AddError(2, strOutPnts + " exists, choose to overwrite output or enter a different file name.")
                    Exit Sub
                End If
            End If

            ' 3 statistic method
            gpParam = m_pIParameters.Element(3)
            m_TmpParameterVals = gpParam.Value

            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If

            Dim strStatistic As String = m_TmpParameterVals.GetAsText

            ' 4 sample distance
            gpParam = m_pIParameters.Element(4)
            m_TmpParameterVals = gpParam.Value

            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If

            ' Applies the same odd-size adjustment as Validate, but without a warning, so 2 and 1
            ' both become 3.
            Dim sampleDist As Int16 = Int(m_TmpParameterVals.GetAsText())
            If (sampleDist Mod 2) = 0 Then
                sampleDist = sampleDist + 1
            End If
            Select Case sampleDist
                Case 1
                    sampleDist = 3
            End Select

            'INPUT_STAT_FIELD_PREFIX
            gpParam = m_pIParameters.Element(5)
            m_TmpParameterVals = gpParam.Value

            If TypeOf m_TmpParameterVals Is IGPVariable Then
                m_TmpParameterVals = m_gpUtilities.UnpackGPValue(m_TmpParameterVals)
            End If

            ' Passed as entered, without the truncation and underscore that Validate applies when
            ' building the schema.
            Dim strPreFix As String = m_TmpParameterVals.GetAsText

            Dim bMsgShown As Boolean
            ' Rights check against values from LookupTables, then against the license information
            ' through MakeGo. Either failure shows a user message and returns without adding a
            ' geoprocessing error.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bMsgShown = SetUsrMsg("Tool did not execute because you do not have a valid right to use this product.")
                Exit Sub
            ElseIf Not MakeGo(GetLicenseInfo()) Then
                Call SetUsrMsg("Tool did not execute because you do not have a valid right to use this product.")
                Exit Sub
            End If

            Dim strMsg As String = String.Empty   ' message for output parameter
            ' The log entries bracket the run, so both failed and successful sessions end with an
            ' end-of-session line.
            Call ET_WriteLogEntry("Attempting to execute Point Statistics.", DisplayName, True)

            ' Statistics
            pFClass = ETX_CreatePointStatistics(intPntFC, rasterDsCustom, strOutPnts, strStatistic, sampleDist, strPreFix, strMsg)
            ' A Nothing result is the only failure signal from the creator, and strMsg carries its
            ' reason into the error message and the log.
            If (pFClass Is Nothing) Then
                message.AddError(2, "TIN failed to be created by " + DisplayName + strMsg)
                Call ET_WriteLogEntry(ET_GetVerString() + "Failed to create: " + strMsg, _
                                        DisplayName, True)
                Call ET_WriteLogEntry("<<< End of session", "GP Run", False)
                Exit Sub
            Else
                Call ET_WriteLogEntry("Point Statistics has been created.", DisplayName, True)
                Call ET_WriteLogEntry("<<< End of session", "GP Run", False)
            End If

        Catch
            ' Unexpected exceptions become a single error carrying the description, and no
            ' end-of-session log line is written on this path.
            message.AddError(2, DisplayName + " tool failed to execute: " + Err.Description)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Factory that returns a new instance, each with its own parameter cache and prefix state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPointStatistics()
    End Function
End Class
End Namespace
