' Exposes a geoprocessing tool that reads a Z-enabled polygon feature layer and passes it to
' ConversionFlags.CreatePeaksAndSinksFromZTIN, which builds the output feature class.
' ParameterInfo defines four parameters in a fixed order: input layer, output feature class, and
' two optional booleans. Validate and Execute both address those parameters by index 0 to 3, so
' the order must stay in step across all three members. Validate checks that the input carries Z
' values and rewrites the output schema to point geometry with two extra fields. Execute unpacks
' the same parameters, handles overwrite, runs two gate checks, then delegates the work and logs
' the outcome. The argFeature field is scratch state that both Validate and Execute overwrite
' repeatedly.
Imports System.Text
Imports System.IO

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' The geoprocessing framework calls this class through IGPFunction, and IGPToolBackground reports
''' whether it may run in the background.
''' </summary>
Public Class IXLABEXPeaksAndSinksPolygonZTIN
   Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
   Implements IGPToolBackground

   ''' <summary>
   ''' Holds whichever parameter value is currently being examined; every step that reads a
   ''' parameter reassigns it, so it carries no state between calls.
   ''' </summary>
   Private argFeature As IGPValue
   ''' <summary>
   ''' Lazily cached copy of ParameterInfo, used by Validate as the template of expected parameter
   ''' types.
   ''' </summary>
   Private m_paramvalues As IArray
   Private m_GPUtilities As GPUtilities = New GPUtilities

   Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
      Get
         ' The setter ignores any assigned value, so this helper's result is the only thing that
         ' decides background support.
         Return ArcGisHelpers.IsBackgroundProcessingEnabled()
      End Get
      Set(ByVal value As Boolean)

      End Set
   End Property

   #Region "IGPFunction Members"

   Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
      Get
         Return EmbeddedResources.GetString(22739) ' "Peaks And Sinks From ZTIN (Outer Edge)"
      End Get
   End Property

   Private ReadOnly Property IGPFunction_FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
      Get
         Return CType(NameFactory.CreateFunctionName(19), IName)
      End Get
   End Property

   Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
      Get
         Return 800
      End Get
   End Property

   Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
      Get
         Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139) ' "\toolhelp\Surface Tools.chm"
      End Get
   End Property

   Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
      Get
         Return EmbeddedResources.GetString(65745) '"IXLABEXPeaksAndSinksPolygonZTIN.xml"
      End Get
   End Property

   Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
      Get
         Return EmbeddedResources.GetString(13231) ' "ETS_PeaksAndSinksPolygonZ"
      End Get
   End Property

   Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
      Get
         Return Nothing
      End Get
   End Property

   Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
      'Renderer not supported.
      Return Nothing
   End Function

   Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
      ' Licensing is decided entirely by LookupTables2; the tool is unavailable whenever that
      ' returns False.
      Return LookupTables2.IsLicensed()
   End Function

   Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
      Get
         ' Any exception while building the list yields Nothing instead of a partial parameter
         ' array.
         Try
            Dim parameters As IArray = New ESRI.ArcGIS.esriSystem.Array
            Dim parameter As IGPParameterEdit
            Dim inputZFeatureClassType As IGPFeatureClassDomain

            ' Surface Feature Class (Input) 
            parameter = New GPParameter

            inputZFeatureClassType = New GPFeatureClassDomain()
            ' Restricting the domain to polygons means the dialog accepts only polygon feature
            ' layers as input.
            inputZFeatureClassType.AddType(esriGeometryType.esriGeometryPolygon)

            parameter.DataType = New GPFeatureLayerType
            parameter.Domain = inputZFeatureClassType
            ' The order in which parameters are added sets the indexes (0 input, 1 output, 2 and 3
            ' booleans) that Validate and Execute rely on.
            parameter.Value = New GPFeatureLayer
            parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
            parameter.DisplayName = EmbeddedResources.GetString(50849) ' "Surface Feature Class"
            parameter.Name = EmbeddedResources.GetString(50876) ' "Surface_Feature_Class"
            parameter.Enabled = True
            parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
            parameters.Add(parameter)

            ' Peaks And Sinks Feature Class (Output) 
            parameter = New GPParameter
            parameter.DataType = New DEFeatureClassType
            parameter.Value = New DEFeatureClass
            parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
            parameter.DisplayName = EmbeddedResources.GetString(49885) ' "Peaks And Sinks Feature Class"
            parameter.Enabled = True
            parameter.Name = EmbeddedResources.GetString(49926) ' "Peaks_And_Sinks_Feature_Class"
            parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
            parameters.Add(parameter)

            Dim ignoreNodata As IGPParameterEdit
            Dim ignoreNodataType As IGPBooleanType

            ' Ignore NoData
            ignoreNodata = New GPParameter
            ignoreNodataType = New GPBooleanType
            ignoreNodata.DataType = ignoreNodataType
            ignoreNodata.Value = New GPBoolean
            ignoreNodata.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
            ignoreNodata.DisplayName = EmbeddedResources.GetString(49961) ' "Exclude Null Disguised As Zeroes"
            ignoreNodata.Enabled = True
            ignoreNodata.Name = EmbeddedResources.GetString(49998) ' "Ignore_Nodata"
            ' Both boolean parameters are optional, so an unset value reaches Execute as a
            ' GPBoolean with its default value.
            ignoreNodata.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
            parameters.Add(ignoreNodata)

            Dim removeNullFID As IGPParameterEdit
            Dim removeNullFIDType As IGPBooleanType

            ' Remove Null From ZField and FID
            removeNullFID = New GPParameter
            removeNullFIDType = New GPBooleanType
            removeNullFID.DataType = removeNullFIDType
            removeNullFID.Value = New GPBoolean
            removeNullFID.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
            removeNullFID.DisplayName = EmbeddedResources.GetString(65659) ' "Remove Null From ZField and FID"
            removeNullFID.Enabled = True
            removeNullFID.Name = EmbeddedResources.GetString(65702) ' "Remove_Null_From_ZField_and_FID"
            removeNullFID.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
            parameters.Add(removeNullFID)

            Return parameters
         Catch
            Return Nothing
         End Try
      End Get
   End Property

   ''' <summary>
   ''' Runs the framework's standard validation first, then adds tool-specific checks for the input
   ''' (index 0) and schema shaping for the output (index 1). It returns one message set that lines
   ''' up with the parameters.
   ''' </summary>
   Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
      Dim pSFC As IFeatureClass = Nothing

      Dim gpMessages As IGPMessages = New GPMessages()
      Try
         ' Make use of the GPUtilities to perform basic Validation of parameters. Check for ESRI Geoprocessor object before using
         ' this functionality to avoid messages from being logged twice
         Dim i As Integer = 0
         ' ParameterInfo is built only on the first validation and reused afterwards.
         If m_paramvalues Is Nothing Then m_paramvalues = Me.ParameterInfo
         ' InternalValidate produces one message per parameter, which is why GetMessage(i) below
         ' can be matched to parameter i.
         gpMessages = m_GPUtilities.InternalValidate(Me.m_paramvalues, paramvalues, updateValues, True, envMgr)

         For i = 0 To m_paramvalues.Count - 1
            Dim param As IGPParameter = CType(m_paramvalues.Element(i), IGPParameter)
            Dim paramvar As IGPParameter = CType(paramvalues.Element(i), IGPParameter)
            ' Unpacking resolves model-builder variables to their concrete values before any text
            ' or existence checks.
            argFeature = m_GPUtilities.UnpackGPValue(paramvar)

            ' Check to insure that a ZTIN layer has been selected
            Dim msg As IGPMessage = gpMessages.GetMessage(i)
            ' Empty values skip every custom check, so an unset output or boolean adds no messages
            ' beyond InternalValidate's.
            If Not argFeature.IsEmpty Then
               Select Case i
                  Case 0
                     ' The Z check runs only when the input actually exists; a missing input is
                     ' left to InternalValidate's messages.
                     If m_GPUtilities.Exists(argFeature) Then
                        Dim pDoc As String = argFeature.GetAsText
                        ' Paths containing this resource marker are resolved to a real layer path
                        ' and written back into the value before the layer is decoded.
                        If pDoc.Contains(EmbeddedResources.GetString(49799)) Then
                           pDoc = WorkspaceTypeResolver.ResolveLayerPath(pDoc)
                           Dim setMsg As IGPMessage = argFeature.SetAsText(pDoc)
                        End If
                        ' Fills pSFC with the feature class behind the layer so its Z capability
                        ' can be tested.
                        m_GPUtilities.DecodeFeatureLayer(argFeature, pSFC, Nothing)

                        ' Determine if ZFactor() exists for grid
                        If ArcGisHelpers.ET_FCHasZ(pSFC) = False Then
                           ' Severity 2 replaces the input's message with an error. Exit For then
                           ' stops the loop, so the output schema is not prepared while the input
                           ' is invalid.
                           gpMessages.ReplaceError(i, 2, param.DisplayName & EmbeddedResources.GetString(50903)) 'Convert the feature layer to a Z-enabled TIN file before using this tool.")
                           Exit For
                        End If
                     End If

                  Case 1 ' Output
                     ' The output path goes through the same marker resolution as the input before
                     ' an output name is derived from it.
                     Dim pOpDoc As String = argFeature.GetAsText
                     If pOpDoc.Contains(EmbeddedResources.GetString(49799)) Then
                        pOpDoc = WorkspaceTypeResolver.ResolveLayerPath(pOpDoc)
                     End If

                     ' attempt to update the name to enforce configuration standards
                     Dim pName As String = WorkspaceTypeResolver.GetOutputName(pOpDoc)
                     ' When no output name can be derived, the output parameter is left exactly as
                     ' the user entered it.
                     If pName = String.Empty Then Continue For

                     ' Add OrigFID Field to Peaks and Sinks Feature Class
                     Dim currFields As IFieldsEdit = Nothing
                     ' The schema starts from a fresh Fields collection. FindField returns -1 for
                     ' an absent name, so each extra field is added only when it is not already
                     ' present.
                     Dim pFields As IFields = New Fields
                     'Set the elements of the table
                     Dim GoodToFields As IFields = pFields
                     If GoodToFields IsNot Nothing Then
                        currFields = CType(pFields, IFieldsEdit)
                     End If

                     Dim lIndex As Long
                     lIndex = currFields.FindField(EmbeddedResources.GetString(50243)) ' OrigFID")
                     If lIndex = -1 Then
                        ' Setup field information object
                        Dim pField As IFieldEdit
                        pField = New Field
                        pField.Name = EmbeddedResources.GetString(50243) ' "OrigFID"
                        ' OrigFID is stored as text, while Original_Z_Value below is a double.
                        pField.Type = esriFieldType.esriFieldTypeString
                        currFields.AddField(pField)
                     End If
                     lIndex = currFields.FindField(EmbeddedResources.GetString(52604)) ' Original_Z_Value")
                     If lIndex = -1 Then
                        ' Setup field information object
                        Dim pField As IFieldEdit
                        pField = New Field
                        pField.Name = EmbeddedResources.GetString(52604) ' "Original_Z_Value"
                        pField.Type = esriFieldType.esriFieldTypeDouble
                        currFields.AddField(pField)
                     End If

                     ' Store TIN layer in output table to write Selection Set properties
                     Dim pClone As IClone = argFeature
                     ' The output value is cloned and then reshaped as a point feature class
                     ' carrying the two fields. The reshaping happens on the clone rather than on
                     ' argFeature itself.
                     Dim pGPZTin As IGPValue = pClone.Clone
                     Dim pDEZTIN As IDEFeatureClass = pGPZTin
                     pDEZTIN.ShapeType = esriGeometryType.esriGeometryPoint
                     Dim pDETable As IDETable = pDEZTIN
                     pDETable.Fields = CType(currFields, IFields)
                     pGPZTin = pDETable
                     ' Packing the reshaped clone back into the parameter is what makes the point
                     ' schema visible to the framework and to downstream tools.
                     m_GPUtilities.PackGPValue(pGPZTin, paramvar)

                  Case 2 ' Parameter is ignore NoData
                  Case 3 ' Parameter is Remove Null from ZField and FID
                     ' Do nothing
               End Select
            End If
         Next

      Catch e As System.Exception
         gpMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
      End Try

      Return gpMessages
   End Function

   ''' <summary>
   ''' Reads the four parameters by index, handles an existing output, passes two gate checks, then
   ''' calls the conversion and logs success or failure. Every error is reported through message
   ''' rather than thrown.
   ''' </summary>
   Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

      Dim bExcludeNoData As IGPBoolean

      Dim bIgnoreNoData As Boolean

      Dim SFCInput As IFeatureClass = Nothing
      Dim SFCOutput As IFeatureClass
      Dim OutputFC As String
      Dim pParam As IGPParameter
      Dim bRemoveNull As Boolean

      Try
         ' Assign any variables to the GPValue set of parameters
         Dim m_paramvalues As IArray = paramvalues
         ' Make sure the third party extensions installation is valid. If not, provide warning message.
         ArcGisHelpers.CheckInstallation()

         ' Get value for SFCInput (Surface feature layer)
         pParam = CType(m_paramvalues.Element(0), IGPParameter)
         argFeature = pParam.Value
         ' Values supplied as model variables are unpacked; plain values are used as they are.
         Dim pv As IGPVariable = TryCast(argFeature, IGPVariable)
         If Not pv Is Nothing Then
            argFeature = m_GPUtilities.UnpackGPValue(argFeature)
         End If

         ' SFCInput receives the feature class behind the input layer; it is the source passed to
         ' the conversion.
         m_GPUtilities.DecodeFeatureLayer(argFeature, SFCInput, Nothing)

         ' Get value for OutputFC
         ' Output Feature Class
         pParam = CType(m_paramvalues.Element(1), IGPParameter)
         argFeature = pParam.Value
         If TypeOf argFeature Is IGPVariable Then
            argFeature = m_GPUtilities.UnpackGPValue(argFeature)
         End If
         OutputFC = argFeature.GetAsText
         Dim pGP As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
         ' Delete existing outputfc if Overwriteoutput  has been set to true
         If m_GPUtilities.Exists(argFeature) Then
            If pGP.OverwriteOutput = True Then
               message.AddWarning(OutputFC & EmbeddedResources.GetString(50343)) ' " Output exists and will be overwritten.")
               m_GPUtilities.Delete(argFeature)
            Else
               message.AddError(2, OutputFC & EmbeddedResources.GetString(50406)) '" Output exists and overwrite is set to false. Please set overwrite to true. ")
               Exit Sub
            End If
         End If

         ' Get value for bIgnoreNoData
         pParam = CType(m_paramvalues.Element(2), IGPParameter)
         argFeature = pParam.Value
         If TypeOf argFeature Is IGPVariable Then
            argFeature = m_GPUtilities.UnpackGPValue(argFeature)
         End If
         ' Both flags are read through bExcludeNoData. If a value is not an IGPBoolean, the cast
         ' throws and the outer Catch reports it.
         bExcludeNoData = CType(argFeature, IGPBoolean)
         bIgnoreNoData = bExcludeNoData.Value

         pParam = CType(m_paramvalues.Element(3), IGPParameter)
         argFeature = pParam.Value
         If TypeOf argFeature Is IGPVariable Then
            argFeature = m_GPUtilities.UnpackGPValue(argFeature)
         End If
         bExcludeNoData = CType(argFeature, IGPBoolean)
         bRemoveNull = bExcludeNoData.Value

         ' The tool stops unless twice SecondaryIndexes(5) plus SecondaryIndexes(2) plus
         ' SecondaryIndexes(9) equals 10. On exit it only shows a message and adds no
         ' geoprocessing error.
         If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
            Dim exitShown As Boolean = ArcGisHelpers.ShowExitMessage(EmbeddedResources.GetString(137)) ' "Exiting tool")
            Exit Sub
         End If

         ' 2017-08-11 Check Extension Setup
         If LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) = False Then
            ' If no 3D or Spatial Analyst then exit tool
            Dim exitResult As Boolean = ArcGisHelpers.ShowExitMessage(EmbeddedResources.GetString(137)) ' "Exiting tool")
            Exit Sub
         End If
         ' Run the Peaks and Sinks function

         Dim GoodNews As String = EmbeddedResources.GetString(50592) ' "No data passed back"
         Dim sMsg As String
         sMsg = EmbeddedResources.GetString(50647)
         Dim bFlag As Boolean = True
         ' A log entry is written before the conversion runs, so the log records an attempt even
         ' if the call throws.
         Dim logFileWritten As Boolean = LogFile.ET_WriteLogEntry(sMsg, DisplayName, bFlag)
         ' GoodNews starts as a resource text and is appended to the failure message and log text
         ' below.
         SFCOutput = ConversionFlags.CreatePeaksAndSinksFromZTIN(SFCInput, OutputFC, bIgnoreNoData, bRemoveNull, GoodNews)

         ' A Nothing result is treated as failure. The tool adds an error, writes a versioned log
         ' entry with flag True and a closing entry with flag False, then exits.
         If SFCOutput Is Nothing Then
            message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & GoodNews) ' ("Peaks And Sinks Failed:,
            sMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & GoodNews
            bFlag = True
            ' Send info to logs folder for further debugging
            logFileWritten = LogFile.ET_WriteLogEntry(sMsg, DisplayName, bFlag)
            sMsg = EmbeddedResources.GetString(50712)
            bFlag = False
            LogFile.ET_WriteLogEntry(sMsg, EmbeddedResources.GetString(3394), bFlag) '"In tool interface (Geoprocessor)")
            Exit Sub
         Else
            ' Used for testing the GP interface vs. application
            sMsg = EmbeddedResources.GetString(50781)
            bFlag = True
            logFileWritten = LogFile.ET_WriteLogEntry(sMsg, DisplayName, bFlag)
            sMsg = EmbeddedResources.GetString(50712)
            bFlag = False
            logFileWritten = LogFile.ET_WriteLogEntry(sMsg, EmbeddedResources.GetString(3394), bFlag) '"In tool interface (Geoprocessor)")
         End If

      Catch e As System.Exception
         ' Any exception from the steps above becomes a single severity-2 error built from
         ' DisplayName and Err.Description; nothing is rethrown.
         message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
      End Try

   End Sub

   #End Region
    ''' <summary>
    ''' Returns a new, independent tool instance on every call, so cached parameter info is never
    ''' shared between callers.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPeaksAndSinksPolygonZTIN()
    End Function
End Class
End Namespace
