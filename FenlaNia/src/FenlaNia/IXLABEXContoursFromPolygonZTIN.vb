' Defines a geoprocessing tool that turns a polygon feature class with Z values into a polyline
' contour feature class by passing its inputs to TerrainAnalysis.CreateContours. ParameterInfo
' declares five parameters by position: input polygon layer, output feature class, contour
' interval, skip contour interval and an optional burn flag. Validate and Execute read those
' parameters by the same indexes, so the order must be kept in step everywhere. Validate checks
' for Z values and positive intervals, and rewrites the output description as a polyline class
' with one double field. Execute unpacks the values, handles an existing output according to the
' overwrite setting, checks licensing, builds the contours and logs the outcome, using m_pInValue
' as scratch state.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Imports ESRI.ArcGIS.esriSystem

Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools

Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Implementing IGPFunction lets the geoprocessing framework call ParameterInfo, Validate and
''' Execute, and IGPToolBackground reports whether the tool may run in the background.
''' </summary>
Public Class IXLABEXContoursFromPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground

    '*****************************************************************************************
    'Purpose:   Create Contours Geoprocessing Function
    'Note:      In order to use this in the Geoprocessor, you must register a COM object
    '           in advanced ArcGIS, Server Objects, Configure ArcGIS, Geoprocessing,
    '           Registered Functions, and New.  Select Private (not OLE server)
    '           Give it a name, DLL class file path to your geoprocessing dll path,
    '           and ID will be filled automatically.
    '*****************************************************************************************

    '*****************************************************************************************
    'Properties
    '*****************************************************************************************
    Private m_pInValue As IGPValue
    ''' <summary>
    ''' Parameter definitions, built on the first Validate call and reused after that; Execute
    ''' declares its own local of the same name bound to the runtime values instead.
    ''' </summary>
    Private pArrayParams As IArray
    ''' <summary>
    ''' Created once per instance and used for standard validation, packing and unpacking values,
    ''' existence checks and deleting outputs.
    ''' </summary>
    Private m_gpUtilities As GPUtilities

