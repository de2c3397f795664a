' Defines a geoprocessing tool whose run consists of a licence call, and which describes itself,
' its help and its inputs to the ArcGIS framework. The framework reads ParameterInfo for three
' optional input definitions, then calls Validate, which caches those definitions in m_paramvalues
' and pairs them by position with the supplied values, requiring at least one to be filled.
' Execute ignores the inputs; it calls LookupTables2.RL_ValidateLicense only when ProductConstants
' says licences are checked, and reports failure through the message object it receives.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
    ''' <summary>
    ''' Implements IGPToolBackground as well as IGPFunction so the framework can ask whether the
    ''' tool may run in the background.
    ''' </summary>
    Public Class ET_GPReleaseLicense
        Implements IGPFunction, IGPToolBackground

        ''' <summary>
        ''' Value unpacked from the parameter Validate is examining; each loop pass overwrites it,
        ''' so after Validate it holds the last parameter's value.
        ''' </summary>
        Private m_in_value As IGPValue
        ''' <summary>
        ''' Parameter definitions, built from ParameterInfo on the first Validate and reused
        ''' afterwards; Validate pairs them with the incoming values by position.
        ''' </summary>
        Dim m_paramvalues As IArray
        ''' <summary>
        ''' Created once in the constructor and used by Validate to run the standard checks and to
        ''' unpack parameter values.
        ''' </summary>
        Private m_gpUtilities As GPUtilities

        Public Sub New()
            m_gpUtilities = New GPUtilities
        End Sub

        ''' <summary>
        ''' The setter discards its value, so the answer always comes from
        ''' ArcGisHelpers.ET_CanRunInBackground.
        ''' </summary>
        Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
            Get
                Return ArcGisHelpers.ET_CanRunInBackground()
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return "Release Enhanced Terrain Analysis License"
            End Get
        End Property

        Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                Return NameFactory.GetIGPFullName(68)
            End Get
        End Property

        Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 2050
            End Get
        End Property

        Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The path is built from the folder of the running assembly, so the .chm file must
                ' be installed next to it.
                Return My.Application.Info.DirectoryPath & "\IXLABEX_Methods.chm"
            End Get
        End Property

        Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return "ET_ReleaseLicense.xml"
            End Get
        End Property

        Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return "ReleaseETLicense"
            End Get
        End Property

        Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                ' Returning Nothing leaves the framework to build its default dialog from
                ' ParameterInfo.
                Return Nothing
            End Get
        End Property

        Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            Return Nothing
        End Function

        Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            Return Nothing
        End Function

        Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                ' A fresh array is built on each call; the order of the three parameters is the
                ' index order Validate relies on, and any exception yields Nothing.
                Dim [paramArray] As IArray
                Try
                    [paramArray] = New ESRI.ArcGIS.esriSystem.Array

                    'Parameter 1
                    Dim param As IGPParameterEdit = New GPParameter
                    param.DataType = New GPFeatureLayerType
                    param.Value = New GPFeatureLayer
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Delete"
                    param.Name = "DeleLoc"
                    param.Enabled = True
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    [paramArray].Add(param)

                    'Parameter 2
                    param = New GPParameter
                    param.DataType = New DERasterDatasetType
                    ' This assignment replaces the one above, so the parameter's data type is the
                    ' raster layer type.
                    param.DataType = New GPRasterLayerType
                    param.Value = New DERasterDataset
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "SLOPE_VL"
                    param.Enabled = True
                    param.Name = "SLOPE_VL"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    [paramArray].Add(param)

                    'Parameter 3
                    param = New GPParameter
                    param.DataType = New DETinType
                    param.DataType = New GPTinLayerType
                    param.Value = New GPTinLayer
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "FulTINLayer"
                    param.Enabled = True
                    param.Name = "FulTINLayer"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    [paramArray].Add(param)

                    Return [paramArray]
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Runs the framework's standard checks on every parameter, then adds one rule: since all
        ''' three inputs are optional, at least one must hold a value.
        ''' </summary>
        Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
            Dim iIndex As Integer
            Dim inFeatClassName As IFeatureClass = Nothing
            Dim pGPMessage As IGPMessage
            Dim pGPMessages As IGPMessages = New GPMessages
            Dim param As IGPParameter
            Dim value As IGPParameter
            Dim old_trace_value As String = String.Empty
            Try
                Dim iCounter As Integer = 0
                ArcGisHelpers.ShowTraceInfo()
                ' InternalValidate needs the definitions, so they are built here if nothing has
                ' built them before this call.
                If m_paramvalues Is Nothing Then m_paramvalues = ParameterInfo

                ' InternalValidate compares each value with its definition and returns one message
                ' per parameter, which GetMessage reads back by the same index.
                pGPMessages = m_gpUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

                For iIndex = 0 To m_paramvalues.Count - 1
                    'Get the parameter from the input array
                    param = m_paramvalues.Element(iIndex)
                    ' The incoming array is read at the same index as the definitions, so both
                    ' must list the parameters in the same order.
                    value = paramvalues.Element(iIndex)
                    m_in_value = m_gpUtilities.UnpackGPValue(value)
                    pGPMessage = pGPMessages.GetMessage(iIndex)

                    ' Unpacking resolves the parameter to its value so IsEmpty reports whether it
                    ' was filled; with only the feature layer set, the counter ends at 1 and no
                    ' error is added.
                    If Not m_in_value.IsEmpty Then
                        iCounter = iCounter + 1

                    End If
                Next iIndex
                If iCounter = 0 Then
                    pGPMessages.AddError(2, "Value must be set for at least one parameter")
                End If

                Return pGPMessages
            Catch
                ' Any exception during checking is reported as an error message instead of being
                ' thrown back to the framework.
                pGPMessages.AddError(2, "Validate: Function Failure - " & Err.Description & " - Error Value")
                Return pGPMessages
            End Try
        End Function

        ''' <summary>
        ''' The parameter values are not read; the run consists of the licence call, made only when
        ''' ProductConstants.IsLicenseChecked is True and otherwise counted as success.
        ''' </summary>
        Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
            Dim CheckReleaseLicense As Boolean
            Dim inFeatClassName As IFeatureClass = Nothing
            Try
                Dim gpMessage As String = String.Empty
                If ProductConstants.IsLicenseChecked = True Then
                    CheckReleaseLicense = LookupTables2.RL_ValidateLicense()
                Else
                    CheckReleaseLicense = True
                End If
                If CheckReleaseLicense = False Then
                    ' A False result from the licence call becomes an error in the run's messages,
                    ' after which Exit Try ends the run.
                    message.AddError(2, "Failed to realease license: " & gpMessage)
                    Exit Try
                End If

            Catch ex As Exception
                ' Exceptions from the licence call become an error message, so the run fails
                ' instead of throwing.
                message.AddError(2, "Execute: Function Failure - " & Err.Description)
            End Try
        End Sub

    ''' <summary>
    ''' Shared factory that returns a new tool instance on each call.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New ET_GPReleaseLicense()
    End Function
    End Class
End Namespace
