' Defines a geoprocessing tool that takes a polygon feature layer and a TIN (either a dataset or a
' layer), plus an optional numeric field and a tolerance, and passes them to
' TinVolumeCalculator.ET_GP_CutFillEsriTin to produce an output feature class. ParameterInfo
' builds a five-parameter list, and Validate and Execute read that list purely by position, so
' indexes 0 to 4 must stay in the same order in all three places. Validate first runs the
' framework's internal validation. It then trims temporary-output text from paths, confirms the
' second input is a TIN, and builds the output schema from the first input's fields plus extra
' fields. Execute unpacks each parameter, handles an existing output, checks licensing, calls the
' calculator, and logs the start, completion or failure. The field m_value is scratch state that
' each step overwrites for every parameter in turn.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia

''' <summary>
''' Implementing IGPFunction lets the geoprocessing framework query this tool's names, parameters,
''' validation and execution, while IGPToolBackground reports whether it may run in the background.
''' </summary>
Public Class IXLABEXCutFillEsriTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Holds the unpacked value of whichever parameter is being handled at the moment; Validate and
    ''' Execute both overwrite it for each parameter, so it carries no meaning from one call to the
    ''' next.
    ''' </summary>
    Private m_value As IGPValue
    ''' <summary>
    ''' Parameter definitions are cached here on the first Validate call, so later validation passes
    ''' reuse them instead of rebuilding the array; Validate indexes this array in step with the
    ''' incoming paramvalues.
    ''' </summary>
    Private m_pParamInfo As IArray
    ''' <summary>
    ''' A single GPUtilities instance serves all the unpacking, decoding, existence checks, deletion
    ''' and packing of parameter values in this class.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities

#Region "IGPToolBackground Members"

    ''' <summary>
    ''' The setter discards its value, so the answer always comes from
    ''' ArcGisHelpers.bCanRunInBackground and the framework cannot change it.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.bCanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region

