' Implements a geoprocessing tool that computes focal statistics over an input raster and writes
' the result to a new raster dataset. ParameterInfo declares five parameters in a fixed order, and
' both Validate and Execute read them by position, so that order ties the three members together.
' Validate reads the input raster's extent and spatial reference and copies them into the output
' parameter's data element; it also warns when the neighborhood size will be adjusted. Execute
' opens the input, handles an existing output, reads the text and size parameters and applies the
' same size adjustment. It then runs the gating checks, calls the focal routine and builds
' pyramids on the result. The cached parameter template, the GPUtilities instance and the
' pInputRasterBandVariable scratch field are shared across these calls.
Option Strict Off
Option Explicit On 

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace FenlaNia
#Region " IXLABEXFocalStatistics "

''' <summary>
''' The geoprocessing framework drives this class through IGPFunction: it reads ParameterInfo, calls
''' Validate as values change, and calls Execute with the same ordered parameter array.
''' IGPToolBackground reports whether the tool may run in the background.
''' </summary>
Public Class IXLABEXFocalStatistics
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region " Class Member Variables "

    ''' <summary>
    ''' Scratch holder for whichever parameter value was last unpacked. Validate and Execute both
    ''' overwrite it for each parameter they read, so its content only means something within the
    ''' current step of a single call. m_paramvalues below caches the parameter template that
    ''' Validate compares incoming values against.
    ''' </summary>
    Private pInputRasterBandVariable As IGPValue

    ' Member variables
    Private m_paramvalues As IArray
    Private m_gpUtilities As GPUtilities


#End Region

#Region "Constructor&Destructor"
    Public Sub New()
        ' Every call that opens, unpacks, packs, checks existence of or deletes a dataset goes
        ' through this one GPUtilities instance, so it must exist before Validate or Execute runs.
        m_gpUtilities = New GPUtilities
    End Sub
#End Region

#Region " IGPToolBackground "
    ' The IXLABEXFocalStatistics will run in the background
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The answer comes from a shared helper, and the setter ignores what it is given, so a
            ' caller cannot change it.
            CanRunInBackground = ArcGisHelpers.ETG_CanRunInBackground()

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

#End Region

#Region " IGPFunction "

    ' Return the display name of the tool
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            DisplayName = m_LocalizationManager.GetString("IXLABEXFocalStatistics_3") 'Create ETGeoWizards Focal Statistics Raster Layer
        End Get
    End Property

    ' Return the full name of the tool
    Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The index passed to the factory selects the name object returned for this tool.
            Return NameFactory.ETG_GetFunctionName(72)
        End Get
    End Property

    ' Return the context sensitive help index.
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            HelpContext = 870
        End Get
    End Property


    ' Return the help filename
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Plain concatenation: no separator is inserted between the application directory and
            ' the looked-up file name.
            Return MyServicesModule.Application.Info.DirectoryPath & m_LocalizationManager.GetString("ETGeoWizards.chm")
        End Get
    End Property

    ' Return the metadata file name
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            MetadataFile = m_LocalizationManager.GetString("da.ETGeoWizards.R10.en.xml") 'not used by AE
        End Get
    End Property

    ' Return the tool name
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Name = m_LocalizationManager.GetString("IXLABEXFocalStatistics") ' not used by AE
        End Get
    End Property

    ' Return the custom dialog
    Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    ' Return custom display information
    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    ' Determine if the tool is licensed to execute
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is delegated entirely to the shared lookup, so the framework's check gives the
        ' same answer as that helper.
        IsLicensed = LookupTables2.ETG_IsLicensed()

    End Function

    ' Get the parameter information
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' Parameters are added in the order input raster (0), output raster (1),
                ' neighborhood (2), statistics type (3) and size (4). Validate's Select Case and
                ' Execute's Element(n) calls depend on exactly these positions, so inserting or
                ' reordering a parameter means updating both.
                Dim paramvars As IArray = New ESRI.ArcGIS.esriSystem.Array


                'input raster dataset
                Dim param1 As IGPParameterEdit = New GPParameter
                param1.DataType = New DERasterDatasetType
                param1.DataType = New GPRasterLayerType
                param1.Value = New DERasterDataset
                param1.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param1.DisplayName = m_LocalizationManager.GetString("input_raster_dataset") 'Input Raster Dataset
                param1.Enabled = True
                param1.Name = "InputRasterBand" 'do not localize, which ever used here has to be very consistent.
                param1.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                ' Index 0 is the only input raster. Validate's case 0 reads its extent and spatial
                ' reference from this parameter.
                paramvars.Add(param1)

                'output raster layer
                Dim param2 As IGPParameterEdit = New GPParameter
                param2.DataType = New DERasterDatasetType
                param2.Value = New DERasterDataset
                param2.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput

                param2.DisplayName = m_LocalizationManager.GetString("IXLABEXFocalStatistics_8") 'Output Raster
                param2.Enabled = True
                param2.Name = "OutputRasterDataset" 'do not localize, which ever used here has to be very consistent.
                param2.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                ' Index 1 is the output. Validate rewrites its value from the input's extent, so
                ' it must come after index 0 in the array.
                paramvars.Add(param2)

                Dim param3 As IGPParameterEdit = New GPParameter
                param3.DataType = New GPStringType
                param3.Value = New GPString
                param3.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param3.DisplayName = m_LocalizationManager.GetString("IXLABEXFocalStatistics_5") 'Neighborhood
                param3.Enabled = True
                param3.Name = "Neighborhood" '' not used for AE, changes with userselected one each time.
                param3.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                'Add required domain
                Dim CodedValueDomain13 As IGPCodedValueDomain = New GPCodedValueDomain
                ' Each code uses the same localized text as both name and value. The string
                ' Execute later passes to the focal routine is therefore the localized display
                ' text, not a fixed keyword.
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_9"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_9")) 'Circle
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_10"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_10")) 'Annulus
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_11"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_11")) 'Wedge
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_12"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_12")) 'Irregular
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_13"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_13")) 'All
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_14"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_14")) 'Lower Left
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_15"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_15")) 'Lower Right
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_16"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_16")) 'Left
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_18"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_18")) 'Upper Left
                CodedValueDomain13.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_19"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_19")) 'Upper Right
                param3.Domain = CodedValueDomain13
                paramvars.Add(param3)

                Dim param4 As IGPParameterEdit = New GPParameter
                param4.DataType = New GPStringType
                param4.Value = New GPString
                param4.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param4.DisplayName = m_LocalizationManager.GetString("IXLABEXFocalStatistics_20") 'Statistics Types"
                param4.Enabled = True
                param4.Name = "FocalStatisticsType" ''do not localize 
                param4.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                'Add required domain
                Dim CodedValueDomain16 As IGPCodedValueDomain = New GPCodedValueDomain
                ' Only these two statistic choices are offered. The framework's domain check keeps
                ' any other text from reaching Execute.
                CodedValueDomain16.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_21"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_21")) 'Majority
                CodedValueDomain16.AddStringCode(m_LocalizationManager.GetString("IXLABEXFocalStatistics_24"), m_LocalizationManager.GetString("IXLABEXFocalStatistics_24")) 'Maximum
                param4.Domain = CodedValueDomain16
                paramvars.Add(param4)

                Dim param5 As IGPParameterEdit = New GPParameter
                ' This long value is treated as a neighborhood size: Validate warns about it and
                ' Execute forces it to an odd number of at least 3.
                param5.DataType = New GPLongType
                param5.Value = New GPLong
                param5.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param5.DisplayName = m_LocalizationManager.GetString("IXLABEXFocalStatistics_4") 'Annulus Radius Ratio
                param5.Enabled = True
                param5.Name = "AnnulusRadiusRatio" '' do not localize
                param5.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                paramvars.Add(param5)


                Return paramvars
            Catch

                ' On any failure the property yields Nothing. Validate would then fail on
                ' m_paramvalues.Count, and its own Catch would report the error.
                Return Nothing
            End Try
        End Get
    End Property

    ' Validate the parameter values
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim msgs As IGPMessages = New GPMessages
        Dim pEnvelope As IEnvelope = Nothing
        Dim pSpatRef As ISpatialReference = Nothing
        Try


            ' The template is built once on first use.
            If m_paramvalues Is Nothing Then m_paramvalues = ParameterInfo
            ' InternalValidate checks the incoming values against the template and, when
            ' updateValues is true, updates them. The returned message list is indexed like the
            ' parameters, which is why the loop below can call ReplaceError and ReplaceWarning
            ' with i.
            msgs = m_gpUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            Dim i As Integer


            ' The loop visits parameters in index order. Case 0 sets pEnvelope and pSpatRef before
            ' case 1 uses them. If the input is empty or its case is skipped, both stay Nothing
            ' and the output element is given no extent.
            For i = 0 To m_paramvalues.Count - 1


                'If there is an empty required parameter, create an empty value for the output
                'for in place updating (required for AE and/or GPserver).
                Dim param As IGPParameter = DirectCast(m_paramvalues.Element(i), IGPParameter)
                ' Index i of the incoming values lines up with index i of the template. The unpack
                ' resolves a value held in a variable so the type and text checks below see the
                ' real value.
                Dim paramvar As IGPParameter = DirectCast(paramvalues.Element(i), IGPParameter)
                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(paramvar)
                Dim msg As IGPMessage = msgs.GetMessage(i)

                Dim pInputFeatureClass As IFeatureClass = Nothing

                ' Unset parameters produce no messages here. Required-value errors are left to
                ' InternalValidate.
                If pInputRasterBandVariable.IsEmpty() Then Continue For

                Select Case i
                    Case 0  ' Input raster band
                        Dim strFCName As String

                        strFCName = pInputRasterBandVariable.GetAsText()
                        If m_gpUtilities.Exists(pInputRasterBandVariable) = True Then
                            Dim Raster As IRaster = Nothing
                            ' The data type name is compared with localized type names. A type
                            ' matching neither case leaves Raster as Nothing, so reading its
                            ' Extent throws and the Catch turns that into a validation error.
                            Select Case pInputRasterBandVariable.DataType.Name

                                Case m_LocalizationManager.GetString("IXLABEXCurvature_35") 'Raster Layer

                                    Dim lRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer
                                    lRasterLayer = m_gpUtilities.OpenDataset(pInputRasterBandVariable)
                                    Raster = RasterOperations.ETG_OpenRasterFromLayer(lRasterLayer)
                                Case m_LocalizationManager.GetString("IXLABEXCurvature_36") 'Raster Dataset
                                    Dim pRasterDataset As IRasterDataset2
                                    pRasterDataset = m_gpUtilities.OpenDataset(pInputRasterBandVariable)
                                    Raster = pRasterDataset.CreateFullRaster
                            End Select
                            Dim pDataset As IGeoDataset = Raster
                            pEnvelope = pDataset.Extent
                            pSpatRef = pDataset.SpatialReference

                            Dim PixelType As String
                            Dim PixelTypeI As Short
                            ' The helper returns a text form, and the numeric code in PixelTypeI
                            ' is what the next test uses.
                            PixelType = RasterOperations.ETG_GetPixelType(Raster, PixelTypeI)

                            ' Any pixel type code above 4 is rejected, except 99. For example,
                            ' code 3 passes, code 5 is an error and code 99 passes.
                            If (PixelTypeI > 4) And (PixelTypeI <> 99) Then
                                msgs.ReplaceError(i, 2, param.Name & m_LocalizationManager.GetString("IXLABEXFocalStatistics_49")) 'invalid band
                            End If
                        Else
                            ' When the input does not exist yet, as for an output of an earlier
                            ' model step, the extent and spatial reference come from its data
                            ' element description instead of an opened raster.
                            Dim pInputImageInfo As IDEGeoDataset = pInputRasterBandVariable
                            pEnvelope = pInputImageInfo.Extent
                            pSpatRef = pInputImageInfo.SpatialReference
                        End If

                    Case 1
                        Dim newName As String = String.Empty
                        Dim newPath As String = String.Empty
                        Dim nameExtension As String = String.Empty
                        Dim gridFlag As Boolean = False


                        Dim rasfilename As String = pInputRasterBandVariable.GetAsText

                        Dim checkextension As Boolean = True
                        ' The helper splits the output name into name, path and extension parts,
                        ' sets gridFlag, and may update checkextension. It returns either the
                        ' localized text compared on the next line or a message describing the
                        ' problem.
                        Dim validname As String = TempRasterManager.ETG_IsValidRasterName(rasfilename, newName, newPath, nameExtension, gridFlag, checkextension)
                        ' The output is accepted when the check returns the expected localized
                        ' text, or when it is flagged as a grid with checkextension still true.
                        ' Otherwise a non-grid name reports the returned text, and a grid name
                        ' reports a fixed message.
                        If validname = m_LocalizationManager.GetString("IXLABEXCurvature_96") Or (gridFlag = True And checkextension = True) Then
                            Dim cloneSource As IClone = pInputRasterBandVariable
                            ' Cloning the output's data element, rather than editing it in place,
                            ' lets the modified copy be packed back into the parameter as a new
                            ' value.
                            Dim env As IDEGeoDataset = cloneSource.Clone()
                            env.Extent = pEnvelope
                            env.SpatialReference = pSpatRef
                            Dim derasds As IDERasterDataset = env
                            ' The output is described as single-band, with the input's extent and
                            ' spatial reference, so later model steps see that schema before
                            ' Execute runs.
                            derasds.BandCount = 1
                            Dim outputde As IDataElement = derasds
                            Dim outgpvalue As IGPValue = outputde
                            m_gpUtilities.PackGPValue(outgpvalue, paramvar)

                        ElseIf gridFlag = False Then
                            msgs.ReplaceError(i, 2, param.DisplayName & validname)
                            ' Exit For ends the loop, so the remaining parameters get no further
                            ' checks once the output name is rejected.
                            Exit For
                        Else
                            msgs.ReplaceError(i, 2, param.DisplayName & m_LocalizationManager.GetString("IXLABEXCurvature_97"))
                            Exit For
                        End If
                    Case 4
                        ' The text is converted to Short, and text out of Short range throws into
                        ' the Catch. Traces: 4 is even, becomes 5 and raises a warning; 1 becomes
                        ' 3 and raises a warning; 0 becomes 1, then 3; 7 is unchanged and raises
                        ' no warning.
                        Dim neighbor As Short = Int(CShort(pInputRasterBandVariable.GetAsText()))
                        Dim ischanged As Boolean = False
                        If neighbor Mod 2 = 0 Then
                            neighbor += 1
                            ischanged = True
                        End If

                        Select Case neighbor
                            Case 1
                                neighbor = 3
                                ischanged = True
                        End Select

                        If ischanged = True Then
                            ' Only a warning is issued; the parameter value itself is not
                            ' rewritten. Execute repeats the same adjustment when it runs.
                            msgs.ReplaceWarning(i, m_LocalizationManager.GetString("IXLABEXFocalStatistics_50") & neighbor & _
                                                   m_LocalizationManager.GetString("IXLABEXFocalStatistics_51"))
                        End If


                End Select

            Next i

            Return msgs
        Catch
            ' Any exception inside validation, such as a failed open or conversion, becomes one
            ' error message holding Err.Description, and the collected messages are still
            ' returned.
            msgs.AddError(2, m_LocalizationManager.GetString("IXLABEXFocalStatistics_30") & Err.Description & m_LocalizationManager.GetString("IXLABEXFocalStatistics_31"))
            Return msgs
        End Try
    End Function

    ' Execute the tool
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim DEMRasLayer As ESRI.ArcGIS.Carto.IRasterLayer = Nothing
        Dim DEMraster As IRasterDataset2 = Nothing
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim m_paramvalues As IArray = paramvalues
            ' Shared tool setup runs before any parameter is read.
            ArcGisHelpers.ETG_InitializeTool()

            Dim paramvar As IGPParameter
            Dim pVariable As IGPVariable

            ' Each parameter follows the same pattern: take Element(n).Value and, if it is a
            ' variable, unpack it to get the actual value before reading it.
            paramvar = m_paramvalues.Element(0)
            pInputRasterBandVariable = paramvar.Value
            If TypeOf pInputRasterBandVariable Is IGPVariable Then
                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(pInputRasterBandVariable)  '
            End If
            Select Case pInputRasterBandVariable.DataType.Name

                Case m_LocalizationManager.GetString("IXLABEXCurvature_35") 'Raster Layer

                    DEMRasLayer = m_gpUtilities.OpenDataset(pInputRasterBandVariable)
                    ' A layer input is resolved to its underlying raster dataset, so both cases
                    ' leave DEMraster as an IRasterDataset2 for the focal call.
                    DEMraster = RasterOperations.ETG_RasterDatasetFromLayer(DEMRasLayer)

                Case m_LocalizationManager.GetString("IXLABEXCurvature_36") 'Raster Dataset
                    DEMraster = m_gpUtilities.OpenDataset(pInputRasterBandVariable)


                Case Else
                    ' Inputs that are neither the localized layer type nor the dataset type stop
                    ' the run with an error before any output is touched.
                    message.AddError(2, paramvar.Name & m_LocalizationManager.GetString("IXLABEXFocalStatistics_34"))
                    Exit Sub
            End Select

            paramvar = m_paramvalues.Element(1)
            pInputRasterBandVariable = paramvar.Value
            pVariable = TryCast(pInputRasterBandVariable, IGPVariable)
            If pVariable IsNot Nothing Then

                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(pInputRasterBandVariable)
            End If
            Dim outraster As String

            outraster = pInputRasterBandVariable.GetAsText()

            Dim geoprocessorSettings As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted only when the environment allows overwriting.
            ' Otherwise the run stops with an error and nothing is computed.
            If (m_gpUtilities.Exists(pInputRasterBandVariable) = True) Then
                If geoprocessorSettings.OverwriteOutput Then
                    message.AddWarning(outraster & m_LocalizationManager.GetString("_With_overwrite")) 'overwriting
                    m_gpUtilities.Delete(pInputRasterBandVariable)
                Else
                    message.AddError(2, outraster & m_LocalizationManager.GetString("_With_overwrite2")) 'already exists. Use overwrite option.
                    Return
                End If
            End If

            paramvar = m_paramvalues.Element(2)
            pInputRasterBandVariable = paramvar.Value
            pVariable = TryCast(pInputRasterBandVariable, IGPVariable)
            If pVariable IsNot Nothing Then
                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(pInputRasterBandVariable)  '

            End If

            Dim Neighborhood As String = pInputRasterBandVariable.GetAsText()

            paramvar = m_paramvalues.Element(3)
            pInputRasterBandVariable = paramvar.Value
            pVariable = TryCast(pInputRasterBandVariable, IGPVariable)
            If pVariable IsNot Nothing Then
                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(pInputRasterBandVariable)  '

            End If

            Dim Statistics As String = pInputRasterBandVariable.GetAsText()
            Dim tmpShort As Short
            paramvar = m_paramvalues.Element(4)
            pInputRasterBandVariable = paramvar.Value
            pVariable = TryCast(pInputRasterBandVariable, IGPVariable)
            If pVariable IsNot Nothing Then
                pInputRasterBandVariable = m_gpUtilities.UnpackGPValue(pInputRasterBandVariable)  '

            End If
            ' This is the same normalization Validate warns about: an even size becomes the next
            ' odd number, and 1 becomes 3. For example, 6 becomes 7 and 2 becomes 3. The size
            ' passed on is therefore always odd and at least 3.
            tmpShort = Int(CShort(pInputRasterBandVariable.GetAsText()))

            If tmpShort Mod 2 = 0 Then
                tmpShort += 1
            End If

            Select Case tmpShort
                Case 1
                    tmpShort = 3
            End Select

            Dim x As Boolean
            ' When the weighted sum of these three table entries is not 10, a runtime message is
            ' written and the sub exits without producing output or adding an error message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                x = ArcGisHelpers.ETG_WriteRuntimeMessage(m_LocalizationManager.GetString("ETS_RuntimeMessage"))
                Exit Sub
            End If

            ' A failed license check also exits after a runtime message, again without an error in
            ' the message list.
            If LookupTables2.ETG_IsSALicensed(LookupTables2.ETG_GetSALicenseCode()) = False Then
                ArcGisHelpers.ETG_WriteRuntimeMessage(m_LocalizationManager.GetString("ETS_RuntimeMessage"))
                Exit Sub
            End If
            Dim resultraster As String
            resultraster = m_LocalizationManager.GetString("IXLABEXFocalStatistics_52") 'RasterLayer
            Dim desc As String = DisplayName
            LogFile.ET_WriteLogEntry(m_LocalizationManager.GetString("IXLABEXFocalStatistics_56"), desc, True) 'start executing GPOperation

            ' resultraster starts as localized text and is passed to the focal routine. If the
            ' routine returns Nothing, resultraster is appended to the error and log messages.
            Dim outraster2Band As IRasterDataset2 = ModuleFlags.ETG_FocalStatistic(DEMraster, outraster, Neighborhood, Statistics, tmpShort, resultraster)
            If outraster2Band Is Nothing Then
                ' The failure path adds an error, writes a log entry and the end marker, and
                ' returns without building pyramids.
                message.AddError(2, m_LocalizationManager.GetString("IXLABEXFocalStatistics_17") & DisplayName & resultraster)
                desc = ArcGisHelpers.ET_GetVerString() & m_LocalizationManager.GetString("IXLABEXFocalStatistics_57") & resultraster
                LogFile.ET_WriteLogEntry(desc, DisplayName, True)
                desc = m_LocalizationManager.GetString("ETS_END")
                LogFile.ET_WriteLogEntry(desc, m_LocalizationManager.GetString("ETS_END_Caption"), False)
                Return
            End If
            Dim rasp2 As IRasterPyramid2
            Dim rasp As IRasterPyramid

            ' The first two characters of the version string are compared with a localized value
            ' to choose between the two pyramid interfaces. In both branches pyramids are built
            ' only when they are not already present.
            If (Left(ArcGisHelpers.ETG_GetArcGISVersion(), 2) = m_LocalizationManager.GetString("IXLABEXCreateSkatePark_80")) Then
                rasp2 = outraster2Band
                If rasp2.Present = False Then
                    rasp2.Create()
                End If
            Else
                rasp = outraster2Band
                If rasp.Present = False Then
                    rasp.Create()
                End If
            End If
            ' Success is logged only after the pyramid step, so an exception while creating
            ' pyramids skips these entries and goes to the Catch.
            desc = m_LocalizationManager.GetString("_complete_successfully")
            LogFile.ET_WriteLogEntry(desc, DisplayName, True)
            desc = m_LocalizationManager.GetString("ETS_END")
            LogFile.ET_WriteLogEntry(desc, m_LocalizationManager.GetString("ETS_END_Caption"), False)

        Catch
            ' Any exception during execution becomes one error combining the display name, a
            ' localized separator text and Err.Description. Nothing else is logged on this path.
            message.AddError(2, DisplayName & m_LocalizationManager.GetString("IXLABEXCreateSkatePark_36") & Err.Description)
        End Try

    End Sub

#End Region

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Each call returns a fresh instance, so the cached template and scratch field are not
        ' shared between instances.
        Return New IXLABEXFocalStatistics()
    End Function
End Class

#End Region


End Namespace
