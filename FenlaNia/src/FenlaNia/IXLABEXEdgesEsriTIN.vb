' Defines a geoprocessing tool that reads a TIN and writes its edges to a polyline shapefile.
' ParameterInfo declares four parameters in a fixed order: input TIN, output feature class,
' overwrite flag and unit system. Validate and Execute both read the parameters by that position.
' Validate runs the standard checks, expands the input path and attaches a polyline schema with
' extra fields to the output value, so the dialog can show it before the tool runs. Execute opens
' the TIN from a dataset or a layer, applies the environment's overwrite setting, passes two
' gating checks, then calls ConversionFlags.ET_GPCreateEsriTINEdges and writes log entries around
' that call.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing function that can also report whether it runs in the background; the shared
''' IXLABEXTool factory at the end returns a fresh instance.
''' </summary>
Public Class IXLABEXEdgesEsriTIN
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch slot overwritten for each parameter in Validate's loop and in each step of Execute,
    ''' so it only holds whatever value was unpacked last.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Validate fills this lazily from ParameterInfo.
    ''' </summary>
    Private pParamInfo As IArray
    ''' <summary>
    ''' One utilities object per instance, used for standard validation, unpacking and packing
    ''' values, existence checks, opening datasets, decoding layers and deleting outputs.
    ''' </summary>
    Private pGPUtilities As IGPUtilities = New GPUtilitiesClass


    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The setter below discards its value, so this getter always answers from the helper.
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(21311)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.ET_GetNameObj_FromName(15)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 350
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The application directory and the resource string are joined directly, with no
            ' separator inserted between them.
            Return My.Application.Info.DirectoryPath + EmbeddedResources.GetString(12139)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(49802)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(13059)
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

    ''' <summary>
    ''' Builds a new array on every call, and the order of the Add calls is the index contract that
    ''' Validate and Execute rely on. Any exception returns Nothing rather than a partly filled
    ''' array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass

                Dim in_pointTinFile As IGPParameterEdit = New GPParameterClass
                With in_pointTinFile
                    .DataType = New DETinType
                    ' This second assignment replaces DETinType, so the declared type is
                    ' GPTinLayerType; Validate and Execute still accept values of either type
                    ' name.
                    .DataType = New GPTinLayerType
                    .Value = New DETin
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Source File (in .tin format)"
                    .Enabled = True
                    .Name = "in_pointtinfile"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                parameterArray.Add(in_pointTinFile)

                'Create the out_edgefeatureclass parameter
                Dim out_edgeFeatureClass As IGPParameterEdit = New GPParameterClass
                With out_edgeFeatureClass
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = "Output File (.shp format)"
                    .Enabled = True
                    .Name = "out_edgefeatureclass"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                parameterArray.Add(out_edgeFeatureClass)

                Dim inireplacefile As IGPParameterEdit = New GPParameterClass
                With inireplacefile
                    .DataType = New GPBooleanType
                    .Value = New GPBoolean
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Overwrite output?"
                    .Enabled = True
                    .Name = "in_replacefile"
                    ' Execute passes this flag to the creation routine, but whether an existing
                    ' output gets deleted is decided by the environment's OverwriteOutput setting,
                    ' not by this value.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                parameterArray.Add(inireplacefile)

                'Create the ini_unitsystem parameter
                Dim ini_unitsystem As IGPParameterEdit = New GPParameterClass
                With ini_unitsystem
                    .DataType = New GPStringType
                    .Value = New GPString
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Unit System for output (XY, and Z)"
                    .Enabled = True
                    .Name = "ini_unitsystem"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' Each code's value equals its name, so the text Execute reads back is one of
                    ' these four strings whenever the domain is respected.
                    Dim domain As IGPCodedValueDomain = New GPCodedValueDomain
                    domain.AddStringCode("Auto", "Auto")
                    domain.AddStringCode("English", "English")
                    domain.AddStringCode("Metric", "Metric")
                    domain.AddStringCode("Unknown", "Unknown")
                    .Domain = domain
                End With
                parameterArray.Add(ini_unitsystem)

                Return parameterArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Starts from the framework's standard messages and only adjusts them for the input and output
    ''' parameters; the other two get nothing beyond the standard checks.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim FC As IFeatureClass = Nothing
        Dim pMsg As IGPMessage
        Dim msgs As IGPMessages = New GPMessagesClass
        Dim newParamValue As IGPParameter
        Dim pParam As IGPParameter
        newParamValue = Nothing
        Dim strSaveToPath As String = String.Empty

        Try
            ' Cached on first use, so later calls compare values against the same definition
            ' objects.
            If pParamInfo Is Nothing Then pParamInfo = ParameterInfo

            ' First call standard validation (mandatory for standard behavior e.g. check for required values)
            msgs = pGPUtilities.InternalValidate(pParamInfo, paramvalues, updateValues, True, envMgr)
            ' Explicitely test if the input dataset exists on disk
            Dim n As Integer = 0

            ' Pairs definition n with value n and message n, so paramvalues must hold at least as
            ' many elements as ParameterInfo returns, and ReplaceError(n, ...) targets that same
            ' parameter's message.
            For n = 0 To pParamInfo.Count - 1
                pParam = pParamInfo.Element(n)
                newParamValue = paramvalues.Element(n)
                pGPValue = pGPUtilities.UnpackGPValue(newParamValue)
                pMsg = msgs.GetMessage(n)
                ' Empty values are skipped here, which leaves any "required" error from
                ' InternalValidate in place.
                If pGPValue.IsEmpty Then Continue For
                If n = 0 Then
                    'In the Validate function for the tool, check if the file exists. 
                    If Not pGPUtilities.Exists(pGPValue) Then Continue For

                    Dim sSaveFullName As String = pGPValue.GetAsText
                    ' Only text containing a backslash is treated as a path and expanded; the
                    ' expanded text is written back into the value itself.
                    If sSaveFullName.Contains("\") = True Then
                        sSaveFullName = WorkspaceTypeResolver.ET_CheckforNameAddFullPath(sSaveFullName)
                        Dim vRetVal As Object = pGPValue.SetAsText(sSaveFullName)
                    End If
                    ' Type is judged by name, matching the two names Execute knows how to open.
                    If pGPValue.DataType.Name = "GPTinLayerType" Or _
                        pGPValue.DataType.Name = "DETinType" Then
                        Continue For
                    Else
                        ' Any other input type replaces the standard message with an error.
                        msgs.ReplaceError(n, esriGPMessageType.esriGPMessageTypeError, pParam.Name + "INVALID SOURCE SELECTED")
                        Continue For
                    End If
                ElseIf n = 1 Then
                    Dim sSaveFullName As String = pGPValue.GetAsText
                    If sSaveFullName.Contains("\") = True Then
                        sSaveFullName = WorkspaceTypeResolver.ET_CheckforNameAddFullPath(sSaveFullName)
                    End If
                    ' If no directory part can be derived from the output text, no schema is
                    ' attached and the value stays as the user entered it.
                    Dim directoryFullName As String = WorkspaceTypeResolver.ET_GetPathNameOnly(sSaveFullName)

                    If directoryFullName = String.Empty Then Continue For

                    '//---Add in the additional fields to the output .shp file created
                    Dim pFields As IFields = Nothing
                    Dim pfld As IFieldEdit
                    Dim pFieldsEdit As IFieldsEdit = Nothing

                    ' The collection is brand new, so every FindField below returns -1 and all
                    ' five fields are added. The checks only matter if two resource names
                    ' coincide, in which case the second is not added twice.
                    pFields = New Fields
                    Dim pFieldsReturn As IFields
                    pFieldsReturn = pFields
                    If Not pFieldsReturn Is Nothing Then pFieldsEdit = pFields

                    Dim fieldindex As Long
                    ' Adds four Double fields and one String field, the fourth one.
                    fieldindex = pFieldsEdit.FindField(EmbeddedResources.GetString(50188))
                    If fieldindex = -1 Then
                        pfld = New Field
                        pfld.Name = EmbeddedResources.GetString(50188)
                        pfld.Type = esriFieldType.esriFieldTypeDouble
                        pFieldsEdit.AddField(pfld)
                    End If

                    fieldindex = pFieldsEdit.FindField(EmbeddedResources.GetString(50209))
                    If fieldindex = -1 Then
                        pfld = New Field
                        pfld.Name = EmbeddedResources.GetString(50209)
                        pfld.Type = esriFieldType.esriFieldTypeDouble
                        pFieldsEdit.AddField(pfld)
                    End If

                    fieldindex = pFieldsEdit.FindField(EmbeddedResources.GetString(50226))
                    If fieldindex = -1 Then
                        pfld = New Field
                        pfld.Name = EmbeddedResources.GetString(50226)
                        pfld.Type = esriFieldType.esriFieldTypeDouble
                        pFieldsEdit.AddField(pfld)
                    End If

                    fieldindex = pFieldsEdit.FindField(EmbeddedResources.GetString(50243))
                    If fieldindex = -1 Then
                        pfld = New Field
                        pfld.Name = EmbeddedResources.GetString(50243)
                        pfld.Type = esriFieldType.esriFieldTypeString
                        pFieldsEdit.AddField(pfld)
                    End If

                    fieldindex = pFieldsEdit.FindField(EmbeddedResources.GetString(11952))
                    If fieldindex = -1 Then
                        pfld = New Field
                        pfld.Name = EmbeddedResources.GetString(11952)
                        pfld.Type = esriFieldType.esriFieldTypeDouble
                        pFieldsEdit.AddField(pfld)
                    End If

                    'Return the Fields to the IGPValue
                    Dim pclone As IClone
                    ' The schema is set on a clone, not on the unpacked value. PackGPValue then
                    ' writes the clone into newParamValue, an element of paramvalues, which is how
                    ' the polyline type and fields reach the caller.
                    pclone = pGPValue
                    Dim pIGPValue As IGPValue
                    pIGPValue = pclone.Clone
                    Dim in_Def As IDEFeatureClass
                    in_Def = pIGPValue
                    in_Def.ShapeType = esriGeometryType.esriGeometryPolyline
                    Dim in_defitm As IDETable
                    in_defitm = in_Def
                    in_defitm.Fields = pFieldsEdit
                    pIGPValue = in_defitm
                    'Now need to put into paramvalues

                    pGPUtilities.PackGPValue(pIGPValue, newParamValue)
                ElseIf n = 2 Then

                ElseIf n = 3 Then
                End If
            Next

            Return msgs
        Catch
            ' Any exception adds one error carrying Err.Description and returns the messages
            ' gathered up to that point.
            msgs.AddError(2, "Validate failed Error: Point..." + Err.Description + vbNewLine)
            Return msgs
        End Try
    End Function


    ''' <summary>
    ''' Reads the four parameters by position, stops early with a message on any precondition
    ''' failure, and otherwise delegates the edge creation and logs the result.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim bcheck As IGPBoolean
        Dim boolcheck As Boolean
        Dim FC As IFeatureClass = Nothing
        Dim pTin As ITin = Nothing
        Dim outFC As IFeatureClass
        Dim in_ParamInfo As IGPParameter
        Dim outJustFCName As String
        Dim pToolName As String
        Dim p3dtin As IFeatureClass = Nothing

        pTin = Nothing
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pParamInfo As IArray = paramvalues
            ' The memory check runs once before any parameter is read and again before the gates.
            ArcGisHelpers.CheckForAvailableMemory()

            '//Launch the TIN
            in_ParamInfo = pParamInfo.Element(0)
            pGPValue = in_ParamInfo.Value
            ' Values can arrive wrapped as variables, for example from a model, so each parameter
            ' is unpacked before its type or text is used.
            If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            ' A dataset input is opened only if it exists; otherwise pTin stays Nothing and is
            ' passed on in that state. A layer input is decoded and its dataset taken. Any other
            ' type adds an error and ends the run.
            If pGPValue.DataType.Name = "DETinType" Then
                If pGPUtilities.Exists(pGPValue) Then
                    Dim tmpFeature As IDataset = pGPUtilities.OpenDataset(pGPValue)
                    pTin = tmpFeature
                End If
            ElseIf pGPValue.DataType.Name = "GPTinLayerType" Then
                Dim pTinLayer As ITinLayer = pGPUtilities.DecodeLayer(pGPValue)
                pTin = pTinLayer.Dataset
            Else
                message.AddError(2, in_ParamInfo.Name + "-Cannot open the data source.  Incorect parameter or data type for the tool.")
                Exit Sub
            End If

            '//Launch Name of Output FeatureClass (ie Edge_2.shp)
            in_ParamInfo = pParamInfo.Element(1)
            pGPValue = in_ParamInfo.Value
            If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            ' The output text is both the target path handed to the creation routine and the name
            ' shown in messages.
            pToolName = pGPValue.GetAsText
            Dim pSettings As IGeoProcessorSettings = envMgr
            ' An existing output is handled before any work starts. With OverwriteOutput on it is
            ' deleted with a warning; otherwise the run ends with an error.
            If pGPUtilities.Exists(pGPValue) Then
                If pSettings.OverwriteOutput = True Then
                    message.AddWarning(pToolName + " shapefile EXISTS \ is being overwritten")
                    pGPUtilities.Delete((pGPValue))
                Else
                    message.AddError(2, pToolName + " shapefile EXISTS  \  overwrite existing files must be ""checked ON""  \  under Tools-Options-GeoProcessing-Overwrite must be set to ""Checked""")
                    Exit Sub
                End If
            End If

            in_ParamInfo = pParamInfo.Element(2)
            pGPValue = in_ParamInfo.Value
            If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            ' Cast directly; the optional flag still yields a GPBoolean because its default Value
            ' was created as one.
            bcheck = pGPValue
            boolcheck = bcheck.Value

            '//Launch the unitsystem field
            in_ParamInfo = pParamInfo.Element(3)
            pGPValue = in_ParamInfo.Value
            If TypeOf pGPValue Is IGPVariable Then pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            Dim strunitsys As String = pGPValue.GetAsText
            ' Empty text falls back to "Auto", the first code in the domain.
            If Len(strunitsys) = 0 Then strunitsys = "Auto"

            ArcGisHelpers.CheckForAvailableMemory()
            ' Proceeds only if twice entry 5 plus entries 2 and 9 of SecondaryIndexes add up to
            ' exactly 10. Otherwise it shows a warning and returns without adding any
            ' geoprocessing message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bShown As Boolean = ArcGisHelpers.ShowWarningMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' Second gate: the support level from GetLevelOfSupport must pass
            ' CheckFunctionalityLevel, or the same warning is shown and the run ends.
            If Not LookupTables2.CheckFunctionalityLevel(LookupTables2.GetLevelOfSupport()) Then
                Dim bWarned As Boolean = ArcGisHelpers.ShowWarningMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' Also used to build the error text if creation fails.
            outJustFCName = EmbeddedResources.GetString(50592)
            Dim sflddescription As String = EmbeddedResources.GetString(50647)
            Dim sflddescriptitem As String = DisplayName
            Dim bcheckitm As Boolean = True

            ' Logged before creation, so a start entry exists even when the run fails later.
            Dim bret As Boolean = LogFile.ET_WriteLogEntry(sflddescription, sflddescriptitem, bcheckitm)

            ' Receives the TIN, the output path text, the overwrite flag and the unit system
            ' string; a Nothing result is the only failure signal checked.
            outFC = ConversionFlags.ET_GPCreateEsriTINEdges(pTin, pToolName, boolcheck, strunitsys, outJustFCName)

            ' On failure the error goes to the tool messages, a version-prefixed entry goes to the
            ' log, and the same closing entry that the success path writes is logged.
            If outFC Is Nothing Then
                message.AddError(2, "Error occured in running " + DisplayName + outJustFCName)
                Dim sToolMessage As String = ArcGisHelpers.ET_GetVerString() & "Error occured in running " + outJustFCName
                Dim sMessageDescription As String = DisplayName
                Dim bCheckboxVal As Boolean = True
                LogFile.ET_WriteLogEntry(sToolMessage, sMessageDescription, bCheckboxVal)
                Dim strFieldDescript As String = EmbeddedResources.GetString(50712)
                Dim strFieldDescriptItem As String = EmbeddedResources.GetString(3394)
                Dim bCheckitem As Boolean = False
                bret = LogFile.ET_WriteLogEntry(strFieldDescript, strFieldDescriptItem, bCheckitem)
                Exit Sub
            End If

            ' On success two entries are logged: a completion entry for this tool, then the
            ' closing entry.
            sflddescription = EmbeddedResources.GetString(50781)
            sflddescriptitem = DisplayName
            bcheckitm = True
            bret = LogFile.ET_WriteLogEntry(sflddescription, sflddescriptitem, bcheckitm)
            sflddescription = EmbeddedResources.GetString(50712)
            sflddescriptitem = EmbeddedResources.GetString(3394)
            bcheckitm = False
            bret = LogFile.ET_WriteLogEntry(sflddescription, sflddescriptitem, bcheckitm)

        Catch
            ' Any exception, including from the creation routine or logging, becomes a single
            ' error joining the display name, a resource string and Err.Description.
            message.AddError(2, DisplayName + EmbeddedResources.GetString(7839) + Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new instance each call, so each caller gets its own cached parameter definitions
    ''' and utilities object.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXEdgesEsriTIN()
    End Function
End Class
End Namespace