#Region "IGPFunction Members"

    ''' <summary>
    ''' Besides naming the tool in the user interface, this value seeds Method in Execute and
    ''' prefixes its log entries and error messages.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return ETGPCutFillEsriTin_DisplayName
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The value 45 is passed unchanged to NameFactory.GetFunctionName, and the name object
            ' it returns is what the framework uses to identify this tool.
            Return CType(NameFactory.GetFunctionName(45), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 130
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The application directory is joined straight to the constant with no separator
            ' added, so the constant itself must supply any path separator it needs.
            Return My.Application.Info.DirectoryPath & ETGPCutFillEsriTin_HelpFile
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return ETGPCutFillEsriTin_MetadataFile
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return ETGPCutFillEsriTin_Name
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to build its default dialog from
            ' ParameterInfo.
            Return Nothing
        End Get
    End Property

    Private Function [GetRenderer](ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied, so the framework draws outputs its usual way.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing depends entirely on LookupTables2.OpenLicense_ESRI_3D; when that returns False
        ' the framework treats the tool as unavailable.
        Return LookupTables2.OpenLicense_ESRI_3D()
    End Function

    ''' <summary>
    ''' Builds a fresh array on every call, in this fixed order: 0 polygon feature layer, 1 TIN, 2
    ''' output feature class, 3 optional numeric field tied to parameter 0, and 4 optional double
    ''' tolerance. Any exception during the build returns Nothing instead of a partial list.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim lpParameters As IArray

            Dim lpGPDEFeatureClassDomain As Geoprocessing.IGPFeatureClassDomain
            Dim lpGPParameter As IGPParameterEdit

            ' This UID is later set as parameter 4's ControlCLSID, which selects the dialog
            ' control used to pick the field.
            Dim UID As New ESRI.ArcGIS.esriSystem.UID

            Try

                UID.Value = ETGPCutFillEsriTin_GPFieldUID

                lpParameters = New esriSystem.Array
                lpGPParameter = New Geoprocessing.GPParameter

                ' The domain accepts only polygon geometry, so the first input is limited to
                ' polygon layers.
                lpGPDEFeatureClassDomain = New Geoprocessing.GPFeatureClassDomain
                lpGPDEFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)

                ' Parameter 1
                lpGPParameter.DataType = New GPFeatureLayerType
                lpGPParameter.Domain = lpGPDEFeatureClassDomain
                lpGPParameter.Value = New Geoprocessing.GPFeatureLayer
                lpGPParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                lpGPParameter.DisplayName = ETGPCutFillEsriTin_Surface1
                lpGPParameter.Name = ETGPCutFillEsriTin_Surface1_Name
                lpGPParameter.Enabled = True
                lpGPParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                lpParameters.Add(lpGPParameter)

                ' Parameter 2
                lpGPParameter = New Geoprocessing.GPParameter
                lpGPParameter.DataType = New ESRI.ArcGIS.DataSourcesFile.DETinTypeClass
                lpGPParameter.DataType = New GPTinLayerType
                lpGPParameter.Value = New ESRI.ArcGIS.DataSourcesFile.DETin
                lpGPParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                lpGPParameter.DisplayName = ETGPCutFillEsriTin_Surface2
                lpGPParameter.Enabled = True
                lpGPParameter.Name = ETGPCutFillEsriTin_Surface2_Name
                lpGPParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                lpParameters.Add(lpGPParameter)

                ' Parameter 3
                lpGPParameter = New Geoprocessing.GPParameter
                lpGPParameter.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassTypeClass
                lpGPParameter.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClassClass
                ' Because this is the output parameter, Validate packs a derived schema into it
                ' and Execute checks whether data already exists at its path.
                lpGPParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                lpGPParameter.DisplayName = ETGP_OutputFlowLines
                lpGPParameter.Enabled = True
                lpGPParameter.Name = ETGP_OutputFlowLines_Name
                lpGPParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                lpParameters.Add(lpGPParameter)

                ' Parameter 4
                lpGPParameter = New Geoprocessing.GPParameter
                lpGPParameter.DataType = New ESRI.ArcGIS.Geodatabase.FieldTypeClass
                ' The domain limits the choices to the four numeric field types listed below.
                Dim lpFieldDomain As ESRI.ArcGIS.Geoprocessing.IGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomainClass
                lpFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                lpFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                lpFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                lpFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                lpGPParameter.Domain = lpFieldDomain
                lpGPParameter.Value = New ESRI.ArcGIS.Geodatabase.Field
                lpGPParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                lpGPParameter.DisplayName = ETGPCutFillEsriTin_InFIeld
                lpGPParameter.Enabled = True
                ' The dependency on the first parameter's name makes the field list come from that
                ' polygon layer.
                lpGPParameter.AddDependency(ETGPCutFillEsriTin_Surface1_Name)
                lpGPParameter.Name = ETGPCutFillEsriTin_InFIeld_Name
                lpGPParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                lpGPParameter.ControlCLSID = UID

                lpParameters.Add(lpGPParameter)

                ' Parameter 5
                lpGPParameter = New Geoprocessing.GPParameter
                lpGPParameter.DataType = New GPDoubleType
                lpGPParameter.Value = New Geoprocessing.GPDouble
                lpGPParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                lpGPParameter.DisplayName = ETGPCutFillEsriTin_Tolerance
                lpGPParameter.Enabled = True
                lpGPParameter.Name = ETGPCutFillEsriTin_Tolerance_Name
                ' This parameter is optional; when it is left empty, Execute uses a tolerance of
                ' 0.
                lpGPParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                lpParameters.Add(lpGPParameter)

                Return lpParameters

            Catch
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns the framework's messages with the custom checks layered on top. Empty values are
    ''' skipped, the TIN parameter is type-checked, and the output parameter receives a schema
    ''' derived from the first input. Any exception becomes a single error message.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim Messages As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        Dim i As Integer

        Dim pInFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pMessage As ESRI.ArcGIS.Geodatabase.IGPMessage
        Dim pGPParamIn As IGPParameter
        Dim sTemp As String = String.Empty

        Try
            ' The parameter definitions are built lazily here and kept in m_pParamInfo for every
            ' later validation pass.
            If m_pParamInfo Is Nothing Then
                m_pParamInfo = ParameterInfo
            End If

            ' First call the utilities defined validate method.
            Messages = m_gpUtilities.InternalValidate(m_pParamInfo, paramvalues, updateValues, True, envMgr)

            ' now do the custom work

            For i = 0 To m_pParamInfo.Count - 1
                'get the parameter information
                Dim pParam As IGPParameter
                ' Definitions and values are walked in parallel by index, so paramvalues must hold
                ' at least as many elements as m_pParamInfo.
                pParam = m_pParamInfo.Element(i)
                pGPParamIn = paramvalues.Element(i)
                ' get the parameter value
                m_value = m_gpUtilities.UnpackGPValue(pGPParamIn)
                pMessage = Messages.GetMessage(i)

                ' Empty values get none of the custom checks below; only the messages from
                ' InternalValidate apply to them.
                If m_value.IsEmpty Then
                    Continue For
                End If

                If i = 0 Then
                    If m_gpUtilities.Exists(m_value) Then

                        Dim pVal As String

                        pVal = m_value.GetAsText
                        ' When the path contains the temporary-output marker, the trimmed text is
                        ' written back into the value, so later steps see the path without that
                        ' marker.
                        If pVal.Contains(ETTempOutputs) = True Then
                            pVal = WorkspaceTypeResolver.ET_TrimScratchInfo(pVal)
                            m_value.SetAsText(pVal)
                        End If

                        m_gpUtilities.DecodeFeatureLayer(m_value, pInFC, Nothing)

                    End If

                End If

                If i = 1 Then

                    If m_gpUtilities.Exists(m_value) Then

                        'if value is TIN dataset handle
                        Dim pVal As String
                        pVal = m_value.GetAsText
                        If pVal.Contains(ETTempOutputs) = True Then
                            pVal = WorkspaceTypeResolver.ET_TrimScratchInfo(pVal)
                            m_value.SetAsText(pVal)
                        End If

                        ' Only the TIN layer type and the TIN dataset type are accepted; any other
                        ' type replaces this parameter's message with error code 2.
                        Select Case m_value.DataType.Name
                            Case TinLayerName, TinDatasetName

                            Case Else
                                Messages.ReplaceError(i, 2, pParam.Name & ETGPErr_Invalid_TIN)
                        End Select

                    End If
                End If


                ' Index 2 is the output feature class, so the text examined here is the output's
                ' path.
                If i = 2 Then
                    'handle string elevation fields if they exist
                    Dim pVal As String
                    pVal = m_value.GetAsText
                    ' Unlike parameters 0 and 1, the trimmed text here is only used for parsing
                    ' and is not written back into m_value.
                    If pVal.Contains(ETTempOutputs) = True Then
                        pVal = WorkspaceTypeResolver.ET_TrimScratchInfo(pVal)
                    End If

                    'check if valid string
                    Dim lField As String
                    ' When the parser finds no field name in the text, the whole schema-building
                    ' block below is skipped.
                    lField = WorkspaceTypeResolver.ET_ParseFieldNameFromString(pVal)

                    If lField <> String.Empty Then

                        Dim pInputValue As IGPValue
                        Dim pGPParamIn2 As IGPParameter
                        Dim pIDETable As IDETable
                        Dim pInDEFC As IDEFeatureClass
                        Dim pOutDEFC As IDEFeatureClass
                        Dim pOutFields As IFields
                        Dim pNewDfsEdit As IFieldsEdit
                        Dim pClone As IClone

                        'This is to validate the elevation data for MIN/MAX Elevations
                        'set up to convert the featureclass to a gp featurelayer since TRI is
                        'set to required which in gp takes a feault dataset or a layer.
                        pGPParamIn2 = paramvalues.Element(0)
                        ' The output schema is derived from the first input's fields; if that
                        ' input is still empty, this parameter is skipped.
                        pInputValue = m_gpUtilities.UnpackGPValue(pGPParamIn2)
                        If pInputValue.IsEmpty Then Continue For
                        pIDETable = m_gpUtilities.DecodeDETable(pInputValue)
                        pInDEFC = pIDETable
                        pNewDfsEdit = pIDETable.Fields
                        pOutFields = pNewDfsEdit

                        ' The fields are cloned so that adding fields below changes only the copy,
                        ' not the input's own schema.
                        pClone = pOutFields
                        pNewDfsEdit = pClone.Clone
                        Dim pIFC As IFields = Nothing


                        ' The parsed name chooses the path: ETMeanField adds fields through the
                        ' required-double helper, and ETField goes through the value check below.
                        ' Any other name reports an error and leaves the loop, which stops
                        ' validation of the later parameters.
                        Select Case lField
                            Case ETMeanField

                                pIFC = WorkspaceTypeResolver.ET_GP_Field_Required_Double(pNewDfsEdit)

                            Case ETField

                                Dim pAnswer As Boolean = True
                                ' When ET_Val returns True, pAnswer decides between adding integer
                                ' fields and reporting an error. When ET_Val returns False, the
                                ' integer fields are added anyway.
                                If FieldConverter.ET_Val(pVal, pAnswer) = True Then
                                    If pAnswer = True Then

                                        pIFC = WorkspaceTypeResolver.ET_GP_Field_Required_Integer(pNewDfsEdit)
                                    Else
                                        Messages.ReplaceError(i, 2, pParam.DisplayName & ETGPErr_string)
                                        Exit For
                                    End If
                                Else

                                    pIFC = WorkspaceTypeResolver.ET_GP_Field_Required_Integer(pNewDfsEdit)

                                End If


                            Case Else
                                Messages.ReplaceError(i, 2, pParam.DisplayName & ETGPErr_string)
                                Exit For

                        End Select

                        'check if added fields exist in the table

                        'short circuit for existing inputTIN
                        If pIFC IsNot Nothing Then
                            pNewDfsEdit = pIFC
                        End If

                        ' Each of the five fields is added only if it is missing. For example, if
                        ' the input already has ETLengthField, only the other four are appended,
                        ' so repeated validation passes never duplicate a field.
                        Dim lFieldIndex As Long = pNewDfsEdit.FindField(ETDimsField)
                        If lFieldIndex = -1 Then
                            Dim pFieldEdit As IFieldEdit = New Field
                            pFieldEdit.Name = ETDimsField
                            pFieldEdit.Type = esriFieldType.esriFieldTypeString
                            pNewDfsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pNewDfsEdit.FindField(ETLengthField)
                        If lFieldIndex = -1 Then
                            Dim pFieldEdit As IFieldEdit = New Field
                            pFieldEdit.Name = ETLengthField
                            pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                            pNewDfsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pNewDfsEdit.FindField(ETMinElev)
                        If lFieldIndex = -1 Then
                            Dim pFieldEdit As IFieldEdit = New Field
                            pFieldEdit.Name = ETMinElev
                            pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                            pNewDfsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pNewDfsEdit.FindField(ETMaxElev)
                        If lFieldIndex = -1 Then
                            Dim pFieldEdit As IFieldEdit = New Field
                            pFieldEdit.Name = ETMaxElev
                            pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                            pNewDfsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pNewDfsEdit.FindField(ETArea)
                        If lFieldIndex = -1 Then
                            Dim pFieldEdit As IFieldEdit = New Field
                            pFieldEdit.Name = ETArea
                            pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                            pNewDfsEdit.AddField(pFieldEdit)
                        End If

                        ' A clone of the output value receives the input's shape type and the
                        ' extended fields, and is then packed into the output parameter. This way
                        ' the output parameter already carries its schema before Execute runs.
                        pClone = m_value
                        pInputValue = pClone.Clone

                        pOutDEFC = pInputValue
                        pOutDEFC.ShapeType = pInDEFC.ShapeType
                        pIDETable = pOutDEFC
                        pIDETable.Fields = pNewDfsEdit

                        pInputValue = pIDETable

                        m_gpUtilities.PackGPValue(pInputValue, pGPParamIn)

                    End If

                End If

            Next

            Return Messages

        Catch

            ' Any exception in the checks above is reported as one error carrying Err.Description,
            ' and the messages gathered so far are still returned.
            Messages.AddError(2, "Unhandled Error: " & Err.Description)

            Return Messages

        End Try

    End Function

    ''' <summary>
    ''' Reads the five parameters in the same order ParameterInfo defines them and resolves the
    ''' polygon layer and the TIN. It handles an existing output, converts the tolerance, checks
    ''' licensing, and then runs the calculator. All outcomes are reported through the message
    ''' object rather than by throwing.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim InSurface2FC As IFeatureClass = Nothing
        Dim InTIN As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim InUF As String
        Dim pOutputFC As IFeatureClass
        Dim lSurface2 As IDataset
        Dim InTol As Double
        Dim lInField As String
        Dim pGPParamIn As IGPParameter
        Dim Method As String = vbNullString

        Try

            Dim pParamValues As IArray = paramvalues

            ' This logging call runs before any parameter is read.
            ArcGisHelpers.bLogMsg()

            'get surface parameters
            pGPParamIn = pParamValues.Element(0)
            m_value = pGPParamIn.Value

            ' Values supplied as variables, for example in a model, must be unpacked to reach the
            ' actual layer or dataset; this same step is repeated for every parameter below.
            If TypeOf m_value Is IGPVariable Then
                m_value = m_gpUtilities.UnpackGPValue(m_value)
            End If

            m_gpUtilities.DecodeFeatureLayer(m_value, InSurface2FC, Nothing)

            'get surface 2 tin  This should be the primary esri tin dataset
            pGPParamIn = pParamValues.Element(1)
            m_value = pGPParamIn.Value

            If TypeOf m_value Is IGPVariable Then
                m_value = m_gpUtilities.UnpackGPValue(m_value)
            End If

            ' A TIN dataset is opened only if it exists; otherwise InTIN stays Nothing and is
            ' still passed to the calculator. A TIN layer yields its underlying dataset. Any other
            ' type reports an error and stops before any output is touched.
            Select Case m_value.DataType.Name
                Case TinDatasetName
                    If m_gpUtilities.Exists(m_value) Then
                        lSurface2 = m_gpUtilities.OpenDataset(m_value)
                        InTIN = lSurface2
                    End If
                Case TinLayerName
                    Dim pTINLayer As ITinLayer = m_gpUtilities.DecodeLayer(m_value)
                    InTIN = pTINLayer.Dataset

                Case Else
                    message.AddError(2, pGPParamIn.Name & ETGPErr_Invalid_Parameter)
                    Exit Sub
            End Select

            'get output feature class name
            pGPParamIn = pParamValues.Element(2)
            m_value = pGPParamIn.Value

            If TypeOf m_value Is IGPVariable Then
                m_value = m_gpUtilities.UnpackGPValue(m_value)
            End If

            ' The output path text is passed as is to the calculator, and it also prefixes the
            ' overwrite warning and error messages.
            InUF = m_value.GetAsText

            Dim pGPEnvironmentMgr As IGeoProcessorSettings = envMgr
            ' Existing output is deleted, with a warning, only when the environment allows
            ' overwriting; otherwise the tool reports an error and stops before doing any work.
            If m_gpUtilities.Exists(m_value) Then

                If pGPEnvironmentMgr.OverwriteOutput Then
                    message.AddWarning(InUF & ETGPMsg_Overwriting)
                    m_gpUtilities.Delete(m_value)

                Else
                    message.AddError(2, InUF & ETGPErr_Overwrite)
                    Exit Sub

                End If

            End If

            'get elevation field parameter
            pGPParamIn = pParamValues.Element(3)
            m_value = pGPParamIn.Value

            If TypeOf m_value Is IGPVariable Then
                m_value = m_gpUtilities.UnpackGPValue(m_value)
            End If

            ' The field parameter's text is passed through unchanged; since the parameter is
            ' optional, this text may be empty.
            lInField = m_value.GetAsText

            'get fuzzy tolerance
            pGPParamIn = pParamValues.Element(4)
            m_value = pGPParamIn.Value

            If TypeOf m_value Is IGPVariable Then
                m_value = m_gpUtilities.UnpackGPValue(m_value)
            End If

            ' An empty tolerance becomes 0. Otherwise the text is converted implicitly to Double,
            ' so non-numeric text raises an exception that the Catch reports as a tool error.
            If m_value.IsEmpty Then
                InTol = 0
            Else
                InTol = m_value.GetAsText
            End If

            'call sub procedure

            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then GoTo CleanUpBail

            ' Failing this license check jumps to CleanUpBail, which reports a tool error without
            ' running the calculator.
            If LookupTables2.CheckIn(LookupTables2.GetLicense()) = False Then GoTo CleanUpBail
            ' Method starts as the display name; it is passed to the calculator and appended to
            ' the failure message.
            Method = DisplayName

            Call LogFile.ET_WriteLogEntry(ETSTool_Start, DisplayName, True)

            ' The calculator signals failure by returning Nothing, which takes the error branch
            ' below.
            pOutputFC = TinVolumeCalculator.ET_GP_CutFillEsriTin(InSurface2FC, InTIN, InUF, InTol, lInField, Method)

            ' On failure the tool adds an error, logs it with the version string, and still writes
            ' the completion log entry before returning.
            If pOutputFC Is Nothing Then
                message.AddError(2, ETGP_Process_Error & DisplayName & Method)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & ETGP_Process_Error & Method, DisplayName, True)
                Call LogFile.ET_WriteLogEntry(ETSTool_Complete, ETETS_Tool_Complete, False)
                Exit Sub
            Else
                Call LogFile.ET_WriteLogEntry(ETGP_Process_Complete, DisplayName, True)
                Call LogFile.ET_WriteLogEntry(ETSTool_Complete, ETETS_Tool_Complete, False)

            End If
            Exit Sub

' This block is reached only through the GoTo statements in the checks above; normal paths leave
' earlier through Exit Sub.
CleanUpBail:

            ' Tool Error
            message.AddError(2, DisplayName & ETGPErr_Tool_Error & Err.Description)
            Exit Sub

        Catch
            ' Tool Error
            message.AddError(2, DisplayName & ETGPErr_Tool_Error & Err.Description)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' This shared function returns a new tool instance each time it is called, so no m_value or
    ''' cached parameter state is shared between the instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCutFillEsriTIN()
    End Function
End Class

End Namespace