#Region "Constructors"

    Sub New()
        m_gpUtilities = New GPUtilities

    End Sub

    ''' <summary>
    ''' The getter always defers to the shared helper, and the empty setter discards any assignment,
    ''' so setting this property has no effect.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region

#Region "IGPFunction Interface Implementations"
    ''' <summary>
    ''' Also used as the source label for log entries and error messages in Execute.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.LocalizeString(17520)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.get_ToolboxGPFullName(3), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 380
        End Get
    End Property


    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The localized relative path is appended directly to the application directory with
            ' no separator inserted, so the resource text has to supply one.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.LocalizeString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.LocalizeString(65247)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.LocalizeString(12511)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing supplies no custom dialog class for the tool.
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is given for any parameter.
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Delegates with no level argument; Execute separately demands the advanced extension
        ' level before doing any work.
        IGPFunction_IsLicensed = LookupTables2.IsExtensionLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Any failure while building the array returns Nothing instead of throwing; Validate
            ' then fails on pArrayParams.Count, its own catch reports that, and the array is
            ' rebuilt on the next call.
            Try
                Dim pParamArray As IArray
                Dim pFeatureClassDomain As IGPFeatureClassDomain
                Dim pGPParameterEdit As IGPParameterEdit

                'Top of list, returns parameter array for dialog
                pParamArray = New ESRI.ArcGIS.esriSystem.Array
                pGPParameterEdit = New GPParameter

                ' The domain limits the input to polygon geometry only; whether the class has Z
                ' values is checked later, in Validate.
                pFeatureClassDomain = New GPFeatureClassDomain
                pFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)

                With pGPParameterEdit
                    .DataType = New GPFeatureLayerType
                    .Domain = pFeatureClassDomain
                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.LocalizeString(50849)
                    .Name = EmbeddedResources.LocalizeString(50876)
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                ' Index 0, the input polygon layer; the order of these Add calls fixes the indexes
                ' that Validate and Execute use.
                pParamArray.Add(pGPParameterEdit)

                ' Index 1, the output feature class; Validate later fills in its shape type and
                ' fields.
                pGPParameterEdit = New GPParameter
                With pGPParameterEdit
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = EmbeddedResources.LocalizeString(49885)
                    .Enabled = True
                    .Name = EmbeddedResources.LocalizeString(49926)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParamArray.Add(pGPParameterEdit)

                ' Index 2, the contour interval, required; Validate rejects values at or below
                ' zero.
                pGPParameterEdit = New GPParameter
                With pGPParameterEdit
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.LocalizeString(62632)
                    .Enabled = True
                    .Name = EmbeddedResources.LocalizeString(62657)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParamArray.Add(pGPParameterEdit)

                ' Index 3, the skip contour interval, required, with the same positive-value rule
                ' as index 2.
                pGPParameterEdit = New GPParameter
                With pGPParameterEdit
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.LocalizeString(62682)
                    .Enabled = True
                    .Name = EmbeddedResources.LocalizeString(62715)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParamArray.Add(pGPParameterEdit)

                ' Index 4, the burn flag, optional; Execute casts its value to IGPBoolean and
                ' reads Value.
                pGPParameterEdit = New GPParameter
                With pGPParameterEdit
                    .DataType = New GPBooleanType
                    .Value = New GPBoolean
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.LocalizeString(62748)
                    .Enabled = True
                    .Name = EmbeddedResources.LocalizeString(62785)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                pParamArray.Add(pGPParameterEdit)

                ParameterInfo = pParamArray
            Catch
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim i As Integer
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pGPMessage As IGPMessage
        Dim pMessage As IGPMessages = New GPMessages
        Dim pParam As IGPParameter
        Dim pInParam As IGPParameter
        Try
            ' The definitions are cached per instance; if ParameterInfo returned Nothing, the
            ' field stays Nothing and the build is retried on the next call.
            If pArrayParams Is Nothing Then pArrayParams = ParameterInfo
            ' The standard checks run first and return one message per parameter, which is why
            ' later errors can be replaced by index i.
            pMessage = m_gpUtilities.InternalValidate(pArrayParams, paramvalues, updateValues, True, envMgr)

            '*************************************************************************************************
            'Description: Add additional properties
            '*************************************************************************************************
            For i = 0 To (pArrayParams.Count - 1)

                'Reference objects
                pParam = CType(pArrayParams.Element(i), IGPParameter)

                'Use IGPUtilities to unpack and get values
                pInParam = CType(paramvalues.Element(i), IGPParameter)
                ' Each value is unpacked from a variable if needed and stored in the shared field,
                ' overwriting whatever the previous iteration or call left there.
                m_pInValue = m_gpUtilities.UnpackGPValue(pInParam)

                'Use IGPMessage to set error/warning message string
                pGPMessage = pMessage.GetMessage(i)


                ' Empty values get no checks beyond InternalValidate's, so an unset parameter is
                ' not reported twice.
                If m_pInValue.IsEmpty Then
                Else

                    Select Case i
                        Case 0 'Input Polygon FC
                            ' A missing input is not decoded here; it is left to the message
                            ' InternalValidate already produced.
                            If m_gpUtilities.Exists(m_pInValue) Then
                                Dim sInFCName As String = m_pInValue.GetAsText
                                ' Text containing the localized marker is a layer name, which is
                                ' swapped for its dataset path so DecodeFeatureLayer gets a path.
                                If sInFCName.Contains(EmbeddedResources.LocalizeString(49799)) Then
                                    sInFCName = WorkspaceTypeResolver.GetValuePathFromLayername(sInFCName)
                                    m_pInValue.SetAsText(sInFCName)
                                End If

                                Dim pQF As IQueryFilter = Nothing
                                m_gpUtilities.DecodeFeatureLayer(m_pInValue, pFeatureClass, pQF)
                                ' A class without Z sets error code 2 on parameter 0, and Exit For
                                ' skips the remaining checks, so interval errors appear only after
                                ' the input is fixed.
                                If Not ArcGisHelpers.ET_FCHasZ(pFeatureClass) Then
                                    pMessage.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.LocalizeString(50903))
                                    Exit For
                                End If
                            End If
                        Case 1

                            ' The output name gets the same layer-name-to-path conversion as the
                            ' input, but the converted text is used only to find the workspace.
                            Dim sOutFCName As String = m_pInValue.GetAsText
                            If sOutFCName.Contains(EmbeddedResources.LocalizeString(49799)) Then
                                sOutFCName = WorkspaceTypeResolver.GetValuePathFromLayername(sOutFCName)
                            End If

                            'Get the workspace for this dataset.
                            Dim sOutWS As String = WorkspaceTypeResolver.GetWorkspacePath(sOutFCName)
                            ' The output description is rewritten only when a workspace path
                            ' resolves; otherwise the value stays as entered.
                            If sOutWS <> String.Empty Then
                                Dim pFieldsEdit As IFieldsEdit = Nothing
                                ' Because the Fields collection is new and empty, FindField
                                ' returns -1, so the double field named by the resource string is
                                ' always added and is the only field in the schema.
                                Dim pFields As IFields = New Fields
                                If pFields IsNot Nothing Then pFieldsEdit = CType(pFields, IFieldsEdit)

                                Dim lFieldIndex As Long = pFieldsEdit.FindField(EmbeddedResources.LocalizeString(62808))
                                If lFieldIndex = -1 Then
                                    Dim pFieldEdit As IFieldEdit = New Field
                                    pFieldEdit.Name = EmbeddedResources.LocalizeString(62808)
                                    pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                    pFieldsEdit.AddField(CType(pFieldEdit, IField))
                                End If

                                ' The edits are made on a clone of the value, and PackGPValue then
                                ' writes the polyline shape type and the field list back into the
                                ' runtime parameter.
                                Dim pClone As IClone = CType(m_pInValue, IClone)
                                Dim pOutValue As IGPValue = CType(pClone.Clone, IGPValue)
                                Dim pDEFeatureClass As IDEFeatureClass = CType(pOutValue, IDEFeatureClass)
                                pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline
                                Dim pDETable As IDETable = CType(pDEFeatureClass, IDETable)
                                pDETable.Fields = CType(pFieldsEdit, IFields)
                                pOutValue = CType(pDETable, IGPValue)
                                m_gpUtilities.PackGPValue(pOutValue, pInParam)
                            End If

                        Case 2, 3 'Contour Interval, Skip Contour Interval
                            ' CDbl parses the text: "0" or "-5" each get error code 2, while "2.5"
                            ' passes; text that is not numeric throws and is reported by the
                            ' general catch.
                            If CDbl(m_pInValue.GetAsText) <= 0 Then
                                pMessage.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.LocalizeString(62827))
                            End If
                        ' The burn flag needs no extra check.
                        Case 4 'Burn Contours into Surface

                    End Select
                End If


            Next i

        Catch e As Exception
            ' Any exception adds one general error built from Err.Description; messages already
            ' set for earlier indexes are kept.
            pMessage.AddError(2, EmbeddedResources.LocalizeString(50258) & Err.Description & EmbeddedResources.LocalizeString(50265))
        End Try

        Return pMessage
    End Function

#End Region

#Region "Execute"
    ''' <summary>
    ''' Reads the five parameters by position, matching ParameterInfo, and unpacks each one first if
    ''' it arrives as a variable.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pSurfaceFC As IFeatureClass = Nothing
        Try

            '*****************************************************************************************
            'GP Basic Variables
            '
            '*****************************************************************************************
            Dim pArrayParams As IArray = paramvalues

            'Check for licensing
            ArcGisHelpers.CheckExtensionLicensing()


            '*****************************************************************************************
            'Read Input parameter values from input collection
            '
            '*****************************************************************************************
            Dim pParam As IGPParameter
            ' The input layer is decoded into pInUPFC, the feature class that is passed to
            ' CreateContours.
            pParam = pArrayParams.Element(0)
            m_pInValue = pParam.Value
            If TypeOf m_pInValue Is IGPVariable Then m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
            Dim pInUPFC As IFeatureClass = Nothing
            Dim pQF As IQueryFilter = Nothing
            m_gpUtilities.DecodeFeatureLayer(m_pInValue, pInUPFC, pQF)

            pParam = pArrayParams.Element(1)
            m_pInValue = pParam.Value
            Dim pIsVar As IGPVariable = TryCast(m_pInValue, IGPVariable)
            If pIsVar IsNot Nothing Then m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
            ' The output text is captured before any delete; it is both the target name for
            ' CreateContours and the name used in messages.
            Dim sOutFC As String = m_pInValue.GetAsText
            ' envMgr is cast to read the overwrite setting.
            Dim pGPSettings As IGeoProcessorSettings = envMgr
            If m_gpUtilities.Exists(m_pInValue) Then
                If pGPSettings.OverwriteOutput = False Then
                    ' This adds the error and returns, so the steps below do not run.
                    message.AddError(2, sOutFC & EmbeddedResources.LocalizeString(50406))
                    Exit Sub
                Else
                    ' With overwrite on, a warning is added and the existing dataset is deleted
                    ' before the contours are written.
                    message.AddWarning(sOutFC & EmbeddedResources.LocalizeString(50343))
                    m_gpUtilities.Delete(m_pInValue)
                End If
            End If


            pParam = pArrayParams.Element(2)
            m_pInValue = pParam.Value
            Dim pGPAsVar As IGPVariable = TryCast(m_pInValue, IGPVariable)
            If pGPAsVar IsNot Nothing Then m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
            ' Both intervals are converted again from text here; Execute relies on Validate for
            ' the positive-value rule.
            Dim dContourInterval As Double = CDbl(m_pInValue.GetAsText)

            pParam = pArrayParams.Element(3)
            m_pInValue = pParam.Value
            pGPAsVar = TryCast(m_pInValue, IGPVariable)
            If pGPAsVar IsNot Nothing Then m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
            Dim dSkipContourInterval As Double = CDbl(m_pInValue.GetAsText)

            pParam = pArrayParams.Element(4)
            m_pInValue = pParam.Value
            If TypeOf m_pInValue Is IGPVariable Then m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
            ' The cast assumes the value is a GPBoolean, as declared for index 4.
            Dim pGPBooleanBurnContours As IGPBoolean = m_pInValue
            Dim bBurnContours As Boolean = pGPBooleanBurnContours.Value


            '*****************************************************************************************
            'Validations for input parameters
            '
            '*****************************************************************************************
            Dim bOK As Boolean
            ' If this sum of lookup-table entries is not 10, a message box is shown and the tool
            ' returns without adding anything to message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bOK = ArcGisHelpers.ShowMessage(EmbeddedResources.LocalizeString(137))
                Exit Sub
            End If

            'License check
            If Not LookupTables2.IsExtensionLicensed(LookupTables2.ExtLevelAdvanced()) Then
                ' The advanced extension level is required; if it is missing, a message box is
                ' shown and the tool returns without writing to message.
                ArcGisHelpers.ShowMessage(EmbeddedResources.LocalizeString(137))
                Exit Sub
            End If

            ' This description is passed to CreateContours and appended to the failure error and
            ' log entry.
            Dim sWorkProcessDesc As String = EmbeddedResources.LocalizeString(50592)
            Dim sProcessMessage As String = EmbeddedResources.LocalizeString(50647)



            '*****************************************************************************************
            'Main function
            '
            '*****************************************************************************************
            LogFile.ET_WriteLogEntry(sProcessMessage, DisplayName, True)
            ' The fifth argument is passed as 0; a result of Nothing is the only failure signal
            ' checked.
            Dim pZFC As IFeatureClass = TerrainAnalysis.CreateContours(pInUPFC, sOutFC, dContourInterval, dSkipContourInterval, 0, bBurnContours, sWorkProcessDesc)

            If pZFC Is Nothing Then
                ' On failure, one error goes to the geoprocessing messages and two log entries are
                ' written, the second matching the closing entry of the success path.
                message.AddError(2, EmbeddedResources.LocalizeString(50660) & DisplayName & sWorkProcessDesc)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.LocalizeString(50695) & sWorkProcessDesc, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.LocalizeString(50712), EmbeddedResources.LocalizeString(3394), False)
                Exit Sub
            End If


            '*****************************************************************************************
            'program success
            LogFile.ET_WriteLogEntry(EmbeddedResources.LocalizeString(50781), DisplayName, True)
            ' Both the failure and success paths end with this same closing log entry.
            LogFile.ET_WriteLogEntry(EmbeddedResources.LocalizeString(50712), EmbeddedResources.LocalizeString(3394), False)
            '*****************************************************************************************

        Catch
            ' Exceptions from any step, including parameter unpacking, are reported as a single
            ' error carrying Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.LocalizeString(7839) & Err.Description)
        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Each call returns a fresh instance with its own GPUtilities, an empty parameter cache and
    ''' cleared scratch state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXContoursFromPolygonZTIN()
    End Function
End Class
End Namespace
