' Defines a geoprocessing tool that takes an input feature layer and an input TIN and writes a 3D
' output feature class, with an optional Use Breaklines switch. ParameterInfo fixes the four
' parameters in order, and both Validate and Execute read them by that position. Validate caches
' those definitions, checks each entered value and, for the output, derives its schema from the
' input layer's fields, shape type and a Z flag. Execute resolves the same four values, handles an
' existing output through the OverwriteOutput setting, and hands the work to
' ConversionFlags.Utils_FeaturesTo3DEsriTIN while writing start, success or failure entries to the
' log. The field m_gpParameter is scratch state that both methods overwrite for each parameter
' they read.
Option Explicit On
Option Strict On
Option Infer Off

Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXFeaturesTo3DEsriTIN
    Implements IGPFunction
    Implements IGPToolBackground

#Region "Class Member Variables"
    ''' <summary>
    ''' Scratch holder for the unpacked value of the parameter currently being read; Validate and
    ''' Execute both reassign it for every parameter, so it carries no meaning between calls.
    ''' </summary>
    Private m_gpParameter As IGPValue
    ''' <summary>
    ''' Cached parameter definitions used by Validate as the template for InternalValidate; it is
    ''' filled lazily and cleared in Execute's Finally so the next Validate rebuilds it.
    ''' </summary>
    Private m_paramvalues As IArray
    Private m_gpUtilities As GPUtilities = New GPUtilitiesClass

#End Region

