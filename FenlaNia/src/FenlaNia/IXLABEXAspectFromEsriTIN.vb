' Exposes a geoprocessing tool that takes a TIN surface and writes an aspect result to an output
' feature class. ParameterInfo builds two required parameter definitions: an input surface at
' index 0 and an output feature class at index 1. Validate caches those definitions in a field on
' first use. It checks that the input is one of two TIN type names and describes the output as a
' point feature class with an aspect-degrees text field. Execute reads the same two positions from
' the run's array, resolves the input to an ITin and clears or refuses an existing output. It then
' passes two license gates, hands the work to TerrainAnalysis.ETS_AspectFromEsriTin and logs the
' outcome.
Imports System
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor

Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Serves as both the geoprocessing function and the background-tool capability, and the shared
''' IXLABEXTool factory at the end creates instances.
''' </summary>
Public Class IXLABEXAspectFromEsriTIN : Implements IGPFunction, IGPToolBackground

#Region "Class Constants"
#End Region

#Region "Class Member Variables"

  ''' <summary>
  ''' Holds whichever parameter value is currently being inspected; Validate and Execute overwrite
  ''' it for each parameter in turn.
  ''' </summary>
  Private m_pInValue As IGPValue
  ''' <summary>
  ''' Parameter definitions from ParameterInfo, filled by the first Validate call and reused
  ''' afterwards; Execute shadows this name with a local.
  ''' </summary>
  Private m_pInParams As IArray
  Private m_gpUtilities As IGPUtilities

#End Region

#Region "Constructor"

  Public Sub New()
    ' One utilities object per instance, used for unpacking, packing, existence checks, opening,
    ' decoding and deleting geoprocessing values.
    m_gpUtilities = New GPUtilities
  End Sub

#End Region

#Region "IGPToolBackground Members"
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The helper decides background capability each time this is read, and the setter
            ' discards any value assigned.
            Return ArcGisHelpers.ET_CheckBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region

