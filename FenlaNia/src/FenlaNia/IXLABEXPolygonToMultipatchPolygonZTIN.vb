' Defines a geoprocessing tool that reads two polygon feature layers, requires the second to carry
' Z values, and writes a multipatch feature class through RasterTools.TinVolumeCalculator.
' ParameterInfo declares three parameters in a fixed order: input polygons, Z polygons and output
' class. Validate and Execute both address those parameters by position 0, 1 and 2, so the order
' must stay in step across all three members. Validate checks the inputs and packs back a cloned
' output description with multipatch shape and extra double fields, so the dialog sees the output
' schema before running. Execute decodes the same values, handles an existing output according to
' the overwrite setting, runs two RasterTools checks, calls the calculator and logs the outcome.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports System.Text


Namespace FenlaNia
''' <summary>
''' Implements IGPFunction, which the geoprocessing framework calls for parameter definitions,
''' validation and execution, and IGPToolBackground, which supplies the background-run flag.
''' </summary>
Public Class IXLABEXPolygonToMultipatchPolygonZTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter is currently being validated or
    ''' executed. It is overwritten for each index in turn, so no code should expect it to keep an
    ''' earlier parameter's value after a loop step.
    ''' </summary>
    Dim m_pInValue3D_Poly As IGPValue
    ''' <summary>
    ''' Validate fills this lazily from ParameterInfo.
    ''' </summary>
    Dim m_pParamInfoArray As IArray
    ''' <summary>
    ''' Created once per instance in the constructor and shared by Validate and Execute for
    ''' unpacking, packing, decoding, existence checks and deleting the output.
    ''' </summary>
    Dim m_pGPUtilities As GPUtilities

    Public Sub New()
        m_pGPUtilities = New GPUtilitiesClass
    End Sub

    ''' <summary>
    ''' The getter defers entirely to RasterTools.ArcGisHelpers; the setter discards the assigned
    ''' value, so setting the flag from outside has no effect.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return RasterTools.ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    '******************************************************************************
    '* GP main IGPFunction interface
    '******************************************************************************
#Region "IGPFunction Interface"

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' The same display name is reused by Execute in log entries and in error messages.
            Return RasterTools.EmbeddedResources.GetString(24826)
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return RasterTools.NameFactory.CreateName(26)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 320
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
        Get
            ' The directory path and the resource text are joined with no separator added, so the
            ' resource text must begin with any separator it needs.
            Return RasterTools.MyServicesModule.Application.Info.DirectoryPath & RasterTools.EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return RasterTools.EmbeddedResources.GetString(52745)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return RasterTools.EmbeddedResources.GetString(13614)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing lets the framework build its default dialog from ParameterInfo.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' Returning Nothing leaves parameter rendering to the framework's default behaviour.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The licence answer comes wholly from RasterTools.LookupTables2; nothing else in this
        ' class affects it.
        Return RasterTools.LookupTables2.IsProductLicensed()
    End Function

    ''' <summary>
    ''' Builds a new array on every call. Validate and Execute find parameters by index, so
    ''' reordering the three blocks below breaks both unless their index branches are changed to
    ''' match. Any exception yields Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamArray As IArray = New ArrayClass
                Dim pFeatureClassDomain As IGPFeatureClassDomain
                Dim pParameter As IGPParameterEdit

                'Input Polygon Feature Layer-----------------------------------------------
                pParameter = New GPParameterClass
                pFeatureClassDomain = New GPFeatureClassDomainClass
                ' The domain limits the layer to polygon geometry, so the framework rejects other
                ' geometry types before Validate's own checks run.
                pFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParameter.DataType = New GPFeatureLayerTypeClass
                pParameter.Domain = pFeatureClassDomain
                pParameter.Value = New GPFeatureLayer
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = RasterTools.EmbeddedResources.GetString(50849)
                pParameter.Name = RasterTools.EmbeddedResources.GetString(50876)
                pParameter.Enabled = True
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParameter)
                '--------------------------------------------------------------------------------------

                'Input TIN polygon layer-----------------------------------------------------------------------
                pParameter = New GPParameterClass
                pFeatureClassDomain = New GPFeatureClassDomainClass
                ' Same polygon-only domain as the first input; Z-awareness is not enforced here
                ' but by Validate's index 1 branch.
                pFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParameter.DataType = New GPFeatureLayerTypeClass
                pParameter.Domain = pFeatureClassDomain
                pParameter.Value = New GPFeatureLayer
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = RasterTools.EmbeddedResources.GetString(49847)
                pParameter.Name = RasterTools.EmbeddedResources.GetString(51787)
                pParameter.Enabled = True
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParameter)
                '-------------------------------------------------------------------------------------

                'Output feature class name-------------------------------------------------
                pParameter = New GPParameterClass
                ' The output starts as a plain feature class element; Validate later replaces its
                ' value with a clone that carries multipatch shape and the output fields.
                pParameter.DataType = New DEFeatureClassTypeClass
                pParameter.Value = New DEFeatureClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = RasterTools.EmbeddedResources.GetString(49885)
                pParameter.Enabled = True
                pParameter.Name = RasterTools.EmbeddedResources.GetString(49926)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParameter)
                '--------------------------------------------------------------------------

                Return pParamArray

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' InternalValidate runs first and produces one message per parameter, then this method adds
    ''' its own checks per index. A failing check replaces that parameter's message with an error,
    ''' and Exit For skips any later parameters in the same pass.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pMessage As IGPMessage
        Dim pMessages As IGPMessages = New GPMessagesClass
        Dim pGPParameter As IGPParameter
        Dim pDataElement As IGPParameter
        Dim i As Integer

        Dim sFileName As String = String.Empty
        Dim sWorkSpaceType As String

        Try
            ' The definitions are built once and then kept for the life of the instance, so later
            ' Validate calls reuse them.
            If m_pParamInfoArray Is Nothing Then
                m_pParamInfoArray = ParameterInfo
            End If

            ' The result replaces the empty GPMessagesClass created above. Its entries line up
            ' with parameter indices, which is why ReplaceError and GetMessage can use i directly.
            pMessages = m_pGPUtilities.InternalValidate(m_pParamInfoArray, paramvalues, updateValues, True, envMgr)

            For i = 0 To m_pParamInfoArray.Count - 1
                'get current GP parameter
                pDataElement = m_pParamInfoArray.Element(i)
                'get current parameter value
                pGPParameter = paramvalues.Element(i)
                'Unpack the data the value holds so we can work with it
                'the unpacking is automatic for Feature Class/Table, raster
                'others we typically work with the text
                m_pInValue3D_Poly = m_pGPUtilities.UnpackGPValue(pGPParameter)
                'get the message currently held for this parameter
                pMessage = pMessages.GetMessage(i)

                ' Empty values bypass the custom checks, leaving required-but-missing parameters
                ' to be reported by InternalValidate.
                If m_pInValue3D_Poly.IsEmpty Then
                    'skip the empty values, ESRI will figure them out as errors and messages will be shown on the screen
                ElseIf i = 0 Then

                    If Not m_pGPUtilities.Exists(m_pInValue3D_Poly) Then
                        'skip the empty values, ESRI will figure them out as errors and messages will be shown on the screen
                    Else
                        sFileName = m_pInValue3D_Poly.GetAsText
                        ' When the path text contains the resource substring, it is normalised by
                        ' CleanPath and written back into the value before decoding.
                        If sFileName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                            sFileName = RasterTools.WorkspaceTypeResolver.CleanPath(sFileName)
                            pMessage = m_pInValue3D_Poly.SetAsText(sFileName)
                        End If

                        ' Decodes the layer into pFeatureClass; the same variable is reused by the
                        ' index 1 branch.
                        m_pGPUtilities.DecodeFeatureLayer(m_pInValue3D_Poly, pFeatureClass, Nothing)

                    End If
                    '----------------------------------------------------------------

                ElseIf i = 1 Then

                    If Not m_pGPUtilities.Exists(m_pInValue3D_Poly) Then
                        'skip the empty values, ESRI will figure them out as errors and messages will be shown on the screen
                    Else

                        sFileName = m_pInValue3D_Poly.GetAsText
                        If sFileName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                            sFileName = RasterTools.WorkspaceTypeResolver.CleanPath(sFileName)
                            pMessage = m_pInValue3D_Poly.SetAsText(sFileName)
                        End If

                        'the TIN polygons must carry Z values
                        m_pGPUtilities.DecodeFeatureLayer(m_pInValue3D_Poly, pFeatureClass, Nothing)

                        ' If the second layer's class has no Z values, its message becomes an
                        ' error and the loop ends, so the output parameter is not prepared in this
                        ' pass.
                        If Not RasterTools.ArcGisHelpers.ET_FCHasZ(pFeatureClass) Then
                            pMessages.ReplaceError(i, 2, pDataElement.DisplayName & RasterTools.EmbeddedResources.GetString(50903))
                            Exit For
                        End If

                    End If
                    '----------------------------------------------------------------

                ElseIf i = 2 Then

                    'Unpack values
                    sFileName = m_pInValue3D_Poly.GetAsText
                    ' Unlike indexes 0 and 1, the cleaned path is not written back into the value;
                    ' it only feeds the workspace-type lookup and the name check below.
                    If sFileName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                        sFileName = RasterTools.WorkspaceTypeResolver.CleanPath(sFileName)
                    End If
                    sWorkSpaceType = RasterTools.WorkspaceTypeResolver.GetWorkspaceType(sFileName)

                    ' An empty workspace type skips output preparation entirely, and this branch
                    ' adds no error for that case.
                    If sWorkSpaceType <> String.Empty Then
                        Dim pGPPaan As IGPParameter
                        Dim plyvou As IGPValue
                        Dim pTable As IDETable
                        Dim pFeatureClass_Line As IDEFeatureClass

                        Dim pFields As IFields
                        Dim pFieldEdit As IFieldEdit
                        Dim pFieldsEdit As IFieldsEdit
                        Dim lFieldIndex As Long

                        'Get the input value
                        pGPPaan = paramvalues.Element(0)
                        plyvou = m_pGPUtilities.UnpackGPValue(pGPPaan)
                        ' The output schema comes from parameter 0, the input polygons, not from
                        ' the Z layer. While that input is empty, the output value is left exactly
                        ' as entered.
                        If plyvou.IsEmpty Then Continue For
                        pTable = m_pGPUtilities.DecodeDETable(plyvou)
                        pFeatureClass_Line = pTable
                        pFieldsEdit = pTable.Fields

                        Dim pClone As ESRI.ArcGIS.esriSystem.IClone
                        ' The field collection is cloned, so the field edits below change only the
                        ' copy and never the input table's own fields.
                        pClone = pFieldsEdit
                        pFieldsEdit = pClone.Clone

                        pFields = Nothing
                        'create output fields
                        Select Case sWorkSpaceType
                            Case RasterTools.EmbeddedResources.GetString(2614)
                                pFields = RasterTools.WorkspaceTypeResolver.PrepareFieldsForGeodatabase(CType(pFieldsEdit, IFields))
                            Case RasterTools.EmbeddedResources.GetString(2724)
                                Dim bCheck As Boolean
                                bCheck = True
                                ' An error is raised only when CheckOutputName returns True and
                                ' bCheck is False afterwards; in any other outcome the shapefile
                                ' fields are prepared.
                                If RasterTools.FieldConverter.CheckOutputName(sFileName, bCheck) Then
                                    If bCheck = False Then
                                        pMessages.ReplaceError(i, 2, pDataElement.DisplayName & RasterTools.EmbeddedResources.GetString(51285))
                                        Exit For
                                    End If
                                End If
                                pFields = RasterTools.WorkspaceTypeResolver.PrepareFieldsForShapefile(CType(pFieldsEdit, IFields))

                            Case Else
                                pMessages.ReplaceError(i, 2, pDataElement.DisplayName & RasterTools.EmbeddedResources.GetString(51654))
                                Exit For
                        End Select

                        ' If the preparation call returned Nothing, the unadapted clone is kept as
                        ' the field set.
                        If Not pFields Is Nothing Then
                            pFieldsEdit = pFields
                        End If

                        ' Each of the five resource-named fields is appended as a Double only when
                        ' FindField returns -1, so no duplicate is added and an existing field of
                        ' that name keeps its own type. For example, if the input already has the
                        ' first and third names, only the other three are appended.
                        lFieldIndex = pFieldsEdit.FindField(RasterTools.EmbeddedResources.GetString(11899))
                        If lFieldIndex = -1 Then
                            pFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit.Name_2 = RasterTools.EmbeddedResources.GetString(11899)
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pFieldsEdit.FindField(RasterTools.EmbeddedResources.GetString(11916))
                        If lFieldIndex = -1 Then
                            pFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit.Name_2 = RasterTools.EmbeddedResources.GetString(11916)
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pFieldsEdit.FindField(RasterTools.EmbeddedResources.GetString(52521))
                        If lFieldIndex = -1 Then
                            pFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit.Name_2 = RasterTools.EmbeddedResources.GetString(52521)
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pFieldsEdit.FindField(RasterTools.EmbeddedResources.GetString(52544))
                        If lFieldIndex = -1 Then
                            pFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit.Name_2 = RasterTools.EmbeddedResources.GetString(52544)
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pFieldEdit)
                        End If

                        lFieldIndex = pFieldsEdit.FindField(RasterTools.EmbeddedResources.GetString(12062))
                        If lFieldIndex = -1 Then
                            pFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit.Name_2 = RasterTools.EmbeddedResources.GetString(12062)
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            pFieldsEdit.AddField(pFieldEdit)
                        End If

                        ' Works on a clone of the output value: it sets multipatch shape and the
                        ' prepared fields, then packs the clone into the parameter so the dialog
                        ' and later tools see the expected schema.
                        pClone = m_pInValue3D_Poly
                        Dim pvaluet As IGPValue
                        pvaluet = pClone.Clone
                        Dim pdatael As IDEFeatureClass

                        pdatael = pvaluet
                        pdatael.ShapeType = esriGeometryType.esriGeometryMultiPatch
                        pTable = pdatael
                        pTable.Fields = pFieldsEdit
                        pvaluet = pTable
                        m_pGPUtilities.PackGPValue(pvaluet, pGPParameter)
                    End If
                End If
            Next i

            ' Reached when the loop completes or leaves early through Exit For; in both cases the
            ' messages gathered so far are returned.
            Validate = pMessages

        Catch
            ' Any exception becomes one extra error that includes Err.Description, and the
            ' messages are returned to the framework rather than the exception.
            pMessages.AddError(2, RasterTools.EmbeddedResources.GetString(50258) & Err.Description & RasterTools.EmbeddedResources.GetString(50265))
            Return pMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads the three parameter values in the order ParameterInfo defines, prepares the output
    ''' location, runs the checks, then calls the calculator. Every failure ends the sub early
    ''' instead of throwing.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInPolyFC As IFeatureClass = Nothing
        Dim pOutTin As ITin
        Dim pOutFeatureClass As IFeatureClass
        Dim pGPParam As IGPParameter
        Dim outOK As Boolean

        Dim sOutName As String

        Dim pInPolyFC_ As IFeatureClass = Nothing
        pOutTin = Nothing

        Try
            ' This local shadows the field of the same name and holds the runtime values, not the
            ' parameter definitions.
            Dim m_pParamInfoArray As IArray = paramvalues
            ' RasterTools.ArcGisHelpers is initialised before any decoding or processing.
            Call RasterTools.ArcGisHelpers.Initialize()

            'Inputs______________________________________________________________________________________
            pGPParam = m_pParamInfoArray.Element(0)
            m_pInValue3D_Poly = pGPParam.Value
            ' Values that arrive as variables, for example from a model, are unpacked to the
            ' underlying value; other values are used as they are.
            If TypeOf m_pInValue3D_Poly Is IGPVariable Then
                m_pInValue3D_Poly = m_pGPUtilities.UnpackGPValue(m_pInValue3D_Poly)
            End If
            m_pGPUtilities.DecodeFeatureLayer(m_pInValue3D_Poly, pInPolyFC, Nothing)

            pGPParam = m_pParamInfoArray.Element(1)
            m_pInValue3D_Poly = pGPParam.Value
            If TypeOf m_pInValue3D_Poly Is IGPVariable Then
                m_pInValue3D_Poly = m_pGPUtilities.UnpackGPValue(m_pInValue3D_Poly)
            End If
            Dim pTINFC As IFeatureClass = Nothing
            ' Decodes the Z polygon layer into its own class reference, separate from the first
            ' input's.
            m_pGPUtilities.DecodeFeatureLayer(m_pInValue3D_Poly, pTINFC, Nothing)

            'Output feature class_____________________
            pGPParam = m_pParamInfoArray.Element(2)
            m_pInValue3D_Poly = pGPParam.Value
            If TypeOf m_pInValue3D_Poly Is IGPVariable Then
                m_pInValue3D_Poly = m_pGPUtilities.UnpackGPValue(m_pInValue3D_Poly)
            End If

            ' The output's text form is both the target handed to the calculator and the name
            ' shown in the overwrite messages.
            Dim pOutCad As String = m_pInValue3D_Poly.GetAsText
            Dim pGeop As IGeoProcessorSettings

            'Outputs______________________________________________________________________________________
            pGeop = envMgr
            ' If the output already exists, it is deleted with a warning when overwriting is
            ' allowed. Otherwise an error is added and the sub returns before any processing.
            If m_pGPUtilities.Exists(m_pInValue3D_Poly) Then
                If pGeop.OverwriteOutput = True Then
                    message.AddWarning(pOutCad & RasterTools.EmbeddedResources.GetString(50343))
                    m_pGPUtilities.Delete(m_pInValue3D_Poly)
                Else
                    message.AddError(2, pOutCad & RasterTools.EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            ' When this sum over RasterTools.LookupTables.SecondaryIndexes differs from 10, a
            ' message box is shown and the sub returns without adding an error to message.
            If Not (2 * RasterTools.LookupTables.SecondaryIndexes(5) + RasterTools.LookupTables.SecondaryIndexes(2) + RasterTools.LookupTables.SecondaryIndexes(9) = 10) Then
                outOK = RasterTools.ArcGisHelpers.ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' Same early exit and message when the key from LookupTables2 fails its validity
            ' check.
            If Not RasterTools.LookupTables2.IsKeyValid(RasterTools.LookupTables2.GetKey()) Then
                RasterTools.ArcGisHelpers.ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' sOutName is a resource string that is passed to the calculator and appended to the
            ' failure message.
            sOutName = RasterTools.EmbeddedResources.GetString(50592)

            'Process
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50647), DisplayName, True)
            ' The calculator gets both feature classes, the output path text and sOutName; a
            ' Nothing result is the only failure signal checked here.
            pOutFeatureClass = RasterTools.TinVolumeCalculator.ETS_PolygonToMultipatchETTIN(pInPolyFC, pTINFC, pOutCad, sOutName)

            ' On failure, an error is added and two log entries are written before returning. On
            ' success, two different entries are written. The last entry in each path uses the
            ' same resource texts and the False flag.
            If pOutFeatureClass Is Nothing Then
                message.AddError(2, RasterTools.EmbeddedResources.GetString(50660) & DisplayName & sOutName)
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.ArcGisHelpers.ET_GetVerString() & RasterTools.EmbeddedResources.GetString(50695) & sOutName, DisplayName, True)
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50781), DisplayName, True)
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception is reported as an error that includes Err.Description, and the sub
            ' returns instead of rethrowing.
            message.AddError(2, DisplayName & RasterTools.EmbeddedResources.GetString(51713) & Err.Description)
            Exit Sub
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Shared factory that returns a new instance on each call, so each caller gets its own
    ''' GPUtilities and its own cached parameter array.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolygonToMultipatchPolygonZTIN()
    End Function
End Class
End Namespace
