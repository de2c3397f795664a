Option Explicit On

Imports System
Imports System.Text
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' ET_GPVolumeOfPolygonZTIN
''' An ArcGIS Geoprocessing Custom Function
''' </summary>
''' <remarks></remarks>
Public Class IXLABEXVolumeOfPolygonZTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "Private Variables"
    'private member variables
    Private gpValue As ESRI.ArcGIS.Geodatabase.IGPValue
    Private gpParameterInfo As ESRI.ArcGIS.esriSystem.IArray
    Private gpUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass

#End Region

    Public Sub New()
    End Sub

#Region "IGPFunction Members"
    ''' <summary>
    ''' The setter is ignored. Background support is decided only by
    ''' ArcGisHelpers.ET_CanRunInBackground.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
            ' do nothing
        End Set
    End Property

    ''' <summary>
    ''' DisplayName property - This name is shown in the GeoProcessing ToolBox.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(28595)
        End Get
    End Property

    ''' <summary>
    ''' FullName property  - must be fully qualified i.e. MyToolboxName.MyToolName
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            'add the name of our GP tool to the tool's name object
            Return CType(NameFactory.GetName(42), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    ''' <summary>
    ''' HelpContext property
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 400
        End Get
    End Property

    ''' <summary>
    ''' HelpFile property - .chm file preferred for ArcGIS 9.1, per ESRI
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    ''' <summary>
    ''' MetadataFile property - used by ESRI to build command and tool help at 9.2 and later
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(67123)
        End Get
    End Property

    ''' <summary>
    ''' Name property - no spaces allowed
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14388)
        End Get
    End Property

    ''' <summary>
    ''' DialogCLSID property -  specifies the UID for the corresponding dialog
    ''' use uid of the dialog class
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' uid of the function 
            ' specifies a corresponding dialog (optional) if implemented
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' GetRenderer - Specifies the renderer to be used for a given layer parameter referenced in this function
    ''' </summary>
    ''' <param name="pParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    '''<summary>Determines if the Function is licensed for execution.</summary>
    '''
    '''<returns>A Boolean.</returns>
    '''
    '''<remarks>
    '''<para>Use this property to indicate whether the Function is available for execution based on the dynamic evaluation of the license 
    '''levels specified in the Function metadata. For example, if the execution of a Function requires a Spatial Analyst license, then there 
    '''is no need to limit the exposure of that Function only to a toolboxe (in the ToolboxControl Windows Form Control) that is available 
    '''only when the license is checked out. Availability of the toolbox and its tool can be set to dynamically check the spatial analyst 
    '''license. This way, users without the spatial analyst extension can still gain access to the Function and get the benefit of the error 
    '''message returned.</para>
    '''
    '''<para>A geoprocessing task on the server, or independent of ArcCatalog (or ArcMap) and having access to the metadata within the file
    ''' system, can call the static method GPUtilities.IsLicensed(pFunctionImplementation) to call this method internally.</para>
    '''</remarks>
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.HasValidLicense()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get

            Try
                Dim paramArr As ESRI.ArcGIS.esriSystem.IArray
                paramArr = New ESRI.ArcGIS.esriSystem.Array
                ' PARAMETERS
                ' input Parameters

                ' Likely Input Parameter
                Dim par_InputTIN As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
                par_InputTIN = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Dim gpFeatureClassDomain As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain
                gpFeatureClassDomain = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomainClass
                With gpFeatureClassDomain
                    ' Only polygon feature classes pass this domain. Whether the layer has Z is
                    ' checked separately in Validate.
                    .AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon)
                End With
                With par_InputTIN
                    .DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                    .Domain = gpFeatureClassDomain
                    .Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetString(50849)
                    .Name = EmbeddedResources.GetString(50876)
                    .Enabled = True
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(par_InputTIN)

                ' Likely Output Parameter

                Dim par_OutputFile As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
                par_OutputFile = New ESRI.ArcGIS.Geoprocessing.GPParameter
                With par_OutputFile
                    ' The output is a file data element. Execute uses its text directly as a file
                    ' system path.
                    .DataType = New ESRI.ArcGIS.DataSourcesFile.DEFileTypeClass
                    .Value = New ESRI.ArcGIS.DataSourcesFile.DEFileClass
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = EmbeddedResources.GetString(66445)
                    .Enabled = True
                    .Name = EmbeddedResources.GetString(66478)
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(par_OutputFile)


                ' Flange Parameters 

                Dim par_Flange As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
                par_Flange = New ESRI.ArcGIS.Geoprocessing.GPParameter
                With par_Flange
                    .DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                    .Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetString(63351)
                    .Enabled = True
                    .Name = EmbeddedResources.GetString(63351)
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(par_Flange)

                Return paramArr
            Catch
                ' Any failure while building the definitions gives Nothing rather than a partial
                ' array.
                Return Nothing
            End Try

        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pInputTIN As IFeatureClass = Nothing

        Dim gpMessages As IGPMessages = New GPMessages
        Try

            ' The definitions are built once and cached. Their order (0 layer, 1 report file, 2
            ' flange) must match the Select Case below and the Element indices in Execute.
            If gpParameterInfo Is Nothing Then gpParameterInfo = Me.ParameterInfo
            'Method 1:--by calling internal validate
            gpMessages = gpUtilities.InternalValidate(gpParameterInfo, paramvalues, updateValues, True, envMgr)

            ' (optional) add basic data element checks here before returning the messages back to ArcGIS
            For i As Integer = 0 To gpParameterInfo.Count - 1 Step 1
                'Populate Parameter values from User input
                Dim pGPParam As IGPParameter = DirectCast(gpParameterInfo.Element(i), IGPParameter)
                ' The values are read by the same index as the definitions, so both arrays must
                ' have the same order and count.
                Dim pParamValue As IGPParameter = DirectCast(paramvalues.Element(i), IGPParameter)
                gpValue = gpUtilities.UnpackGPValue(pParamValue)

                ' InternalValidate leaves one message per parameter at index i. ReplaceError and
                ' ReplaceWarning overwrite that slot rather than adding a new one.
                Dim gpMessage As IGPMessage = gpMessages.GetMessage(i)

                ' Empty values are skipped here. Whether a required value is missing is left to
                ' InternalValidate.
                If Not gpValue.IsEmpty() Then
                    Select Case i
                        Case 0   ' TIN Layer check for Z-Enabled
                            If gpUtilities.Exists(gpValue) Then
                                Dim sPath As String = gpValue.GetAsText


                                ' check for and handle the case where this "layer" is not in the TOC
                                If sPath.Contains(EmbeddedResources.GetString(49799)) Then
                                    sPath = WorkspaceTypeResolver.StripToLayerName(sPath)
                                    Dim x = gpValue.SetAsText(sPath)
                                End If

                                ' pInputTIN is filled by reference. The Exists check above means
                                ' decoding is only tried on data that is there.
                                gpUtilities.DecodeFeatureLayer(gpValue, pInputTIN, Nothing)

                                ' error if the layer is not Z-enabled
                                If Not ArcGisHelpers.ET_FCHasZ(pInputTIN) Then
                                    ' Exit For stops checking the remaining parameters, so the
                                    ' report file keeps whatever message InternalValidate gave it.
                                    gpMessages.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, pGPParam.DisplayName & EmbeddedResources.GetString(50903))
                                    Exit For
                                End If

                            End If

                        Case 1
                            If gpUtilities.Exists(gpValue) Then
                                ' An existing report file is only a warning, because Execute
                                ' appends a new block to it rather than failing.
                                gpMessages.ReplaceWarning(i, pGPParam.DisplayName & EmbeddedResources.GetString(66495))
                            End If
                    End Select
                End If

            Next

            Return gpMessages
        Catch
            ' Any error is returned as a message carrying Err.Description instead of being thrown,
            ' so ArcGIS still gets a messages object. This includes a Nothing from ParameterInfo,
            ' which makes Count throw.
            gpMessages.AddError(esriGPMessageType.esriGPMessageTypeError, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return gpMessages
        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Try

            Dim pInputTIN As IFeatureClass = Nothing
            Dim gpParam As IGPParameter
            ' From here a local holds this run's values, so the cached definitions in the field
            ' stay as they are for a later Validate on the same instance.
            Dim gpParameterInfo As ESRI.ArcGIS.esriSystem.IArray = paramvalues

            ArcGisHelpers.ET_CheckOutExtension()

            ' Get the input TIN 
            gpParam = DirectCast(gpParameterInfo.Element(0), IGPParameter)
            gpValue = gpParam.Value
            ' A parameter may hold an IGPVariable instead of the value itself. UnpackGPValue
            ' returns the value behind it, and the same step is repeated for each parameter.
            If TypeOf gpValue Is IGPVariable Then
                gpValue = gpUtilities.UnpackGPValue(gpValue)
            End If

            gpUtilities.DecodeFeatureLayer(gpValue, pInputTIN, Nothing)

            ' ==== Output path  ====================================================================================
            gpParam = DirectCast(gpParameterInfo.Element(1), IGPParameter)
            gpValue = gpParam.Value
            If TypeOf gpValue Is IGPVariable Then
                gpValue = gpUtilities.UnpackGPValue(gpValue)
            End If
            Dim sOutputFile As String = gpValue.GetAsText

            ' Get the Flange size 
            gpParam = DirectCast(gpParameterInfo.Element(2), IGPParameter)
            gpValue = gpParam.Value
            If TypeOf gpValue Is IGPVariable Then
                gpValue = gpUtilities.UnpackGPValue(gpValue)
            End If

            ' CDbl reads the text with the current culture. Non-numeric text throws and ends up in
            ' the outer Catch as a GP error.
            Dim flange As Double = CDbl(gpValue.GetAsText)

            ' ====================================================================================================

            ' === QUICK CHECKS =================================
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ReportNoSAorBasic(EmbeddedResources.GetString(137))
                Return
            End If

            If Not LookupTables2.ET_CheckMinimumLevel(LookupTables2.GetLicenseLevel()) Then
                ArcGisHelpers.ReportNoSAorBasic(EmbeddedResources.GetString(137))
                Return
            End If

            '  ================================================

            Dim sMsgFailed As String = EmbeddedResources.GetString(50592)
            Dim sTxt As String

            sTxt = EmbeddedResources.GetString(50647)
            LogFile.ET_WriteLogEntry(sTxt, Me.DisplayName, True)

            Dim bRes As Boolean

            ' Get the Elevation information

            Dim FootprintArea As Double
            Dim VolumeCut As Double
            Dim VolumeFill As Double
            Dim VolumeTotal As Double

            ' Total, cut, fill and footprint area are filled by reference. They are only used when
            ' the call returns True.
            bRes = TinVolumeCalculator.ET_VolumeOfETTin(pInputTIN, flange, VolumeTotal, VolumeCut, VolumeFill, FootprintArea)

            ' The report file is only touched on success. On failure a GP error and log entries
            ' are written and the file stays as it was.
            If bRes = True Then

                ' only write to the log if the run was successful
                Dim fileInfo As New System.IO.FileInfo(sOutputFile)

                ' Both branches write the same six lines in the same order: flange, cut, total,
                ' footprint area, fill, then a closing line. Each run adds one such block, so keep
                ' the two blocks in step if either changes.
                If Not fileInfo.Exists Then

                    Using sNew As System.IO.StreamWriter = IO.File.CreateText(sOutputFile)
                        ' CStr formats with the current culture, so the decimal separator in the
                        ' file depends on the machine. For example, 1234.5 can be written as
                        ' "1234,5".
                        sNew.WriteLine(EmbeddedResources.GetString(66633) & CStr(flange))
                        sNew.WriteLine(EmbeddedResources.GetString(66648) & CStr(VolumeCut))
                        sNew.WriteLine(EmbeddedResources.GetString(66677) & CStr(VolumeTotal))
                        sNew.WriteLine(EmbeddedResources.GetString(66706) & CStr(FootprintArea))
                        sNew.WriteLine(EmbeddedResources.GetString(66731) & CStr(VolumeFill))
                        sNew.WriteLine(EmbeddedResources.GetString(66756))


                        sNew.Close()
                    End Using
                    fileInfo = New System.IO.FileInfo(sOutputFile)


                Else

                    ' AppendText adds to the end of the existing file. Earlier blocks are kept,
                    ' never rewritten.
                    Using sEnd As System.IO.StreamWriter = IO.File.AppendText(sOutputFile)
                        sEnd.WriteLine(EmbeddedResources.GetString(66633) & CStr(flange))
                        sEnd.WriteLine(EmbeddedResources.GetString(66648) & CStr(VolumeCut))
                        sEnd.WriteLine(EmbeddedResources.GetString(66677) & CStr(VolumeTotal))
                        sEnd.WriteLine(EmbeddedResources.GetString(66706) & CStr(FootprintArea))
                        sEnd.WriteLine(EmbeddedResources.GetString(66731) & CStr(VolumeFill))
                        sEnd.WriteLine(EmbeddedResources.GetString(66756))

                        sEnd.Close()
                    End Using

                End If

                sTxt = EmbeddedResources.GetString(50781)
                LogFile.ET_WriteLogEntry(sTxt, Me.DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Return
            Else

                message.AddError(esriGPMessageType.esriGPMessageTypeError, EmbeddedResources.GetString(50660) & Me.DisplayName & sMsgFailed)
                sTxt = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sMsgFailed
                LogFile.ET_WriteLogEntry(sTxt, Me.DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            End If

        Catch
            ' Any exception in Execute becomes a GP error that includes Err.Description. A bad
            ' flange text or an unwritable report path also ends up here.
            message.AddError(esriGPMessageType.esriGPMessageTypeError, Me.DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
            Return
        End Try
    End Sub

#End Region

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVolumeOfPolygonZTIN()
    End Function
End Class
End Namespace