#Region "IGPFunction Members"

  Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return g_oRes.GetString("GPTools_ETS_AspectEsriTIN_label")
        End Get
    End Property

    Public ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim ETSTool As Integer = 37
            Return CType(NameFactory.ETS_MakeToolName(ETSTool), IName)
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 370
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is the install directory joined directly to the resource string, with
            ' no separator added between them.
            Return My.Application.Info.DirectoryPath & g_oRes.GetString("GPTools_FenlaNiaHelpFile")
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return g_oRes.GetString("GPTools_ETS_AspectMetadata")
        End Get
    End Property


    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return g_oRes.GetString("GPTools_ETS_AspectEsriTINName")
        End Get
    End Property

    Public ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Public Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    'Methods
    Public Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ETS_CheckOutAnalystLicense()
    End Function

    Public ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Builds a new array on every read, so each caller gets fresh parameter objects in the
            ' order Validate and Execute index them.
            Try
                Dim inArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim param As IGPParameterEdit = New GPParameter
                Dim TinType As IGPDataType = New DETinType
                param.DataType = TinType

                ' The 10.0 SDK says that Tin is a core value type, which means that ArcGIS will manage the
                ' output path for you if you use this data type for the output parameter. However, the
                ' SDK is not consistent with the actual code, so I'm a little wary of using this type.
                Dim OutType As IGPDataType = New GPTinLayerType
                ' This second assignment replaces the DETinType set just above, so the input
                ' parameter ends up typed as a TIN layer.
                param.DataType = OutType

                param.Value = New DETin
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = g_oRes.GetString("GPTools_ETS_ESRI_SurfaceInput")
                param.Enabled = True
                param.Name = g_oRes.GetString("ETS_cmoESRISurfaceInputName")
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                inArray.Add(param)

                param = New GPParameter
                Dim pFCType As IGPDataType = New DEFeatureClassType
                param.DataType = pFCType
                ' The output starts as an empty DEFeatureClass, and Validate later replaces it
                ' with a clone that carries shape type and fields.
                param.Value = New DEFeatureClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = g_oRes.GetString("ETS_cmoOutputName")
                param.Enabled = True
                param.Name = g_oRes.GetString("GPTools_ETS_ESRI_AspectOutputName")
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                inArray.Add(param)
                Return inArray
            Catch
                ' Any failure while building yields Nothing instead of a partial array.
                Return Nothing
            End Try
        End Get
    End Property

    Public Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim valID As Integer
        Dim pOutFClass As IFeatureClass = Nothing
        Dim pGPMessage As IGPMessage

        Dim pGPMessages As IGPMessages = New GPMessages

      Dim strOutputFeatureClass As String = String.Empty
    Try
      If m_pInParams Is Nothing Then m_pInParams = Me.ParameterInfo
      ' The framework's own validation runs first and yields one message per parameter, and the
      ' checks below only replace those messages.
      pGPMessages = m_gpUtilities.InternalValidate(m_pInParams, paramvalues, updateValues, True, envMgr)

      For valID = 0 To m_pInParams.Count - 1
        Dim pGPParam As IGPParameter
        Dim pParamVar As IGPParameter
        Dim pGPType As IGPDataType

        pGPParam = m_pInParams.Element(valID)
        pParamVar = paramvalues.Element(valID)

        'Unpack the value argument. If a valid value was not supplied, then skip this param
        m_pInValue = m_gpUtilities.UnpackGPValue(pParamVar)
        pGPMessage = pGPMessages.GetMessage(valID)
        ' Empty values are skipped, so whatever InternalValidate reported for them stands.
        If m_pInValue.IsEmpty Then Continue For

        Select Case valID
          Case 0  'Parameter m_pInParams(0) 
            If (m_gpUtilities.Exists(m_pInValue)) Then
              Dim sPath As String = m_pInValue.GetAsText
              ' A value holding a drive-letter path is passed through ET_ReplaceValueTableChars
              ' and written back before its type is checked.
              If sPath.Contains(":\") Then
                sPath = WorkspaceTypeResolver.ET_ReplaceValueTableChars(sPath)
                Dim tmp As IGPMessage = m_pInValue.SetAsText(sPath)
              End If
              pGPType = m_pInValue.DataType
              ' Only these two data type names are accepted, and anything else turns this
              ' parameter's message into an error.
              If (pGPType.Name = "TinTranTypeClass") Or (pGPType.Name = "GPTinLayerType") Then
                'ok
              Else
                'Not a TIN
                pGPMessages.ReplaceError(valID, esriGPMessageType.esriGPMessageTypeError,
                                         pGPParam.Name & " Is Not A TIN: Please Try Again")
              End If
            End If

          Case 1  'Parameter m_pInParams(1)
            'The postfix is checked at the time of "Execute" because we do not "know" the INPUT value 
            'at this point... which is needed to get the pre- or post-fix used...
            Dim sOutFCName As String = m_pInValue.GetAsText
            If sOutFCName.Contains(":\") Then
              sOutFCName = WorkspaceTypeResolver.ET_ReplaceValueTableChars(sOutFCName)
            End If
            Dim postFileName As String = WorkspaceTypeResolver.ET_ExtractFeatClassFromPath(sOutFCName)
            ' The output schema is described only when a feature class name can be extracted from
            ' the path; otherwise the value is left as entered.
            If Not postFileName = String.Empty Then
              Dim flds As IFields = New Fields
              Dim fldsEdit As IFieldsEdit = Nothing
              If (flds Is Nothing) Then
                'nop
              Else
                fldsEdit = flds
              End If

              Dim newField As IFieldEdit
              Dim i As Long
              ' FindField returns -1 when the name is absent, and in that case a text field named
              ' AspectDegrees is added.
              i = fldsEdit.FindField(AspectFieldNames.AspectDegrees)
              If (Not i = (-1)) Then
                'Col exists
              Else
                newField = New Field
                newField.Name = AspectFieldNames.AspectDegrees
                newField.Type = esriFieldType.esriFieldTypeString
                fldsEdit.AddField(newField)
              End If

              Dim obj As Object = m_pInValue
              Dim oClone As IClone
              oClone = obj
              Dim GPValue As IGPValue
              ' The edits below go to a clone, which is then packed back into the caller's
              ' parameter so the framework sees a point feature class with the aspect field before
              ' the tool runs.
              GPValue = oClone.Clone

              Dim outFC As IDEFeatureClass
              outFC = GPValue
              outFC.ShapeType = esriGeometryType.esriGeometryPoint
              Dim outDETable As IDETable
              outDETable = outFC
              outDETable.Fields = fldsEdit
              GPValue = outDETable
              m_gpUtilities.PackGPValue(GPValue, pParamVar)
            End If

        End Select
      Next
      Return pGPMessages
    Catch
      ' Any exception adds an error with code 2, and the messages gathered so far are still
      ' returned.
      pGPMessages.AddError(2, "A Bug Has Occurred:" & Err.Description & " = ETS Aspect Inputs FAILED on Validate")
      Return pGPMessages
    End Try
  End Function

    Public Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
    Dim pTin As ITin = Nothing
    Dim pOutFC As IFeatureClass = Nothing
    Dim pGPParam As IGPParameter


        Dim pFeatureClass As IFeatureClass = Nothing

    Try
      ' From here on a local holds the run's values, so the field keeps the definitions
      ' that Validate uses.
      Dim m_pInParams As IArray = paramvalues

      ' Index 0 is the input surface, and a variable is unpacked to its underlying value before
      ' its type name is read.
      pGPParam = m_pInParams.Element(0)
      m_pInValue = pGPParam.Value
      If TypeOf m_pInValue Is IGPVariable Then
        m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
      End If
      ' A TIN layer type is opened as a dataset only if it exists, and the other type is decoded
      ' as a layer. Any other type stops the run.
      If m_pInValue.DataType.Name = "GPTinLayerType" Then
        If (m_gpUtilities.Exists(m_pInValue)) Then
          Dim pDset As IDataset = m_gpUtilities.OpenDataset(m_pInValue)
          pTin = pDset
        End If
      ElseIf m_pInValue.DataType.Name = "TinTranTypeClass" Then
        ' The value is decoded as a TIN layer, and the layer's dataset becomes the surface used
        ' below.
        Dim pTinLayer As ITinLayer = m_gpUtilities.DecodeLayer(m_pInValue)
        pTin = pTinLayer.Dataset
      Else
        message.AddError(2, pGPParam.Name & " Is Not A TIN: Please Try Again")
        Exit Sub
      End If

      pGPParam = m_pInParams.Element(1)
      m_pInValue = pGPParam.Value
      If TypeOf m_pInValue Is IGPVariable Then
        m_pInValue = m_gpUtilities.UnpackGPValue(m_pInValue)
      End If
      ' The output's text is used both in messages and as the path handed to the core routine.
      Dim strOutputFeatureClass As String = m_pInValue.GetAsText

      Dim GpSettings As IGeoProcessorSettings
      GpSettings = envMgr

      ' An existing output is deleted only when the environment allows overwriting; otherwise the
      ' run stops with an error before any work is done.
      If (m_gpUtilities.Exists(m_pInValue)) Then
        If (GpSettings.OverwriteOutput = True) Then
          message.AddWarning(strOutputFeatureClass & " Already Exists: Deleting for Overwrite")
          m_gpUtilities.Delete(m_pInValue)
        Else
          message.AddError(2, strOutputFeatureClass & " Already Exists: Try Another OutPut Name or Set Overwrite Output to True")
          Exit Sub
        End If
      End If

            ArcGisHelpers.ET_SingleThreadExecute()

      Dim strPostfix As String
      Dim BaseMess As Boolean
            ' Unless this weighted sum of three table entries comes to 10, the license report is
            ' shown and the run ends without output.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                BaseMess = ArcGisHelpers.ET_ReportLicense(False)
                Exit Sub
            End If

      ' A second gate lets the run continue only if the licensed value for Spatial Analyst passes
      ' ET_SA_LicensedFromID.
      If (LookupTables2.ET_SA_LicensedFromID(LookupTables2.ET_SpatialAnalystLicensedValue())) Then
        'Spatial Analyst is available: Proceed
      Else
                ArcGisHelpers.ET_ReportLicense(False)
        Exit Sub
      End If

      Const strProc As String = "ET_AspectFromEsriTin"
      ' The entry is logged before the core call, so a failure inside it still leaves a record of
      ' the attempt.
      LogFile.ET_WriteLogEntry(" Executing: " & strProc, DisplayName, True)

      'Core Function Call...
      strPostfix = ".clipped"
      ' The core routine receives the resolved TIN, the output path text and the postfix, and a
      ' Nothing result is treated as failure.
      pFeatureClass = TerrainAnalysis.ETS_AspectFromEsriTin(pTin, _
                                            strOutputFeatureClass, _
                                            strPostfix)

            If (pFeatureClass Is Nothing) Then
                ' On failure, the postfix goes into the user message and a log line that also
                ' records the version string.
                message.AddError(2, "The Tool: " & DisplayName & " Failed. " & strPostfix)
        LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & " Executing: " & strProc & ", Postfix = " & strPostfix, DisplayName, True)
        LogFile.ET_WriteLogEntry("***FAILED***: ", "EXECUTE CALL", False)
      Else
        LogFile.ET_WriteLogEntry("Completed: ", DisplayName, True)
        LogFile.ET_WriteLogEntry("***FAILED***: ", "EXECUTE CALL", False)

      End If
    Catch
      ' Any exception is reported as one error line: the display name, a tab, then the error
      ' description.
      message.AddError(2, DisplayName & Chr(9) & Err.Description)
    End Try
  End Sub

#End Region

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Each call returns a new instance, so the cached parameter definitions are never shared
        ' between tool objects.
        Return New IXLABEXAspectFromEsriTIN()
    End Function
End Class
End Namespace
