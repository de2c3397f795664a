' Defines a geoprocessing tool that builds a TIN surface from an input feature layer, a Z source
' field and an interpolation type. ParameterInfo declares four parameters in a fixed order, and
' Validate and Execute both read them by index 0 to 3, so that order must stay the same in all
' three. Validate runs while the user edits the dialog: it resolves layer paths and copies the
' input's extent and spatial reference onto the output TIN value. Execute unpacks the same values
' and runs its checks. It then passes them to ConversionFlags.ET_BuildTin and writes the start and
' the result to the log file. One GPUtilities instance, made in the constructor, serves both
' methods.
Option Strict On
Option Explicit On

Imports System
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports FenlaNia
Imports ESRI.ArcGIS.Catalog
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implements IGPFunction for the dialog, validation and run, and IGPToolBackground for the
''' background-run flag.
''' </summary>
Public Class IXLABEXBuildESRITIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    ''' <summary>
    ''' Scratch value reused by Validate and Execute for whichever parameter is being read; each
    ''' read overwrites it, so it carries nothing useful between calls.
    ''' </summary>
    Private pInputVariableValue As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Parameter definitions cached on the first Validate call from ParameterInfo and used as the
    ''' template that InternalValidate compares run-time values against; Execute declares a local of
    ''' the same name, so it never touches this field.
    ''' </summary>
    Private m_paramvalues As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' Shared by Validate and Execute for unpacking, packing, decoding and existence checks.
    ''' </summary>
    Private pGPUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities

    Sub New()
        MyBase.New()
        ' initialize member variables
        pGPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilities
    End Sub
