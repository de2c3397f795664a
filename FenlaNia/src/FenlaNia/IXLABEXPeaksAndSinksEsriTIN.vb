' Wraps a TIN peak-and-sink finder as an ArcGIS geoprocessing tool. The framework reads
' ParameterInfo to build four parameters, calls Validate while the user edits them, and then calls
' Execute to run. Validate cleans the input TIN text, checks its data type, and packs a point
' schema with two fields into the output value, so the output is described before the run. Execute
' unpacks the same four values by position, gets the TIN from a dataset or a layer, handles an
' existing output under the overwrite setting, checks licensing, and hands the TIN, the output
' path and two flags to ConversionFlags.ET_TinSinksAndPeaks. Validate and Execute both use the
' m_pValue field as scratch, and positions 0 to 3 must stay in the order ParameterInfo builds
' them.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Beyond the three fields below, instances hold no state, and IXLABEXTool at the end returns a
''' fresh one.
''' </summary>
Public Class IXLABEXPeaksAndSinksEsriTIN
	Implements IGPFunction
    Implements IGPToolBackground

#Region "Class Constructor"
#End Region
    ''' <summary>
    ''' Scratch holder for the parameter value being checked or read. Validate and Execute both
    ''' overwrite it, so its content means something only within the current loop step or read.
    ''' </summary>
    Private m_pValue As IGPValue
    ''' <summary>
    ''' Parameter definitions, filled from ParameterInfo on Validate's first call and reused after
    ''' that. Execute declares a local of the same name bound to its incoming values, so it never
    ''' reads this field.
    ''' </summary>
    Private m_pParamsArr As IArray
    ''' <summary>
    ''' One utility object serves every unpack, pack, existence check, open, layer decode and delete
    ''' in this class.
    ''' </summary>
    Private m_pUtils As GPUtilities = New GPUtilitiesClass

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The flag comes from a helper. The setter discards any assigned value, so callers
            ' cannot change what is reported.
            CanRunInBackground = ArcGisHelpers.ET_SetCanRunInBackground()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            ' Every display text, name and message in this class is looked up by numeric key in
            ' the embedded resources.
            Return EmbeddedResources.GetString(21706)
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Dim pName As IName
            pName = CType(NameFactory.GetName(16), IName) 'PeaksAndSinks
            Return pName
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            HelpContext = 800 'Help number for ArcGIS help system
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource text is appended straight to the application directory, with no
            ' separator added here.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(65598)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(13096)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing 'This means it will run in the dialog
        End Get
    End Property

    Private Function GetRenderer(pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'This gets called when a GPParameter is added to the Display.
        Return Nothing 'This function shouldn't be called
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is delegated here. Execute also runs its own separate license check before
        ' doing any work.
        Return LookupTables2.ET_IsLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            '1 [in] Input ESRI TIN
            '2 [out] Output feature class
            '3 [in] Find sinks (else find peaks)
            '4 [in] Fill sinks
            Dim pParamsArr As IArray
            Dim pGPParam As IGPParameterEdit

            Try
                ' A new array is built on every read, which is why Validate caches the result in
                ' m_pParamsArr.
                pParamsArr = New ESRI.ArcGIS.esriSystem.Array
                '1 [in] Input ESRI TIN
                pGPParam = New GPParameterClass
                pGPParam.DataType = New DETinTypeClass
                pGPParam.DataType = New GPTinLayerTypeClass
                pGPParam.Value = New DETinClass
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = EmbeddedResources.GetString(49847)
                pGPParam.Enabled = True
                pGPParam.Name = EmbeddedResources.GetString(49866)
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Position 0. Validate and Execute both read the TIN from this index.
                pParamsArr.Add(pGPParam)
                '2 [out] Output feature class
                pGPParam = New GPParameterClass
                pGPParam.DataType = New DEFeatureClassTypeClass
                pGPParam.Value = New DEFeatureClassClass
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGPParam.DisplayName = EmbeddedResources.GetString(49885)
                pGPParam.Enabled = True
                pGPParam.Name = EmbeddedResources.GetString(49926)
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Position 1. Validate replaces its value with a point schema.
                pParamsArr.Add(pGPParam)
                '3 [in] Find sinks (else find peaks)
                pGPParam = New GPParameterClass
                pGPParam.DataType = New GPBooleanTypeClass
                pGPParam.Value = New GPBooleanClass
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = EmbeddedResources.GetString(49961)
                pGPParam.Enabled = True
                pGPParam.Name = EmbeddedResources.GetString(49998)
                ' Optional. When it is empty, Validate skips it, and Execute still reads its
                ' boolean value.
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamsArr.Add(pGPParam)
                '4 [in] Fill sinks
                pGPParam = New GPParameterClass
                pGPParam.DataType = New GPBooleanTypeClass
                pGPParam.Value = New GPBooleanClass
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = EmbeddedResources.GetString(65659)
                pGPParam.Enabled = True
                pGPParam.Name = EmbeddedResources.GetString(65702)
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Position 3, the last one. Validate's loop covers exactly these four entries.
                pParamsArr.Add(pGPParam)
                ParameterInfo = pParamsArr
            Catch
                ' Any failure while building returns Nothing rather than a partial array. Validate
                ' would then throw on m_pParamsArr.Count and fall into its own catch.
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim lngCounter As Integer
        Dim pGPParam As IGPParameter
        Dim pFieldsEdit As IFieldsEdit
        Dim pFields As IFields
        Dim pFieldEdit As IFieldEdit
        Dim pGPValue As IGPValue
        Dim pMsg As IGPMessage
        Dim pMsgs As IGPMessages
        Dim pVarValue As IGPParameter
        Dim lngIndex As Long
        Dim strPrefix As String
        Dim pDEFClass As IDEFeatureClass
        Dim pDETable As IDETable
        Dim pFClass As IFeatureClass = Nothing
        pMsgs = New GPMessagesClass
        Dim strPrjFile As String
        strPrjFile = String.Empty

        Try
            'Make sure the IArray object has been created
            If m_pParamsArr Is Nothing Then
                m_pParamsArr = ParameterInfo
            End If
            ' InternalValidate returns one message per parameter, in parameter order, so the loop
            ' can fetch each message by the loop index.
            pMsgs = m_pUtils.InternalValidate(m_pParamsArr, paramvalues, updateValues, True, envMgr)

            ' Definitions and paramvalues are read at the same index, so both arrays must have the
            ' same length and order.
            For lngCounter = 0 To m_pParamsArr.Count - 1
                pGPParam = m_pParamsArr.Element(lngCounter)
                pVarValue = paramvalues.Element(lngCounter)
                m_pValue = m_pUtils.UnpackGPValue(pVarValue)
                pMsg = pMsgs.GetMessage(lngCounter)

                ' Empty values get no tool-specific checks here. Required-field errors come from
                ' InternalValidate.
                If (m_pValue.IsEmpty) Then Continue For

                Select Case lngCounter
                    Case 0 'input TIN
                        If m_pUtils.Exists(m_pValue) Then
                            strPrefix = m_pValue.GetAsText
                            ' Text containing the marker string is cleaned and written back into
                            ' the value, so later steps and Execute see the cleaned form.
                            If strPrefix.Contains(EmbeddedResources.GetString(49799)) Then
                                strPrefix = WorkspaceTypeResolver.CleanString(strPrefix)
                                pMsg = m_pValue.SetAsText(strPrefix)
                            End If
                            ' Only these two type names pass. They are the same two names Execute
                            ' branches on, and any other type replaces this parameter's message
                            ' with an error.
                            If m_pValue.DataType.Name = EmbeddedResources.GetString(50099) Or m_pValue.DataType.Name = EmbeddedResources.GetString(50120) Then
                            Else
                                pMsgs.ReplaceError(lngCounter, 2, pGPParam.Name & EmbeddedResources.GetString(50131))
                            End If
                        End If
                    Case 1 'output feature class
                        strPrefix = m_pValue.GetAsText
                        If strPrefix.Contains(EmbeddedResources.GetString(49799)) Then strPrefix = WorkspaceTypeResolver.CleanString(strPrefix)
                        ' If the text has no directory part, the schema step is skipped and the
                        ' value stays as entered.
                        strPrjFile = WorkspaceTypeResolver.GetDirectoryFromFileName(strPrefix)
                        If strPrjFile = String.Empty Then
                            Continue For
                        Else
                            pFieldsEdit = Nothing
                            ' A fresh Fields collection starts empty. Each FindField check
                            ' therefore returns -1, and both fields get added: first a string
                            ' field, then a double field.
                            pFields = New Fields
                            If pFields IsNot Nothing Then pFieldsEdit = CType(pFields, IFieldsEdit)
                            lngIndex = pFieldsEdit.FindField(EmbeddedResources.GetString(50243))
                            If lngIndex = -1 Then
                                pFieldEdit = New Field
                                pFieldEdit.Name = EmbeddedResources.GetString(50243)
                                pFieldEdit.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString
                                pFieldsEdit.AddField(pFieldEdit)
                            End If
                            lngIndex = pFieldsEdit.FindField(EmbeddedResources.GetString(52604))
                            If lngIndex = -1 Then
                                pFieldEdit = New Field
                                pFieldEdit.Name = EmbeddedResources.GetString(52604)
                                pFieldEdit.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                pFieldsEdit.AddField(pFieldEdit)
                            End If
                            ' The schema is set on a clone rather than on the unpacked value
                            ' itself.
                            pGPValue = CType(CType(m_pValue, IClone).Clone, IGPValue)
                            pDEFClass = CType(pGPValue, IDEFeatureClass)
                            ' The output is declared as points, one per found peak or sink
                            ' location.
                            pDEFClass.ShapeType = esriGeometryType.esriGeometryPoint
                            pDETable = CType(pDEFClass, IDETable)
                            pDETable.Fields = pFieldsEdit
                            pGPValue = CType(pDETable, IGPValue)
                            'Replace output
                            m_pUtils.PackGPValue(pGPValue, pVarValue)
                        End If
                    ' Neither flag needs any check beyond InternalValidate.
                    Case 2 'find sinks
                        Continue For
                    Case 3 'fill sinks
                        Continue For
                End Select
            Next

            Validate = pMsgs
        Catch
            ' Any exception ends the loop early. The messages gathered so far are returned with
            ' one extra error that carries Err.Description.
            pMsgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Validate = pMsgs
        End Try

    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pGPParam As IGPParameter
        Dim pGPBoolean As IGPBoolean
        Dim pFClass As IFeatureClass = Nothing
        Dim bolFillPit As Boolean
        Dim bolFindSinks As Boolean
        Dim pTin As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim strMsg As String
        Dim pFeatClassPeakSink As IFeatureClass
        Dim strOutputFeature As String
        Dim pEnvMgrGP As IGeoProcessorSettings

        Try
            ' This local shadows the field, so Execute works only on the values it receives.
            Dim m_pParamsArr As IArray = paramvalues
            ArcGisHelpers.ET_SetGPError()

            '1. Input TIN
            pGPParam = m_pParamsArr.Element(0)
            m_pValue = pGPParam.Value
            ' A value may arrive wrapped in a variable. Unpacking gives the underlying value,
            ' whose type name is tested next.
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_pUtils.UnpackGPValue(m_pValue)
            ' A TIN dataset is opened only if it exists, and a TIN layer supplies its own dataset.
            ' Any other type adds an error and ends the run.
            If m_pValue.DataType.Name = EmbeddedResources.GetString(50120) Then
                If m_pUtils.Exists(m_pValue) = True Then
                    Dim pDataset As IDataset
                    ' The opened dataset is cast to ITin. If it is not a TIN, the cast throws and
                    ' control goes to the outer catch.
                    pDataset = m_pUtils.OpenDataset(m_pValue)
                    pTin = CType(pDataset, ITin)
                Else
                    message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
                End If
            ElseIf m_pValue.DataType.Name = EmbeddedResources.GetString(50099) Then
                Dim pTinLayer As ESRI.ArcGIS.Carto.ITinLayer
                ' The layer branch does no existence check and takes the TIN from the layer's own
                ' Dataset.
                pTinLayer = CType(m_pUtils.DecodeLayer(m_pValue), ESRI.ArcGIS.Carto.ITinLayer)
                pTin = pTinLayer.Dataset
            Else
                message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
                Exit Sub
            End If

            '2. Get pit point featureclass from output field 
            pGPParam = m_pParamsArr.Element(1)
            m_pValue = pGPParam.Value
            'Make sure the GP Variable object is unpacked
            If TypeOf m_pValue Is IGPVariable Then m_pValue = m_pUtils.UnpackGPValue(m_pValue)
            strOutputFeature = m_pValue.GetAsText
            pEnvMgrGP = CType(envMgr, IGeoProcessorSettings)
            ' An existing output is deleted only when the overwrite setting is on. Otherwise an
            ' error is added and the run ends.
            If m_pUtils.Exists(m_pValue) Then
                If pEnvMgrGP.OverwriteOutput Then
                    message.AddWarning(strOutputFeature & EmbeddedResources.GetString(50343))
                    ' Deletion happens before the flags are read and before licensing is checked.
                    ' A run that stops later has therefore already removed the old output.
                    m_pUtils.Delete(m_pValue)
                Else
                    message.AddError(2, strOutputFeature & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            '3 Find Sinks? (else find peaks)
            pGPParam = m_pParamsArr.Element(2)
            m_pValue = pGPParam.Value
            If TypeOf m_pValue Is IGPVariable Then m_pValue = m_pUtils.UnpackGPValue(m_pValue)
            ' If the value is not a boolean, the cast throws and control goes to the outer catch.
            pGPBoolean = CType(m_pValue, IGPBoolean)
            bolFindSinks = pGPBoolean.Value

            '4. Fill pit? 
            pGPParam = m_pParamsArr.Element(3)
            m_pValue = pGPParam.Value
            If TypeOf m_pValue Is IGPVariable Then m_pValue = m_pUtils.UnpackGPValue(m_pValue)
            pGPBoolean = CType(m_pValue, IGPBoolean)
            bolFillPit = pGPBoolean.Value

            'check license
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            Else
                If LookupTables2.ET_IsLevelLicensed(LookupTables2.ET_GetLicenseLevel()) = False Then
                    ArcGisHelpers.ET_ShowLicenseMessage(EmbeddedResources.GetString(137))
                    Exit Sub
                End If
            End If

            ' strMsg starts as resource text and is passed to the finder. If the finder returns
            ' Nothing, whatever strMsg holds at that point is appended to the error and to the
            ' log.
            strMsg = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)
            ' The finder receives the output as path text rather than as the value object,
            ' together with both flags.
            pFeatClassPeakSink = ConversionFlags.ET_TinSinksAndPeaks(pTin, strOutputFeature, bolFindSinks, bolFillPit, strMsg)

            '6 Validation
            If pFeatClassPeakSink Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & strMsg)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strMsg, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception in the steps above adds one error built from DisplayName and
            ' Err.Description, and the sub then returns normally.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try

    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Each call returns a new tool with no fields set, so no instance is shared between
        ' callers.
        Return New IXLABEXPeaksAndSinksEsriTIN()
    End Function
End Class
End Namespace
