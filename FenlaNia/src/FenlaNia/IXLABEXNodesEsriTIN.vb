Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that writes the nodes of an ESRI TIN to a point feature class. Parameters by
''' position: 0 input TIN, 1 output feature class, 2 output Z values.
''' </summary>
Public Class IXLABEXNodesEsriTIN
    Implements IGPFunction, IGPToolBackground

    Private pGPValue As IGPValue
    Private pParamInfo As IArray
    Private pGPUtilities As IGPUtilities = New GPUtilitiesClass

    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Nodes of ESRI TIN"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.ET_GetNameObj_FromName(17)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 360
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath + EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "ETS_NodesEsriTIN.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_NodesEsriTIN"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParameterArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass

                Dim pInTin As IGPParameterEdit = New GPParameterClass
                With pInTin
                    .DataType = New GPTinLayerType
                    .Value = New DETin
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Source File (in .tin format)"
                    .Enabled = True
                    .Name = "in_tin"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParameterArray.Add(pInTin)

                Dim pOutNodeFeatureClass As IGPParameterEdit = New GPParameterClass
                With pOutNodeFeatureClass
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = "Output File (.shp format)"
                    .Enabled = True
                    .Name = "out_nodefeatureclass"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParameterArray.Add(pOutNodeFeatureClass)

                Dim pInOutputZ As IGPParameterEdit = New GPParameterClass
                With pInOutputZ
                    .DataType = New GPBooleanType
                    .Value = New GPBoolean
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Output Z values?"
                    .Enabled = True
                    .Name = "in_outputz"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                pParameterArray.Add(pInOutputZ)

                Return pParameterArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ' A TIN layer value opens as its layer and a TIN dataset value as the TIN itself.
    Private Function OpenTin(ByVal pValue As IGPValue) As ITin
        Dim pObj As Object = pGPUtilities.OpenDataset(pValue)
        If TypeOf pObj Is ITinLayer Then Return CType(pObj, ITinLayer).Dataset
        Return TryCast(pObj, ITin)
    End Function

    Private Function ParamValue(ByVal iIdx As Integer) As IGPValue
        Dim pValue As IGPValue = CType(pParamInfo.Element(iIdx), IGPParameter).Value
        If TypeOf pValue Is IGPVariable Then pValue = pGPUtilities.UnpackGPValue(pValue)
        Return pValue
    End Function

    ''' <summary>
    ''' Standard validation first; then index 0 gets its path normalised and index 1 is described as a
    ''' point feature class, with Z when index 2 asks for it.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pMsgs As IGPMessages = New GPMessagesClass
        Try
            pParamInfo = ParameterInfo
            pMsgs = pGPUtilities.InternalValidate(pParamInfo, paramvalues, updateValues, True, envMgr)

            For n = 0 To pParamInfo.Count - 1
                Dim pNewParamValue As IGPParameter = paramvalues.Element(n)
                pGPValue = pGPUtilities.UnpackGPValue(pNewParamValue)
                If pGPValue.IsEmpty Then Continue For
                Dim sSaveFullName As String = pGPValue.GetAsText
                If n = 0 Then
                    If pGPUtilities.Exists(pGPValue) AndAlso sSaveFullName.Contains("\") Then
                        pGPValue.SetAsText(WorkspaceTypeResolver.ET_CheckforNameAddFullPath(sSaveFullName))
                    End If
                ElseIf n = 1 Then
                    If sSaveFullName.Contains("\") Then sSaveFullName = WorkspaceTypeResolver.ET_CheckforNameAddFullPath(sSaveFullName)
                    If WorkspaceTypeResolver.ET_GetPathNameOnly(sSaveFullName) = String.Empty Then Continue For
                    ' TIN nodes are points; the clone is packed back so later tools see the schema.
                    Dim pInDef As IDEFeatureClass = CType(CType(pGPValue, IClone).Clone, IDEFeatureClass)
                    pInDef.ShapeType = esriGeometryType.esriGeometryPoint
                    Dim pZValue As IGPValue = pGPUtilities.UnpackGPValue(paramvalues.Element(2))
                    pInDef.HasZ = Not pZValue.IsEmpty AndAlso CType(pZValue, IGPBoolean).Value
                    pGPUtilities.PackGPValue(CType(pInDef, IGPValue), pNewParamValue)
                End If
            Next
            Return pMsgs
        Catch
            pMsgs.AddError(2, "Validate failed Error: Point..." + Err.Description + vbNewLine)
            Return pMsgs
        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pTin As ITin = Nothing
        Dim pOutFC As IFeatureClass
        Try
            pParamInfo = paramvalues
            ArcGisHelpers.CheckForAvailableMemory()

            '//Launch the TIN
            pGPValue = ParamValue(0)
            If pGPUtilities.Exists(pGPValue) Then pTin = OpenTin(pGPValue)
            If pTin Is Nothing Then
                message.AddError(2, CType(pParamInfo.Element(0), IGPParameter).Name + "-Cannot open the data source.  Incorect parameter or data type for the tool.")
                Exit Sub
            End If

            '//Name of the output feature class
            pGPValue = ParamValue(1)
            Dim sToolName As String = pGPValue.GetAsText
            Dim pSettings As IGeoProcessorSettings = envMgr
            If pGPUtilities.Exists(pGPValue) Then
                If pSettings.OverwriteOutput = True Then
                    message.AddWarning(sToolName + " shapefile EXISTS \ is being overwritten")
                    pGPUtilities.Delete((pGPValue))
                Else
                    message.AddError(2, sToolName + " shapefile EXISTS  \  overwrite existing files must be ""checked ON""  \  under Tools-Options-GeoProcessing-Overwrite must be set to ""Checked""")
                    Exit Sub
                End If
            End If

            '//Output Z values (False when not given)
            pGPValue = ParamValue(2)
            Dim bZ As Boolean = Not pGPValue.IsEmpty AndAlso CType(pGPValue, IGPBoolean).Value

            ArcGisHelpers.CheckForAvailableMemory()
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bShown As Boolean = ArcGisHelpers.ShowWarningMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not LookupTables2.CheckFunctionalityLevel(LookupTables2.GetLevelOfSupport()) Then
                Dim bWarned As Boolean = ArcGisHelpers.ShowWarningMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim sErrMsg As String = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)
            pOutFC = ConversionFlags.ESRITin2Nodes(pTin, sToolName, bZ, sErrMsg)
            If pOutFC Is Nothing Then
                message.AddError(2, "Error occured in running " + DisplayName + sErrMsg)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "Error occured in running " + sErrMsg, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
        Catch
            message.AddError(2, DisplayName + EmbeddedResources.GetString(7839) + Err.Description)
        End Try
    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXNodesEsriTIN()
    End Function
End Class
End Namespace