#Region "IGPFunction Implementations"

    ''' <summary>
    ''' Reports the value of ArcGisHelpers.ajo; the setter ignores whatever value it is given.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ajo
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.aex(24913) '"Features To TIN from ETS"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GetFullName(&H1B), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return &HA0
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Dim sHelp As String = Nothing
            ' The help file path is the application's install directory joined directly to a
            ' resource string, with no separator added here.
            sHelp = MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.aex(12139)
            Return sHelp
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.aex(51491)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.aex(13687)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    ''' <summary>
    ''' The licensing answer comes straight from LookupTables2.aig, with no check made in this
    ''' class.
    ''' </summary>
    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.aig
    End Function

    ''' <summary>
    ''' Builds a new array of four parameter definitions on every read; their order (feature layer,
    ''' TIN, output feature class, Use Breaklines) is the index order that Validate and Execute rely
    ''' on. Any exception while building returns Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamArray As IArray = New ArrayClass
                Dim pOutParameter As IGPParameterEdit

                'Feature Layer
                pOutParameter = New GPParameter
                pOutParameter.DataType = New GPFeatureLayerType
                pOutParameter.Value = New GPFeatureLayer
                pOutParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pOutParameter.DisplayName = EmbeddedResources.aex(50849) '"Input Feature Layer"
                pOutParameter.Name = EmbeddedResources.aex(50876) '"input_Feature_Layer"
                pOutParameter.Enabled = True
                pOutParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pOutParameter)

                'Input TIN
                pOutParameter = New GPParameter
                pOutParameter.DataType = New DETinType
                pOutParameter.DataType = New GPTinLayerType
                pOutParameter.Value = New DETin
                pOutParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pOutParameter.DisplayName = EmbeddedResources.aex(49847) '"Input TIN"
                pOutParameter.Enabled = True
                pOutParameter.Name = EmbeddedResources.aex(49866) '"In_TIN"
                pOutParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pOutParameter)

                'Feature Class
                pOutParameter = New GPParameter
                pOutParameter.DataType = New DEFeatureClassType
                pOutParameter.Value = New DEFeatureClass
                pOutParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pOutParameter.DisplayName = EmbeddedResources.aex(49885) '"Output Feature Class"
                pOutParameter.Enabled = True
                pOutParameter.Name = EmbeddedResources.aex(49926) '"Out_Feature_Class"
                pOutParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pOutParameter)

                'Use Breaklines (boolean)
                pOutParameter = New GPParameter
                pOutParameter.DataType = New GPBooleanType
                pOutParameter.Value = New GPBooleanClass
                pOutParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pOutParameter.DisplayName = EmbeddedResources.aex(51550) ' Use Breaklines 
                pOutParameter.Enabled = True
                pOutParameter.Name = EmbeddedResources.aex(51627) 'Use_Breaklines
                ' Use Breaklines is the only optional parameter; the other three are required.
                pOutParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pOutParameter)

                Return pParamArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard checks through InternalValidate first, then adds tool-specific checks per
    ''' parameter and, for the output, sets its schema so later tools in a model can see the fields
    ''' it will have.
    ''' </summary>
    Private Function Validate(paramvalues As IArray, updateValues As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim sText As String = String.Empty
        Dim msgs As IGPMessages = New GPMessages

        Try
            ' ParameterInfo returns a fresh array each time, so the definitions are cached here
            ' and reused until Execute clears them.
            If m_paramvalues Is Nothing Then m_paramvalues = ParameterInfo
            msgs = m_gpUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            ' Walks the definitions and reads the entered values at the same index, so paramvalues
            ' is expected to hold the same four parameters in the same order.
            For xx As Integer = 0 To m_paramvalues.Count - 1

                Dim param As IGPParameter = CType(m_paramvalues.Element(xx), IGPParameter)  'get function param info
                Dim inparam As IGPParameter = CType(paramvalues.Element(xx), IGPParameter)  'get actual inputs being passed

                m_gpParameter = m_gpUtilities.UnpackGPValue(inparam) 'get values from param objects

                Dim Message As IGPMessage = msgs.GetMessage(xx)
                ' Empty values get no extra checks here; any missing-value message comes only from
                ' InternalValidate.
                If m_gpParameter.IsEmpty() Then Continue For 'do nothing, just skip

                Select Case xx
                    Case 0 'input feature layer
                        If m_gpUtilities.Exists(m_gpParameter) Then
                            Dim sTemp As String
                            Dim qf As IQueryFilter = Nothing
                            Dim pFeatLayer As IFeatureClass = Nothing
                            sTemp = m_gpParameter.GetAsText
                            ' When the text holds a layer-list form, it is turned into a plain
                            ' path and written back, so later steps see a path rather than layer
                            ' markup.
                            If sTemp.Contains(EmbeddedResources.aex(49799)) Then   '"<layers><Layer name="
                                sTemp = WorkspaceTypeResolver.ET_PlainPath(sTemp)
                                m_gpParameter.SetAsText(sTemp)
                            End If
                            m_gpUtilities.DecodeFeatureLayer(m_gpParameter, pFeatLayer, qf)

                        End If
                    Case 1 'In_TIN
                        If m_gpUtilities.Exists(m_gpParameter) Then
                            Dim sDatasetName As String
                            Dim thisMessage As IGPMessage
                            sDatasetName = m_gpParameter.GetAsText
                            If sDatasetName.Contains(EmbeddedResources.aex(49799)) Then   '"<layers><Layer name="
                                sDatasetName = WorkspaceTypeResolver.ET_PlainPath(sDatasetName)
                                thisMessage = m_gpParameter.SetAsText(sDatasetName)
                            End If
                            ' Only the two TIN data type names are accepted; anything else
                            ' replaces the message at this index with a "not a TIN Type" error.
                            If Not (m_gpParameter.DataType.Name = EmbeddedResources.aex(50099) Or
                                    m_gpParameter.DataType.Name = EmbeddedResources.aex(50120)) Then 'GPTinLayerType' GPTinType'   

                                msgs.ReplaceError(xx, 2, param.Name & EmbeddedResources.aex(50131)) '" not a TIN Type"
                                Exit Select

                            End If
                        End If
                    Case 2 'Out Feature Class
                        Dim sOutFeatureClass As String = m_gpParameter.GetAsText
                        If sOutFeatureClass.Contains(EmbeddedResources.aex(49799)) Then   '"<layers><Layer name="
                            sOutFeatureClass = WorkspaceTypeResolver.ET_PlainPath(sOutFeatureClass)
                        End If
                        ' An empty workspace type means the path was not recognized, and then the
                        ' output value is left exactly as the user entered it.
                        Dim sFlag As String = WorkspaceTypeResolver.GetWorkspaceType(sOutFeatureClass)
                        If sFlag <> String.Empty Then
                            ' This needs the input at index 0 to decode. While it is empty the
                            ' output value is left as entered.
                            Dim InputVar As IGPValue = m_gpUtilities.UnpackGPValue(CType(paramvalues.Element(0), IGPParameter))
                            If InputVar.IsEmpty Then Exit Select
                            Dim pDETable As IDETable = m_gpUtilities.DecodeDETable(InputVar)
                            Dim pDEFeatureClass As IDEFeatureClass = CType(pDETable, IDEFeatureClass)
                            Dim pEditSchema As IFieldsEdit = CType(pDETable.Fields, IFieldsEdit)
                            ' The input's fields are cloned so the output schema can be changed
                            ' without altering the input layer's field set.
                            Dim pClone As IClone = CType(pEditSchema, IClone)
                            Dim pNewSchema As IFieldsEdit = CType(pClone.Clone(), IFieldsEdit)
                            Dim sFields As IFields = Nothing
                            Select Case sFlag
                                Case EmbeddedResources.aex(2614) 'GDB
                                    sFields = WorkspaceTypeResolver.sf(CType(pNewSchema, IFields))

                                Case EmbeddedResources.aex(2724) 'shapefile
                                    Dim isregextect As Boolean = True

                                    ' The invalid-name error is raised only when CheckOutputName
                                    ' returns True and also clears the flag; the early return
                                    ' stops checks for any later parameter.
                                    If FieldConverter.CheckOutputName(sOutFeatureClass, isregextect) = True Then
                                        If Not isregextect Then
                                            msgs.ReplaceError(xx, 2, param.DisplayName & EmbeddedResources.aex(51285))  '" contains the non supported or invalid characters for a file name." & vbLf & "These are any of the following characters:!@#$`""|/\?<>{}[]+~=:., and space."
                                            Return msgs
                                        End If
                                    End If
                                    sFields = WorkspaceTypeResolver.sp(CType(pNewSchema, IFields))

                                ' Any workspace type other than the two recognized ones is
                                ' reported as invalid and ends validation at this point.
                                Case Else
                                    msgs.ReplaceError(xx, 2, param.DisplayName & EmbeddedResources.aex(51654)) '" is invalid."
                                    Return msgs
                            End Select
                            ' If the workspace-specific conversion gives back Nothing, the plain
                            ' clone of the input fields is used as the output schema.
                            If sFields IsNot Nothing Then
                                pNewSchema = CType(sFields, IFieldsEdit)
                            End If

                            ' The output value is cloned and edited, then packed back into the
                            ' entered parameter, so the change reaches the caller through inparam.
                            pClone = CType(m_gpParameter, IClone)
                            Dim pOutValue As IGPValue = CType(pClone.Clone, IGPValue)
                            Dim pOutVar As IDEFeatureClass = CType(pOutValue, IDEFeatureClass)
                            pOutVar.ShapeType = pDEFeatureClass.ShapeType
                            ' The output always takes the input's shape type and is marked as
                            ' having Z values, whatever the input had.
                            pOutVar.HasZ = True
                            pDETable = CType(pOutVar, IDETable)
                            pDETable.Fields = pNewSchema
                            pOutValue = CType(pDETable, IGPValue)
                            m_gpUtilities.PackGPValue(pOutValue, inparam)
                        End If
                    Case Else
                End Select
            Next xx
            Return msgs
        Catch
            ' Any exception in the loop ends validation with a single error holding the exception
            ' text; messages added before it are still returned.
            msgs.AddError(2, EmbeddedResources.aex(50258) & Err.Description & EmbeddedResources.aex(50265)) '"Error in Validate. " & Err.Description & " "
            Return msgs
        End Try
    End Function

    ''' <summary>
    ''' Reads the four parameters by position, stops with an error on a bad TIN or on an existing
    ''' output when overwriting is off, then runs the conversion and logs the result.
    ''' </summary>
    Private Sub Execute(paramvalues As IArray, ByVal trackcancel As ITrackCancel, envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim b2d As IGPBoolean 'Use Breaklines parameter value

        Dim bBJP As Boolean 'Use Breaklines flag
        Dim pTin As ITin

        Dim pQFilter As IQueryFilter = Nothing
        Dim pFeatLayer As IFeatureClass = Nothing
        Dim gpParam As IGPParameter
        Dim pDS As IDataset
        Dim pTinLayer As ITinLayer
        Dim sFC As String = Nothing
        Dim pFC As IFeatureClass = Nothing
        pTin = Nothing
        Try
            'Get the input features
            Dim m_paramvalues As IArray = paramvalues

            ArcGisHelpers.StartTool()

            gpParam = CType(m_paramvalues.Element(0), IGPParameter)
            m_gpParameter = gpParam.Value

            ' Model variables wrap the real value, so they are unpacked before decoding; plain
            ' values are used as they are.
            Dim pGPVariable0 As IGPVariable = TryCast(m_gpParameter, IGPVariable)
            If pGPVariable0 IsNot Nothing Then
                m_gpParameter = m_gpUtilities.UnpackGPValue(m_gpParameter)
            End If
            m_gpUtilities.DecodeFeatureLayer(m_gpParameter, pFeatLayer, CType(pQFilter, IQueryFilter))


            gpParam = CType(m_paramvalues.Element(1), IGPParameter)  'Input TIN
            m_gpParameter = gpParam.Value

            If TypeOf (m_gpParameter) Is IGPVariable Then
                m_gpParameter = m_gpUtilities.UnpackGPValue(m_gpParameter)
            End If

            ' A TIN dataset is opened from its path, while a TIN layer yields its dataset; any
            ' other type stops with a "not a TIN" error. These are the same two type names that
            ' Validate accepts.
            Select Case m_gpParameter.DataType.Name
                Case EmbeddedResources.aex(50120) 'GPTinType  
                    If m_gpUtilities.Exists(m_gpParameter) Then
                        pDS = CType(m_gpUtilities.OpenDataset(m_gpParameter), IDataset)
                        pTin = CType(pDS, ITin)
                    Else
                        message.AddError(2, gpParam.Name & EmbeddedResources.aex(50284))  '" not a TIN"
                        Exit Sub
                    End If
                Case EmbeddedResources.aex(50099) 'GPTinLayerType 

                    pTinLayer = CType(m_gpUtilities.DecodeLayer(m_gpParameter), ITinLayer)
                    pTin = pTinLayer.Dataset
                Case Else
                    message.AddError(2, gpParam.Name & EmbeddedResources.aex(50284))  '" not a TIN"
                    Exit Sub
            End Select


            gpParam = CType(m_paramvalues.Element(2), IGPParameter)  'Out Feature Class 
            m_gpParameter = gpParam.Value

            Dim pGPVariable99 As IGPVariable = TryCast(m_gpParameter, IGPVariable)
            If pGPVariable99 IsNot Nothing Then
                m_gpParameter = m_gpUtilities.UnpackGPValue(m_gpParameter)
            End If

            sFC = m_gpParameter.GetAsText
            Dim pGPSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning only when OverwriteOutput is on;
            ' otherwise the tool stops before any work is done.
            If m_gpUtilities.Exists(m_gpParameter) Then
                If pGPSettings.OverwriteOutput = True Then
                    message.AddWarning(sFC & EmbeddedResources.aex(50343)) '" Warning: Overwriting existing dataset."
                    m_gpUtilities.Delete(m_gpParameter)
                Else
                    message.AddError(2, sFC & EmbeddedResources.aex(50406)) '" Already Exists. To overwrite this output please see OverWriteOutput under Geoprocessing/Environments.")
                    Exit Sub
                End If
            End If


            'Use Breaklines Flag
            gpParam = CType(m_paramvalues.Element(3), IGPParameter)  'Get Use Breaklines Flag
            m_gpParameter = gpParam.Value

            Dim pGPVariable As IGPVariable = TryCast(m_gpParameter, IGPVariable)
            If pGPVariable IsNot Nothing Then
                m_gpParameter = m_gpUtilities.UnpackGPValue(m_gpParameter)
            End If
            ' The cast expects a boolean value; if the value is of another type, the cast throws
            ' and the Catch block reports the failure.
            b2d = CType(m_gpParameter, IGPBoolean)
            bBJP = b2d.Value
            ArcGisHelpers.StartTool()
            ' The tool goes on only when this sum of SecondaryIndexes entries equals exactly 10,
            ' and the LookupTables2.aiy check below must also pass; otherwise ajl is called and
            ' the tool returns with no output.
            If Not (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) = 10) Then
                ArcGisHelpers.ajl(EmbeddedResources.aex(137))
                Exit Sub
            End If
            If Not (LookupTables2.aiy(LookupTables2.aie)) Then
                ArcGisHelpers.ajl(EmbeddedResources.aex(137))
                Exit Sub
            End If

            Dim sTopic As String
            sTopic = EmbeddedResources.aex(50592) '"TopicName1"
            LogFile.ET_WriteLogEntry(EmbeddedResources.aex(50647), DisplayName, True) '"Start: "
            ' The conversion signals failure by returning Nothing, and in that case an error is
            ' added and failure and finish entries are logged before returning.
            pFC = ConversionFlags.Utils_FeaturesTo3DEsriTIN(pFeatLayer, pTin, sFC, bBJP, sTopic)
            If pFC Is Nothing Then
                message.AddError(2, EmbeddedResources.aex(50660) & DisplayName & sTopic) '"Failure: " & " " & sTopic
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.aex(50695) & sTopic, DisplayName, True) '" " & "Failure: " & " " & sTopic
                LogFile.ET_WriteLogEntry(EmbeddedResources.aex(50712), EmbeddedResources.aex(3394), False) '"Finish: " & " " & sTopic
                Exit Sub
            End If
            LogFile.ET_WriteLogEntry(EmbeddedResources.aex(50781), DisplayName, True) '"Success: "
            LogFile.ET_WriteLogEntry(EmbeddedResources.aex(50712), EmbeddedResources.aex(3394), False) '"Finish: "
        Catch
            ' Any exception raised during the run becomes one error message that holds the tool's
            ' display name and the exception text.
            message.AddError(2, DisplayName & EmbeddedResources.aex(51713) & Err.Description) '" has failed. "
        Finally
            ' Let Validate rebuild the parameter definitions on its next call.
            m_paramvalues = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Factory that returns a new tool instance each time it is called, so no cached parameter
    ''' state is shared between instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFeaturesTo3DEsriTIN()
    End Function
End Class
End Namespace