#Region "IGeoProcessingTool Members"
    'set this to True to run in background
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The helper supplies the value on every read; the setter below discards whatever is
            ' assigned, so the framework cannot change the mode through this property.
            CanRunInBackground = ArcGisHelpers.IsBackgroundEnabled()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' Also used as the log source name and as the prefix of Execute's error messages.
            DisplayName = EmbeddedResources.GetString(40352)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateName(75), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            HelpContext = 120
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
        Get
            ' Appends a resource string to the application's install directory, so the help path
            ' follows wherever the program is installed.
            HelpFile = MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            MetadataFile = EmbeddedResources.GetString(56458)
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Name = EmbeddedResources.GetString(15870)
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to show its standard tool dialog.
            DialogCLSID = Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing here is decided entirely by LookupTables2; Execute also runs its own separate
        ' license-code check before building.
        Return LookupTables2.IsToolLicensed()
    End Function
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Class ID of the custom control for the field parameter; it is set inside the Try, so
            ' a failed lookup makes the property return Nothing rather than throw.
            Dim pUID As UID = New UID
            Try
                pUID.Value = EmbeddedResources.GetString(52145)

                ' problem with failed filters when no input data set name specified?  
                Dim paramvar As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim paramV As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit
                ' 0 - feature layer (input points)
                paramV = New ESRI.ArcGIS.Geoprocessing.GPParameter
                paramV.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                paramV.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                paramV.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                paramV.DisplayName = EmbeddedResources.GetString(50849)
                paramV.Name = EmbeddedResources.GetString(50876)
                paramV.Enabled = True
                paramV.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0; the field parameter below names this parameter as its dependency.
                paramvar.Add(paramV)

                ' 1 - tin object (output Tin)
                paramV = New ESRI.ArcGIS.Geoprocessing.GPParameter
                paramV.DataType = New ESRI.ArcGIS.DataSourcesFile.DETinType
                paramV.Value = New ESRI.ArcGIS.DataSourcesFile.DETin
                paramV.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                paramV.DisplayName = EmbeddedResources.GetString(52955)
                paramV.Enabled = True
                paramV.Name = EmbeddedResources.GetString(52976)
                paramV.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                ' Index 1; Validate fills its extent and spatial reference from the index-0 input.
                paramvar.Add(paramV)

                ' next param 2
                paramV = New ESRI.ArcGIS.Geoprocessing.GPParameter
                paramV.DataType = New ESRI.ArcGIS.Geodatabase.FieldType

                ' new option for validation of interp variable ... 
                ' make it a pulldown of the fields in the feature class. 
                Dim pFieldDomain As ESRI.ArcGIS.Geoprocessing.IGPFieldDomain
                pFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain

                'short, long, float, double, geometry
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger)
                ' Only these five field types appear in the pull-down: the four numeric types and
                ' geometry, so text and date fields are never offered.
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
                pFieldDomain.AddType(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry)
                paramV.Domain = CType(pFieldDomain, ESRI.ArcGIS.Geodatabase.IGPDomain)

                paramV.Value = New ESRI.ArcGIS.Geodatabase.Field
                paramV.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                paramV.DisplayName = EmbeddedResources.GetString(56503)
                paramV.Enabled = True
                ' Uses the same resource string as the index-0 parameter's Name, so the field list
                ' is drawn from whichever layer is chosen there; if either name changes, both must
                ' change together.
                paramV.AddDependency(EmbeddedResources.GetString(50876))
                paramV.Name = EmbeddedResources.GetString(56637)

                paramV.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                paramV.ControlCLSID = pUID ' make the drop down a subset of point layer input       
                paramvar.Add(paramV)

                ' param 3 - interpolation type
                paramV = New ESRI.ArcGIS.Geoprocessing.GPParameter
                paramV.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                paramV.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                paramV.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                paramV.DisplayName = EmbeddedResources.GetString(56668)
                paramV.Enabled = True
                paramV.Name = EmbeddedResources.GetString(56705)
                paramV.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                Dim pCVDomain As ESRI.ArcGIS.Geodatabase.IGPCodedValueDomain
                pCVDomain = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                ' Each code doubles as its display name. Execute tests for the second of these two
                ' codes to decide whether the shape-type check applies.
                pCVDomain.AddStringCode(EmbeddedResources.GetString(56742), EmbeddedResources.GetString(56742))
                pCVDomain.AddStringCode(EmbeddedResources.GetString(56765), EmbeddedResources.GetString(56765))
                paramV.Domain = CType(pCVDomain, ESRI.ArcGIS.Geodatabase.IGPDomain)
                paramvar.Add(paramV)

                Return paramvar
            Catch
                Return Nothing ' causes the tool to fail
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pMessages As IGPMessages
        pMessages = New GPMessages
        Dim pMessage As IGPMessage
        Dim pGPParam As IGPParameter

        Dim pGPValue As IGPValue

        Dim pInGPFeatureLayer As IGeoDataset

        Dim pInEnvel As IEnvelope

        Dim pInFeatClass As IFeatureClass

        Dim pInSpatRef As ISpatialReference

        Dim pTinOut As IDEGeoDataset

        Dim strFolder As String = String.Empty

        pInFeatClass = Nothing
        pInGPFeatureLayer = Nothing

        pInEnvel = Nothing
        pInSpatRef = Nothing
        Try
            ' Cached once per instance, so every later validation compares against the same
            ' definitions.
            If m_paramvalues Is Nothing Then
                m_paramvalues = Me.ParameterInfo
            End If
            ' The loop reads message m for parameter m, relying on InternalValidate returning one
            ' message per parameter in the same order.
            pMessages = pGPUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            ' 0 Input Point Layer (pGPFeatureLayer.Value Type)... not a shapefile -- a feature layer object
            Dim m As Integer = 0

            ' Index order matters here: case 1 uses the extent and spatial reference gathered by
            ' case 0 earlier in the same pass.
            For m = 0 To m_paramvalues.Count - 1
                Dim pParameter As IGPParameter = CType(m_paramvalues.Element(m), IGPParameter)
                Dim pGPValueOriginal As IGPParameter = CType(paramvalues.Element(m), IGPParameter)

                ' Unpacking turns a model variable into its underlying value before it is
                ' inspected.
                pInputVariableValue = pGPUtilities.UnpackGPValue(pGPValueOriginal)
                pMessage = pMessages.GetMessage(m)
                Select Case m
                    Case 0
                        ' If the input is empty or not found, pInEnvel and pInSpatRef stay
                        ' Nothing, and case 1 then writes Nothing onto the output TIN.
                        If Not pInputVariableValue.IsEmpty Then
                            If pGPUtilities.Exists(pInputVariableValue) Then ' it may exist in a folder we do not have permission to access ...
                                strFolder = pInputVariableValue.GetAsText
                                ' When the text holds a particular marker string,
                                ' WorkspaceTypeResolver rewrites the path, and the new text is
                                ' stored back into the value before the layer is decoded.
                                If strFolder.Contains(EmbeddedResources.GetString(49799)) Then
                                    ' modify the input string...
                                    strFolder = WorkspaceTypeResolver.ResolveLayerPath(strFolder)
                                    pMessage = pInputVariableValue.SetAsText(strFolder)
                                End If

                                ' DecodeFeatureLayer fills pInFeatClass, whose extent and spatial
                                ' reference are then kept for the output parameter.
                                pGPUtilities.DecodeFeatureLayer(pInputVariableValue, pInFeatClass, Nothing)
                                pInGPFeatureLayer = CType(pInFeatClass, IGeoDataset)
                                pInEnvel = pInGPFeatureLayer.Extent
                                pInSpatRef = pInGPFeatureLayer.SpatialReference
                            End If
                        End If
                    Case 1
                        Dim strConvTinFile As String = pInputVariableValue.GetAsText
                        If strConvTinFile.Contains(EmbeddedResources.GetString(49799)) Then
                            strConvTinFile = WorkspaceTypeResolver.ResolveLayerPath(strConvTinFile)
                            pMessage = pInputVariableValue.SetAsText(strConvTinFile)
                        End If

                        ' create a dataset name from something??? 
                        Dim pClone As IClone
                        ' The extent and spatial reference are set on a clone of the output value,
                        ' and that copy, not the original, is packed back into the run-time
                        ' parameter.
                        pClone = CType(pInputVariableValue, ESRI.ArcGIS.esriSystem.IClone)
                        pTinOut = CType(pClone.Clone, ESRI.ArcGIS.Geodatabase.IDEGeoDataset)

                        pTinOut.Extent = pInEnvel
                        pTinOut.SpatialReference = pInSpatRef

                        Dim pDETin As ESRI.ArcGIS.DataSourcesFile.IDETin
                        pDETin = CType(pTinOut, ESRI.ArcGIS.DataSourcesFile.IDETin)

                        Dim pDataEle As IDataElement = CType(pDETin, ESRI.ArcGIS.Geodatabase.IDataElement)
                        Dim pOutputTinValue = CType(pDataEle, IGPValue)
                        pGPUtilities.PackGPValue(pOutputTinValue, pGPValueOriginal)

                    ' Cases 2 and 3 add nothing here; their choices are limited only by the
                    ' domains checked through InternalValidate.
                    Case 2

                    Case 3

                End Select
            Next
            Return pMessages
        Catch ex As Exception
            ' Any exception becomes one error holding the runtime error description between two
            ' resource strings; the messages gathered so far are still returned.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pMessages
        End Try
    End Function

    ''' <summary>
    ''' Execute reads the run-time values from paramvalues. It then checks the Z field,
    ''' the shape type, the internal tables and the license, in that order, before anything is
    ''' built. Each failed check returns early, and nothing is built.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        ' variables to hold the feature class layer and tin...
        Dim pInputFeatureClass As IFeatureClass = Nothing
        Dim pDETin As ITin
        Dim pGPParam As IGPParameter
        Try

            ' This local shadows the class field, so Execute reads only the run-time array passed
            ' in and leaves the cached definitions alone.
            Dim m_paramvalues As ESRI.ArcGIS.esriSystem.IArray = paramvalues

            ArcGisHelpers.PrepareExecution()
            ' 0 Input Point File
            pGPParam = CType(m_paramvalues.Element(0), IGPParameter)
            pInputVariableValue = pGPParam.Value
            ' A parameter bound to a model variable holds an IGPVariable, so it is unpacked to
            ' reach the actual layer value; the later parameters repeat the same step.
            If TypeOf pInputVariableValue Is IGPVariable Then
                pInputVariableValue = pGPUtilities.UnpackGPValue(pInputVariableValue)
            End If

            ' The decoded feature class is what every later check and the build itself operate on.
            pGPUtilities.DecodeFeatureLayer(pInputVariableValue, pInputFeatureClass, Nothing)

            ' 1 Output Tin file 
            pGPParam = CType(m_paramvalues.Element(1), IGPParameter)
            pInputVariableValue = pGPParam.Value
            Dim pInputVariable As IGPVariable = TryCast(pInputVariableValue, IGPVariable)
            If (Not pInputVariable Is Nothing) Then
                pInputVariableValue = pGPUtilities.UnpackGPValue(pInputVariableValue)
            End If
            Dim stringOutSurfFile As String = pInputVariableValue.GetAsText

            ' 2 ZValue Field 
            pGPParam = CType(m_paramvalues.Element(2), IGPParameter)
            pInputVariableValue = pGPParam.Value
            pInputVariable = TryCast(pInputVariableValue, IGPVariable)
            If (Not pInputVariable Is Nothing) Then
                pInputVariableValue = pGPUtilities.UnpackGPValue(pInputVariableValue)
            End If
            Dim strZAttField As String = pInputVariableValue.GetAsText
            ' A reserved field value is replaced by a second resource string, but only when the
            ' feature class has Z values; otherwise the run stops with an error before anything is
            ' built.
            If strZAttField = EmbeddedResources.GetString(56796) Then
                If ArcGisHelpers.ET_FCHasZ(pInputFeatureClass) Then
                    strZAttField = EmbeddedResources.GetString(56807)
                Else
                    message.AddError(2, EmbeddedResources.GetString(56842))
                    Return
                End If
            End If

            ' 3 Interpolation Type
            pGPParam = CType(m_paramvalues.Element(3), IGPParameter) ' interpolation_type
            pInputVariableValue = pGPParam.Value
            pInputVariable = TryCast(pInputVariableValue, IGPVariable)
            If (Not pInputVariable Is Nothing) Then
                pInputVariableValue = pGPUtilities.UnpackGPValue(pInputVariableValue)
            End If
            Dim stringInpType As String = pInputVariableValue.GetAsText
            ' Only the second interpolation code from ParameterInfo's domain triggers the
            ' shape-type check, and the shape type must then match one of two accepted strings;
            ' the first code skips the check.
            If stringInpType = EmbeddedResources.GetString(56765) Then
                ' check the shape type of the input features
                Dim sType As String
                sType = ArcGisHelpers.ET_GetShapeType(pInputFeatureClass)
                If sType <> EmbeddedResources.GetString(3015) And sType <> EmbeddedResources.GetString(3030) Then
                    message.AddError(2, EmbeddedResources.GetString(57008))
                    Return
                End If
            End If
            Dim nPass As Integer
            ' The weighted sum of three table entries must be exactly 10. For example, entries 5,
            ' 2 and 9 holding 3, 2 and 2 give 2*3 + 2 + 2 = 10 and pass, while 4, 2 and 2 give 12
            ' and stop the run. This failure goes out through ET_SendMsg, not through message.
            nPass = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
            If nPass <> 10 Then
                ArcGisHelpers.ET_SendMsg(EmbeddedResources.GetString(137))
                Return
            End If

            If Not LookupTables2.CheckLicenseCode(LookupTables2.GetLicenseCode()) Then
                ArcGisHelpers.ET_SendMsg(EmbeddedResources.GetString(137))
                Return
            End If

            Dim strMsg As String
            ' strMsg starts with a preset text and is passed to ET_BuildTin; on failure, whatever
            ' it holds after the call is appended to both the error and the log entry.
            strMsg = EmbeddedResources.GetString(50592)
            ' checks out upto now
            ' do the work of populating the tin with z values (use the Z field of the main input features ...

            Dim strLogEntry As String
            Dim bLogged As Boolean
            ' A start entry is written before the build, and both the failure and success paths
            ' end with a result entry followed by the same closing entry.
            bLogged = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)
            pDETin = ConversionFlags.ET_BuildTin(pInputFeatureClass, stringOutSurfFile, strZAttField, stringInpType, strMsg)
            ' A Nothing result is the only failure signal from ET_BuildTin that is checked here.
            If pDETin Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & strMsg)
                strLogEntry = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strMsg ' Error Code
                bLogged = LogFile.ET_WriteLogEntry(strLogEntry, DisplayName, True)
                bLogged = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return
            End If

            bLogged = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
            bLogged = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            ' Exceptions from any step, including the build, become one error prefixed with the
            ' display name; log entries already written stay in place.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns a new tool on each call, so each instance builds and caches its own parameter
    ''' definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXBuildESRITIN()
    End Function
End Class
End Namespace
