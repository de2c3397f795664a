Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Class for the IXLABEXNodesPolygonZTIN geoprocessing tool
''' </summary>
''' <remarks></remarks>
Public Class IXLABEXNodesPolygonZTIN
    Implements IGPFunction
    Implements IGPToolBackground
#Region "Class Variables"

    
    ''' <summary>
    ''' Instance of GP value
    ''' </summary>
    ''' <remarks></remarks>
    Private pVariable As IGPValue
    ''' <summary>
    ''' Instance of array storing function arguments
    ''' </summary>
    ''' <remarks></remarks>
    Private argArray As IArray
    ''' <summary>
    ''' Instance of geoprocessing utilities object
    ''' </summary>
    ''' <remarks></remarks>
    Private gpUtilities As IGPUtilities = New GPUtilitiesClass

#End Region

    ''' <summary>
    ''' True if the tool can run in the background, else false.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter ignores its value, so the helper's answer always decides whether the tool
            ' can run in the background.
            Return ArcGisHelpers.ET_GetCanRunInBackground()
        End Get
        Set(Value As Boolean)

        End Set
    End Property
    
    ''' <summary>
    ''' GP function display name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property DisplayName As String Implements IGPFunction.DisplayName
        Get
            Return My.Resources.IXLABEXNodesPolygonZTIN_DisplayName
        End Get
    End Property

    ''' <summary>
    ''' Full name of gp tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property FullName As IName Implements IGPFunction.FullName
        Get
            Dim ptrName As Integer = 20
            Dim toolName As IName = NameFactory.GetToolName(ptrName)
            Return toolName
        End Get
    End Property

    ''' <summary>
    '''  Help topic id in .chm file
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property HelpContext As Integer Implements IGPFunction.HelpContext
        Get
            Return 360
        End Get
    End Property

    ''' <summary>
    ''' .chm filename
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property HelpFile As String Implements IGPFunction.HelpFile
        Get
            ' The directory path is joined with no separator, so the resource value has to begin
            ' with a path separator.
            Return My.Application.Info.DirectoryPath & My.Resources.IXLABEXNodesPolygonZTIN_HelpFile
        End Get
    End Property

    ''' <summary>
    ''' Metadata file name of gp tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property MetadataFile As String Implements IGPFunction.MetadataFile
        Get
            Return My.Resources.IXLABEXNodesPolygonZTIN_MetadataFile
        End Get
    End Property

    ''' <summary>
    ''' Internal name of gp tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property Name As String Implements IGPFunction.Name
        Get
            Return My.Resources.IXLABEXNodesPolygonZTIN_Name
        End Get
    End Property

    ''' <summary>
    ''' CLSID of tool specific user interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property DialogCLSID As UID Implements IGPFunction.DialogCLSID
        Get
            'no tool specific UI
            Return Nothing
        End Get
    End Property

    ''' <summary>
    '''  Method for accessing tool specific renderer
    ''' </summary>
    ''' <param name="pParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        'no tool specific renderer
        Return Nothing
    End Function
    
    ''' <summary>
    ''' Validate that the tool is licensed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.ET_IsLicensed()
    End Function


    '-----------------------------------------------------
    'Parameters List
    '1. Input polygon feature layer with Z values (Layer)
    '2. Output feature class (Feature Class)
    '3. Save results in workspace (Boolean)

    ''' <summary>
    ''' List of tool arguments
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property ParameterInfo As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' The order of the Add calls fixes the indexes 0, 1 and 2 that Validate and
                ' Execute read, so the parameters must not be reordered.
                Dim pParamArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pParams As IGPParameterEdit
                Dim pFCDomain As IGPFeatureClassDomain

                'In_Feature - input polygon feature with z values
                pParams = New GPParameter
                pFCDomain = New GPFeatureClassDomain
                ' The domain limits the input layer to polygon geometry.
                pFCDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParams.DataType = New GPFeatureLayerType
                pParams.Domain = pFCDomain
                pParams.Value = New GPFeatureLayer
                pParams.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParams.DisplayName = My.Resources.IXLABEXNodesPolygonZTIN_Param1
                pParams.Name = My.Resources.IXLABEXNodesPolygonZTIN_Param1_Name
                pParams.Enabled = True
                pParams.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pParamArray.Add(pParams)

                'Param2 - output feature class
                pParams = New GPParameter
                pParams.DataType = New DEFeatureClassType
                pParams.Value = New DEFeatureClass
                pParams.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParams.DisplayName = My.Resources.IXLABEXNodesPolygonZTIN_Param2
                pParams.Enabled = True
                pParams.Name = My.Resources.IXLABEXNodesPolygonZTIN_Param2_Name
                pParams.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParams)

                'Param3 - save results in workspace
                pParams = New GPParameter
                pParams.DataType = New GPBooleanType
                pParams.Value = New GPBoolean
                pParams.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParams.DisplayName = My.Resources.IXLABEXNodesPolygonZTIN_Param3
                pParams.Enabled = True
                pParams.Name = My.Resources.IXLABEXNodesPolygonZTIN_Param3_Name
                pParams.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParams)

                Return pParamArray
            Catch
                ' Any failure while building the list returns Nothing instead of raising an error.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Validate user-inputs
    ''' </summary>
    ''' <param name="paramvalues"></param>
    ''' <param name="updateValues"></param>
    ''' <param name="envMgr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        ' This stays Nothing until DecodeFeatureLayer fills it from a non-empty first parameter.
        Dim pFeatClass As IFeatureClass = Nothing '3d feature class with the points

        'Validate input
        Dim i As Integer
        Dim pGPMessage As IGPMessage
        Dim gpMessages As IGPMessages = New GPMessages
        Dim pGPParam As IGPParameter
        Dim pGPParamvar As IGPParameter
        Dim sPath As String
        Dim s_ET_SettingsValues As String = String.Empty

        Try

            'Get parameter array
            If argArray Is Nothing Then
                ' The parameter list is built once and cached.
                argArray = Me.ParameterInfo
            End If

            'Check all parameters
            gpMessages = gpUtilities.InternalValidate(argArray, paramvalues, updateValues, True, envMgr)


            'Point Feature Class
            For i = 0 To argArray.Count - 1

                pGPParam = CType(argArray.Element(i), IGPParameter) 'esriGPParameterDirectionInput is value 0
                pGPParamvar = CType(paramvalues.Element(i), IGPParameter)
                pVariable = gpUtilities.UnpackGPValue(pGPParamvar)
                
                pGPMessage = gpMessages.GetMessage(i)

                ' Empty values skip the tool-specific checks below.
                If pVariable.IsEmpty Then
                    ' If no value is provided, no need to do any other validation
                    Continue For
                End If
                
                Select Case i

                    Case 0 'esriGPParameterDirectionInput = 0
                        'Exists and parent directory exists
                        If (gpUtilities.Exists(pVariable)) Then

                            'If Path contains environment settings, substitute them
                            sPath = pVariable.GetAsText
                            ' The environment-setting placeholder is replaced before decoding so
                            ' that the path can resolve, and SetAsText writes the resolved path
                            ' back into the value.
                            If sPath.Contains(My.Resources.ET_EnvSetting_In_Progress) Then
                                sPath = WorkspaceTypeResolver.ET_ReplaceEnvSettings(sPath)
                                Dim status As IGPMessage = pVariable.SetAsText(sPath)
                            End If

                            Call gpUtilities.DecodeFeatureLayer(pVariable, pFeatClass, Nothing)

                            'need to check that input feature class has z values to get a message if it hasn't
                            If Not (ArcGisHelpers.ET_FCHasZ(pFeatClass)) Then
                                ' ReplaceError at index i puts the message on the input parameter.
                                ' Exit For then stops the loop, so the output schema below is not
                                ' set.
                                gpMessages.ReplaceError(i, 2, pGPParam.DisplayName & My.Resources.ET_NoZValues)
                                Exit For
                            End If

                        End If

                    Case 1 'esriGPParameterDirectionOutput = 1

                        Dim sOutputTextLayer As String = pVariable.GetAsText

                        ' The substituted text is used only to find the layer name and is not
                        ' written back into the value.
                        If sOutputTextLayer.Contains(My.Resources.ET_EnvSetting_In_Progress) Then
                            sOutputTextLayer = WorkspaceTypeResolver.ET_ReplaceEnvSettings(sOutputTextLayer)
                        End If

                        Dim sLayerName As String = WorkspaceTypeResolver.ET_ExtractLayer(sOutputTextLayer)

                        ' Without a layer name there is nothing to describe, so the output schema
                        ' is left unchanged.
                        If sLayerName = String.Empty Then
                            Continue For
                        End If

                        'Add Extract to the structure of the layer fields
                        Dim pFields As IFields = Nothing

                        ' The collection starts empty, so the lookup returns -1 and the source
                        ' field is added as a small integer.
                        Dim pFieldsEdit As IFieldsEdit = New Fields
                        pFields = pFieldsEdit

                        'Add the extract's Source field 
                        Dim sFld As Long = pFieldsEdit.FindField(My.Resources.ET_XYZSource)
                        If sFld = -1 Then
                            Dim pField As IFieldEdit = New Field
                            pField.Name = My.Resources.ET_XYZSource
                            pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger
                            pFieldsEdit.AddField(pField)

                        End If

                        'Set pVariable to the output layer with the additional Extract field
                        Dim pClone As IClone = CType(pVariable, IClone)
                        ' The schema changes go onto a clone, and PackGPValue below stores that
                        ' clone in the parameter.
                        pVariable = CType(pClone.Clone, IGPValue)
                        Dim pOutFC As IDEFeatureClass = CType(pVariable, IDEFeatureClass)
                        ' The output is described as polyline geometry, to match the
                        ' polyline-based conversion called in Execute.
                        pOutFC.ShapeType = esriGeometryType.esriGeometryPolyline
                        Dim pOutDETable As IDETable = CType(pOutFC, IDETable)
                        pOutDETable.Fields = pFields
                        pVariable = CType(pOutDETable, IGPValue)

                        ' Writing the described value back lets later tools see the output's
                        ' geometry type and fields before the tool runs.
                        Call gpUtilities.PackGPValue(pVariable, pGPParamvar)

                    Case 2
                        ' The boolean parameter needs no extra check.
                        Exit For
                End Select

            Next

            Return gpMessages

        Catch ex As Exception
            ' Errors are returned as tool messages instead of being thrown; Err.Description holds
            ' the message of the caught exception.
            gpMessages.AddError(2, My.Resources.IXLABEXError & CType(Err.Description, String) & My.Resources.IXLABEXErrorContent)
            Return gpMessages
        End Try
    End Function

    ''' <summary>
    ''' Gp tool execute function
    ''' </summary>
    ''' <param name="paramvalues"></param>
    ''' <param name="trackcancel"></param>
    ''' <param name="envMgr"></param>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
      
        Try
            Dim argArray As IArray = paramvalues

            'Start Script
            '-----------------------------------------------------------------------

            'Check for a correct license on the current machine
            Call ArcGisHelpers.ET_CheckLicense()
            
            Dim pGPParam As IGPParameter
            Dim pGPParamVar As IGPVariable
            Dim pGPBool As IGPBoolean

            'Get input layer object
            Dim pFeatClass As IFeatureClass = Nothing

            Dim pOutputFC As IFeatureClass = Nothing
            
            '-----------------------------------------------------------------------
            'Get Parameters

            'Param 1 - Input polygon feature class with Z values
            pGPParam = argArray.Element(0)
            pVariable = pGPParam.Value

            ' The value can be a variable that wraps the real value, and it is unpacked only in
            ' that case. The same pattern is repeated for each parameter below.
            pGPParamVar = TryCast(pVariable, IGPVariable)

            If pGPParamVar IsNot Nothing Then
                pVariable = gpUtilities.UnpackGPValue(pVariable)
            End If
            
            'Decode feature layer
            Call gpUtilities.DecodeFeatureLayer(pVariable, pFeatClass, Nothing)

            'Param 2 - output feature class
            pGPParam = argArray.Element(1)
            pVariable = pGPParam.Value
            pGPParamVar = TryCast(pVariable, IGPVariable)
            If pGPParamVar IsNot Nothing Then
                pVariable = gpUtilities.UnpackGPValue(pVariable)
            End If

            'path of output fc
            Dim sOutput As String = pVariable.GetAsText() 'output fc
            
            'If FC doesn't exist or if it's overwritable then delete it
            Dim pGpGeoSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted only when the environment allows overwriting, so that
            ' the conversion can create the class under the same name.
            If gpUtilities.Exists(pVariable) Then
                If pGpGeoSettings.OverwriteOutput = True Then
                    message.AddWarning(sOutput & My.Resources.ET_OverwritingExistingData)
                    Call gpUtilities.Delete(pVariable)
                Else
                    'The fc exists and overwrite option is not set
                    message.AddError(2, sOutput & My.Resources.ET_DataAlreadyExists)
                    Exit Sub
                End If
            End If

            'Param 3 - save outputs in selected workspace
            pGPParam = argArray.Element(2)
            pVariable = pGPParam.Value
            pGPParamVar = TryCast(pVariable, IGPVariable)
            If pGPParamVar IsNot Nothing Then
                pVariable = gpUtilities.UnpackGPValue(pVariable)
            End If

            ' The third parameter is read as a GP boolean that tells the conversion whether to
            ' save results in the workspace.
            pGPBool = pVariable
            Dim bWorkspaceResultsBool As Boolean = pGPBool.Value

            '-----------------------------------------------------------------------

            'Check for a correct license on the current machine
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' A failed check ends the run through ET_GPExit before the start entry is logged
                ' or any conversion happens. These checks run after the overwrite step, so an
                ' output deleted above stays deleted.
                Call ArcGisHelpers.ET_GPExit(My.Resources.ET_InvalidLicense)
                Exit Sub
            End If

            ' The second check requires that the licence level reported by the lookup tables is
            ' available.
            If Not LookupTables2.ET_IsLevelAvailable(LookupTables2.ET_GetLicenseLevel()) Then
                Call ArcGisHelpers.ET_GPExit(My.Resources.ET_InvalidLicense)
                Exit Sub
            End If

            'Start Script
            '-----------------------------------------------------------------------

            'Convert the polygons to nodes
            Dim strMessage As String
            Dim pVerticesFeatClass As IFeatureClass
            ' strMessage goes into the conversion call, and on failure it is added to the error
            ' message and to the log entry.
            strMessage = My.Resources.ET_GPMessage
            'Write start message
            Call LogFile.ET_WriteLogEntry(My.Resources.ET_StartGP, DisplayName, True)

            ' A result of Nothing means the conversion failed.
            pVerticesFeatClass = ConversionFlags.ET_ConvertPolygonToNodesPolyLine(pFeatClass, sOutput, bWorkspaceResultsBool, strMessage)
            
            If pVerticesFeatClass Is Nothing Then
                ' The error is reported through the messages instead of being thrown, so the
                ' geoprocessing framework marks the run as failed.
                message.AddError(2, My.Resources.ET_ProgramError & DisplayName & strMessage)
                'Write log file message
                strMessage = ArcGisHelpers.ET_GetVerString & My.Resources.ET_GPAddError & strMessage
                Call LogFile.ET_WriteLogEntry(strMessage, DisplayName, True)

                ' The procedure-end entry is written on both the failure path and the success
                ' path, so every logged run gets a closing line.
                strMessage = My.Resources.ET_GPProcedureEnd
                Call LogFile.ET_WriteLogEntry(strMessage)
                Exit Sub
            Else
                'Write Log File Message
                strMessage = My.Resources.ET_EndGP
                Call LogFile.ET_WriteLogEntry(strMessage, DisplayName, True)
                strMessage = My.Resources.ET_GPProcedureEnd
                Call LogFile.ET_WriteLogEntry(strMessage)
            End If

            '------End of the script---------------------------------------------------

        Catch
            ' Every exception is caught here and turned into an error message, so nothing
            ' propagates to the caller.
            message.AddError(2, DisplayName & My.Resources.ET_GPProgramError & CType(Err.Description, String))
        End Try
    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXNodesPolygonZTIN()
    End Function
End Class
End Namespace
