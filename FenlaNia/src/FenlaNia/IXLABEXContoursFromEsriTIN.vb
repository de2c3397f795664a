' Provides a geoprocessing tool that turns a TIN into a polyline contour feature class.
' ParameterInfo defines the five parameters, in order: input TIN, output features, base contour,
' contour interval and an optional flag. Validate checks the input type and the interval. It also
' gives the output parameter a polyline schema with one double field. Execute reads the same five
' values by index, handles an existing output, passes two license gates and then calls
' TerrainAnalysis.CreateContoursFromTINSurface. Validate and Execute share the paramArray and
' pValue fields, so each one leaves its last values there.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXContoursFromEsriTIN
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Scratch holder for the value currently being inspected. Validate and Execute both overwrite
    ''' it on every parameter they visit.
    ''' </summary>
    Dim pValue As IGPValue
    ''' <summary>
    ''' Holds the parameter definitions from ParameterInfo after Validate runs. It holds the runtime
    ''' value array after Execute runs. Validate rebuilds it only when it is Nothing.
    ''' </summary>
    Dim [paramArray] As IArray
    ''' <summary>
    ''' One helper instance does all the work of unpacking, packing, existence checks, opening,
    ''' decoding and deleting for both Validate and Execute.
    ''' </summary>
    Dim pGP As New GPUtilities

    ''' <summary>
    ''' Background execution follows the shared ArcGisHelpers.CanContinue state. The setter ignores
    ''' whatever is assigned, so reads always reflect that helper.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return (ArcGisHelpers.CanContinue)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' The display name is also used as the log source and as a prefix in Execute's error messages.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetDescription(17967)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            ' The name object comes from the shared factory under index 4.
            Return NameFactory.GetFullName(4)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 380
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help path is the application's install directory with a resource-supplied
            ' relative path appended.
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetDescription(12139)
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetDescription(65188)
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetDescription(12570)
        End Get
    End Property
    ''' <summary>
    ''' No custom dialog CLSID is supplied.
    ''' </summary>
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    ''' <summary>
    ''' Licensing is decided entirely by the shared LookupTables2 check.
    ''' </summary>
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return (LookupTables2.IsETSLicensed)
    End Function
    ''' <summary>
    ''' The parameter order set here is a contract: Validate and Execute address values by index, 0
    ''' through 4. Reordering or inserting parameters means updating both methods. Any exception
    ''' returns Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pDEType As IGPParameterEdit

                'Input TIN
                pDEType = New GPParameter
                ' The second DataType assignment replaces this one, so the parameter ends up typed
                ' as a TIN layer, holding a DETin value.
                pDEType.DataType = New DETinType
                pDEType.DataType = New GPTinLayerType
                pDEType.Value = New DETin
                pDEType.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDEType.DisplayName = EmbeddedResources.GetDescription(49847)
                pDEType.Enabled = True
                pDEType.Name = EmbeddedResources.GetDescription(49866)
                pDEType.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pDEType)

                'Output features
                pDEType = New GPParameter
                pDEType.DataType = New DEFeatureClassType
                pDEType.Value = New DEFeatureClass
                pDEType.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pDEType.DisplayName = EmbeddedResources.GetDescription(49885)
                pDEType.Enabled = True
                pDEType.Name = EmbeddedResources.GetDescription(49926)
                pDEType.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pDEType)

                'Base contour
                pDEType = New GPParameter
                pDEType.DataType = New GPDoubleType
                pDEType.Value = New GPDouble
                pDEType.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDEType.DisplayName = EmbeddedResources.GetDescription(62632)
                pDEType.Enabled = True
                pDEType.Name = EmbeddedResources.GetDescription(62657)
                pDEType.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pDEType)


                'Contour interval
                pDEType = New GPParameter
                pDEType.DataType = New GPDoubleType
                pDEType.Value = New GPDouble
                pDEType.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDEType.DisplayName = EmbeddedResources.GetDescription(62682)
                pDEType.Enabled = True
                pDEType.Name = EmbeddedResources.GetDescription(62715)
                pDEType.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pDEType)

                ' The optional boolean at index 4 is read in Execute and passed straight through
                ' to the contour routine.
                pDEType = New GPParameter
                pDEType.DataType = New GPBooleanType
                pDEType.Value = New GPBoolean
                pDEType.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDEType.DisplayName = EmbeddedResources.GetDescription(62748)
                pDEType.Enabled = True
                pDEType.Name = EmbeddedResources.GetDescription(62785)
                pDEType.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                [paramArray].Add(pDEType)

                Return [paramArray]
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Runs the framework's internal validation first, then adds per-index checks to the returned
    ''' messages. Empty values are skipped, so required-but-missing parameters are left to
    ''' InternalValidate. Index 2 (base contour) and index 4 (flag) get no extra checks.
    ''' </summary>
    Private Function Validate(ByVal paramValues As IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pOutTin As IFeatureClass = Nothing
        Dim msg As IGPMessage
        Dim gpMessages As IGPMessages = New GPMessages
        Dim parameter, paramvar As IGPParameter
        Dim tPath As String = String.Empty

        Try
            If [paramArray] Is Nothing Then
                ' Lazily loads the definitions the first time. They are needed to pair each value
                ' with its parameter name and display name.
                [paramArray] = ParameterInfo
            End If
            gpMessages = pGP.InternalValidate([paramArray], paramValues, updateValues, True, envMgr)

            For indexParams As Integer = 0 To [paramArray].Count - 1
                parameter = [paramArray].Element(indexParams)
                paramvar = paramValues.Element(indexParams)
                pValue = pGP.UnpackGPValue(paramvar)
                msg = gpMessages.GetMessage(indexParams)

                ' Skips unset values, so a blank interval produces no positive-value error here.
                If pValue.IsEmpty Then Continue For

                ' The input is only checked when it exists. Its text path is normalised when it
                ' contains the resource substring. It must then be one of the two accepted data
                ' type names, which are the same two names Execute branches on.
                If indexParams = 0 Then 'check input
                    If pGP.Exists(pValue) Then
                        tPath = pValue.GetAsText
                        If tPath.Contains(EmbeddedResources.GetDescription(49799)) Then
                            tPath = WorkspaceTypeResolver.ET_RemoveAllowableH(tPath)
                            Dim msg1 As IGPMessage = pValue.SetAsText(tPath)
                        End If
                        If pValue.DataType.Name = EmbeddedResources.GetDescription(50099) _
                            Or pValue.DataType.Name = EmbeddedResources.GetDescription(50120) Then
                            'all good
                        Else
                            gpMessages.ReplaceError(indexParams, 2, parameter.Name & EmbeddedResources.GetDescription(50131))
                        End If


                    End If
                ElseIf indexParams = 1 Then 'check path
                    tPath = pValue.GetAsText
                    If tPath.Contains(EmbeddedResources.GetDescription(49799)) Then
                        tPath = WorkspaceTypeResolver.ET_RemoveAllowableH(tPath)
                    End If
                    Dim tLayer As String
                    tLayer = WorkspaceTypeResolver.ET_GetLayerName(tPath)

                    If tLayer = String.Empty Then
                        Continue For
                    End If

                    Dim pFields As IFieldsEdit = Nothing
                    Dim pFieldsIn As IFields = New Fields
                    Dim pFieldEdit As IFieldEdit
                    Dim fidx As Long
                    If Not pFieldsIn Is Nothing Then
                        pFields = DirectCast(pFieldsIn, IFieldsEdit)
                    End If
                    ' A fresh Fields collection is always empty, so FindField returns -1 and the
                    ' double field is always added.
                    fidx = pFields.FindField(EmbeddedResources.GetDescription(62808))
                    If fidx = -1 Then
                        pFieldEdit = New Field
                        pFieldEdit.Name = EmbeddedResources.GetDescription(62808)
                        pFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                        pFields.AddField(pFieldEdit)
                    End If

                    ' The value is cloned and its clone is changed, instead of the original.
                    ' Packing the clone back into paramvar lets later tools see a polyline output
                    ' carrying this field.
                    Dim oclone As ESRI.ArcGIS.esriSystem.IClone = pValue
                    Dim newvalue As IGPValue = oclone.Clone
                    Dim pOutFeatClass As IDEFeatureClass = newvalue
                    pOutFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline
                    Dim pOutTable As IDETable
                    pOutTable = pOutFeatClass
                    pOutTable.Fields = pFields
                    newvalue = CType(pOutTable, IGPValue)

                    pGP.PackGPValue(newvalue, paramvar)

                ElseIf indexParams = 3 Then 'check contour interval
                    ' The text converts implicitly to Double. Non-numeric text throws and lands in
                    ' the Catch below. For example, 0 or -5 gives an error on index 3, while 2.5
                    ' passes.
                    Dim chTin As Double = pValue.GetAsText
                    If chTin <= 0.0# Then
                        gpMessages.ReplaceError(indexParams, 2, parameter.DisplayName & EmbeddedResources.GetDescription(62827))
                    End If
                End If
            Next

            Return gpMessages

        Catch
            ' Any exception, including a failed conversion, becomes a single general error. The
            ' messages gathered so far are still returned with it.
            gpMessages.AddError(2, EmbeddedResources.GetDescription(50258) & Err.Description & EmbeddedResources.GetDescription(50265))
            Return gpMessages
        End Try

    End Function
    ''' <summary>
    ''' Reads the five parameters by index and unpacks any variables before use. Problems are
    ''' reported through message, and the method returns early without producing output.
    ''' </summary>
    Private Sub Execute(ByVal paramValues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim zbBoolean As IGPBoolean
        Dim bBool As Boolean
        Dim dZBaseContour As Double
        Dim dZInterval As Double
        Dim inTin As ITin = Nothing
        Dim outPolylines As IFeatureClass
        Dim pGPParam As IGPParameter
        Dim pFeatOut As IFeatureClass = Nothing
        Try

            'Assign the parameter arrays to the module variable
            [paramArray] = paramValues
            ' ArcGisHelpers.CheckFirst is called before any parameter is read.
            ArcGisHelpers.CheckFirst()

            'Get the input TIN
            pGPParam = [paramArray].Element(0)
            pValue = pGPParam.Value
            Dim pVar As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pVar Is Nothing Then pValue = pGP.UnpackGPValue(pValue)
            ' A TIN dataset is opened only when it exists. Otherwise inTin stays Nothing and is
            ' passed on as such. A TIN layer is decoded and its dataset taken. Any other type
            ' stops the run with an error.
            If pValue.DataType.Name = EmbeddedResources.GetDescription(50120) Then
                If pGP.Exists(pValue) Then
                    Dim pDS As IDataset
                    pDS = pGP.OpenDataset(pValue)
                    inTin = pDS
                End If
            ElseIf pValue.DataType.Name = EmbeddedResources.GetDescription(50099) Then
                Dim pTinLayer As ITinLayer
                pTinLayer = DirectCast(pGP.DecodeLayer(pValue), ITinLayer)
                inTin = pTinLayer.Dataset
            Else
                message.AddError(2, pGPParam.Name & EmbeddedResources.GetDescription(50284))
                Return
            End If

            'Get the output features
            pGPParam = [paramArray].Element(1)
            pValue = pGPParam.Value
            Dim pVar2 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pVar2 Is Nothing Then pValue = pGP.UnpackGPValue(pValue)
            Dim pOutPath As String = pValue.GetAsText
            Dim gptoolhelper As IGeoProcessorSettings = envMgr
            ' An existing output is deleted, with a warning, only when the environment allows
            ' overwriting. Otherwise the run stops with an error before any contours are made.
            If pGP.Exists(pValue) Then
                If gptoolhelper.OverwriteOutput Then
                    message.AddWarning(pOutPath & EmbeddedResources.GetDescription(50343))
                    pGP.Delete(pValue)
                Else
                    message.AddError(2, pOutPath & EmbeddedResources.GetDescription(50406))
                    Return
                End If
            End If

            'get the base contour
            pGPParam = [paramArray].Element(2)
            pValue = pGPParam.Value
            Dim pVar3 As IGPVariable = TryCast(pValue, IGPVariable)
            If Not pVar3 Is Nothing Then pValue = pGP.UnpackGPValue(pValue)
            ' Both numeric values rely on implicit String-to-Double conversion. Bad text throws
            ' into the Catch.
            dZBaseContour = pValue.GetAsText

            'get the contour interval
            pGPParam = [paramArray].Element(3)
            pValue = pGPParam.Value
            If TypeOf (pValue) Is IGPVariable Then
                pValue = pGP.UnpackGPValue(pValue)
            End If
            dZInterval = pValue.GetAsText

            pGPParam = [paramArray].Element(4)
            pValue = pGPParam.Value
            If TypeOf (pValue) Is IGPVariable Then
                pValue = pGP.UnpackGPValue(pValue)
            End If
            ' DirectCast assumes the index 4 value really is an IGPBoolean. Any other type throws
            ' into the Catch.
            zbBoolean = DirectCast(pValue, IGPBoolean)
            bBool = zbBoolean.Value
            ' If this check fails, the run only writes a log entry and returns. No error is added
            ' to message, so the tool ends without output and without an error.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.AppendToLogFile(EmbeddedResources.GetDescription(137))
                Return
            End If
            ' The advanced license gate behaves the same way: it logs and returns without adding a
            ' message.
            If Not LookupTables2.IsAdvancedLicensed(LookupTables2.GetLicenseLevel) Then
                ArcGisHelpers.AppendToLogFile(EmbeddedResources.GetDescription(137))
                Return
            End If
            Dim pPath As String = EmbeddedResources.GetDescription(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetDescription(50647), DisplayName, True)
            ' pPath is passed into the contour routine and reused below in the failure message and
            ' log entry. Nothing coming back is treated as failure.
            pFeatOut = TerrainAnalysis.CreateContoursFromTINSurface(inTin, pOutPath, dZBaseContour, dZInterval, 0, bBool, pPath)
            If pFeatOut Is Nothing Then
                message.AddError(2, EmbeddedResources.GetDescription(50660) & DisplayName & pPath)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & EmbeddedResources.GetDescription(50695) & pPath, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetDescription(50712), EmbeddedResources.GetDescription(3394), False)
            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetDescription(50781), DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetDescription(50712), EmbeddedResources.GetDescription(3394), False)
            End If

        Catch
            ' Every unexpected exception in Execute is reported as one error, prefixed with the
            ' tool's display name.
            message.AddError(2, DisplayName & EmbeddedResources.GetDescription(7839) & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a new tool instance typed as IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXContoursFromEsriTIN()
    End Function
End Class
End Namespace
